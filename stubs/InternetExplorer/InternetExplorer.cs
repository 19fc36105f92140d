// Stand-in for Internet Explorer's automation object (SHDocVw: InternetExplorer, InternetExplorerMedium,
// tagREADYSTATE). There is no browser here: Navigate loads the page over HTTP itself, through the
// system proxy and one cookie store for all instances (the browser keeps one per user), and shows it
// as an mshtml document (HTMLDocument.cs) that the caller reads. Only the members FenraLin calls.
using System;
using System.IO;
using System.Net;
using System.Runtime.InteropServices;
using System.Text;
using mshtml;

namespace SHDocVw
{
	public enum tagREADYSTATE
	{
		READYSTATE_UNINITIALIZED = 0,
		READYSTATE_LOADING = 1,
		READYSTATE_LOADED = 2,
		READYSTATE_INTERACTIVE = 3,
		READYSTATE_COMPLETE = 4
	}

	[ProgId("InternetExplorer.Application")]
	public class InternetExplorer
	{
		private static readonly CookieContainer Cookies = new CookieContainer();
		private bool quit;

		/// <summary>No window is shown; the value is only kept.</summary>
		public bool Visible { get; set; }
		public bool Busy { get; private set; }
		public tagREADYSTATE ReadyState { get; private set; } = tagREADYSTATE.READYSTATE_UNINITIALIZED;
		/// <summary>The HTMLDocument of the last page, or null before the first Navigate.</summary>
		public object Document { get; private set; }

		/// <summary>
		/// Loads the page before it returns, so Busy is false and ReadyState complete afterwards. A
		/// server's error reply is shown as its page; no reply at all gives the browser's own
		/// "res://ieframe.dll/dnserror.htm" page. After Quit the object is gone, as a closed browser's is.
		/// </summary>
		public void Navigate(string URL)
		{
			if (quit)
				throw new COMException("The object invoked has disconnected from its clients.", unchecked((int)0x80010108));
			Busy = true;
			ReadyState = tagREADYSTATE.READYSTATE_LOADING;
			try
			{
				Document = Load(URL);
			}
			finally
			{
				Busy = false;
				ReadyState = tagREADYSTATE.READYSTATE_COMPLETE;
			}
		}

		public void Quit()
		{
			quit = true;
			Document = null;
			ReadyState = tagREADYSTATE.READYSTATE_UNINITIALIZED;
		}

		private static HTMLDocument Load(string url)
		{
			HttpWebResponse response;
			try
			{
				var request = (HttpWebRequest)WebRequest.Create(url);
				request.CookieContainer = Cookies;
				request.Proxy = WebRequest.DefaultWebProxy;
				response = (HttpWebResponse)request.GetResponse();
			}
			catch (WebException e) when (e.Response is HttpWebResponse)
			{
				response = (HttpWebResponse)e.Response;
			}
			catch (Exception e) when (e is WebException || e is UriFormatException || e is NotSupportedException)
			{
				return new HTMLDocument("res://ieframe.dll/dnserror.htm#" + url,
					"<html><body>This page can't be displayed. " + WebUtility.HtmlEncode(e.Message) + "</body></html>");
			}
			using (response)
			{
				Encoding encoding = Encoding.UTF8;
				try
				{
					if (!string.IsNullOrEmpty(response.CharacterSet))
						encoding = Encoding.GetEncoding(response.CharacterSet);
				}
				catch (ArgumentException)
				{
				}
				string text;
				using (var reader = new StreamReader(response.GetResponseStream(), encoding))
					text = reader.ReadToEnd();
				// A reply that is not HTML is shown as the browser shows plain text: inside a <pre>.
				bool isHtml = (response.ContentType ?? "").IndexOf("html", StringComparison.OrdinalIgnoreCase) >= 0
					|| (string.IsNullOrEmpty(response.ContentType) && text.TrimStart().StartsWith("<"));
				if (!isHtml)
					text = "<html><head></head><body><pre>" + WebUtility.HtmlEncode(text) + "</pre></body></html>";
				return new HTMLDocument(response.ResponseUri.AbsoluteUri, text);
			}
		}
	}

	/// <summary>The browser at medium integrity: here the same browser.</summary>
	[ProgId("InternetExplorer.ApplicationMedium")]
	public class InternetExplorerMedium : InternetExplorer
	{
	}
}
