// Stand-in for the Lantetix Analytics portal that FenraLin (007) reaches at its RootUrl (the
// "ROOT URL" line of EfConfig.dat, e.g. http://127.0.0.1:8766/app/), and for the portfolio service
// it reaches at its portfolio address ("PORTFOLIO URL", e.g. http://127.0.0.1:8766/portfolio): an
// HTTP server on 127.0.0.1, started as
//     mono LantetixAnalyticsPortal.exe <port>
// The portal's pages answer as FenraLin reads them (Mod_WebQuery.GetDataFromServer and
// ModCookieWebClientOld.ParseResponse): an HTML table whose rows and cells FenraLin takes as an
// array, or a text (JSON) that it takes whole. Portal.cs answers the portal's pages under /app/,
// Portfolios.cs the portfolio service under /portfolio, from the data sets webapi-data.json and
// portal-data.json (PortalData.cs). A sign-in (xlconnection.jsp) opens a session, kept in the
// JSESSIONID cookie, and ends the one it is made in; the pages of data answer "-1 | Not connected"
// without one.
using System;
using System.Collections.Concurrent;
using System.IO;
using System.Net;
using System.Text;
using System.Threading;
using LantetixWebApi;

namespace AnalyticsPortal
{
	internal static class Program
	{
		private const string SessionCookie = "JSESSIONID";

		private static readonly ConcurrentDictionary<string, Session> Sessions = new ConcurrentDictionary<string, Session>();
		private static Portal portal;
		private static Portfolios portfolios;

		public static int Main(string[] args)
		{
			if (args.Length < 1 || !int.TryParse(args[0], out int port))
			{
				Console.Error.WriteLine("usage: mono LantetixAnalyticsPortal.exe <port>");
				return 2;
			}
			PortalData data = PortalData.Load(AppDomain.CurrentDomain.BaseDirectory);
			portal = new Portal(data);
			portfolios = new Portfolios(data);

			HttpListener listener = new HttpListener();
			listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
			listener.Start();
			Console.WriteLine("Lantetix Analytics portal stand-in on http://127.0.0.1:" + port + "/app/ (portfolios: /portfolio)");
			while (true)
			{
				HttpListenerContext context = listener.GetContext();
				ThreadPool.QueueUserWorkItem(_ => Serve(context));
			}
		}

		private static void Serve(HttpListenerContext context)
		{
			HttpListenerRequest request = context.Request;
			string path = request.Url.AbsolutePath;
			Reply reply;
			try
			{
				if (path.TrimEnd('/') == "/portfolio")
				{
					string body;
					using (StreamReader reader = new StreamReader(request.InputStream, Encoding.UTF8))
						body = reader.ReadToEnd();
					reply = portfolios.Serve(request.HttpMethod, request.QueryString["list"], request.Headers["Authorization"], body);
				}
				else if (path.StartsWith("/app/", StringComparison.Ordinal))
				{
					Cookie cookie = request.Cookies[SessionCookie];
					Sessions.TryGetValue(cookie?.Value ?? "", out Session session);
					reply = portal.Serve(path.Substring(5), request.QueryString, session);
					// A sign-in, granted or refused, ends the session it is made in.
					if (path == "/app/xlconnection.jsp" && session != null)
						Sessions.TryRemove(cookie.Value, out _);
					if (reply.Session != null)
					{
						string id = Guid.NewGuid().ToString("N");
						Sessions[id] = reply.Session;
						context.Response.AppendCookie(new Cookie(SessionCookie, id, "/"));
					}
				}
				else
				{
					reply = new Reply(404, "text/html", "<html><body>No page " + WebUtility.HtmlEncode(path) + "</body></html>");
				}
			}
			catch (Exception e)
			{
				reply = new Reply(500, "text/html", "<html><body>" + WebUtility.HtmlEncode(e.Message) + "</body></html>");
			}

			Console.WriteLine(request.HttpMethod + " " + request.Url.PathAndQuery + " -> " + reply.Status + " "
				+ (reply.Body.Length > 160 ? reply.Body.Substring(0, 160) + "..." : reply.Body));
			try
			{
				byte[] bytes = Encoding.UTF8.GetBytes(reply.Body);
				context.Response.StatusCode = reply.Status;
				context.Response.ContentType = reply.ContentType + "; charset=utf-8";
				if (reply.Status == 401)
					context.Response.AddHeader("WWW-Authenticate", "Basic realm=\"portfolios\"");
				context.Response.ContentLength64 = bytes.Length;
				context.Response.OutputStream.Write(bytes, 0, bytes.Length);
				context.Response.Close();
			}
			catch (Exception e)
			{
				Console.WriteLine(request.Url.PathAndQuery + " not answered: " + e.Message);
			}
		}
	}

	/// <summary>A signed-in user, with the request sets (sids) the user opened.</summary>
	internal class Session
	{
		public Session(User user)
		{
			User = user;
		}

		public User User { get; }
		public ConcurrentDictionary<string, RequestSet> Sets { get; } = new ConcurrentDictionary<string, RequestSet>();
	}

	/// <summary>What an answer holds; Session is a session that the answer opens.</summary>
	internal class Reply
	{
		public Reply(int status, string contentType, string body)
		{
			Status = status;
			ContentType = contentType;
			Body = body;
		}

		public int Status { get; }
		public string ContentType { get; }
		public string Body { get; }
		public Session Session { get; set; }
	}
}
