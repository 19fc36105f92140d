// Stand-in for the Lantetix web API that the Excel add-in 006_MiriNia and the engine 007_FenraLin
// call (their appSettings root_url points here): an HTTP server on 127.0.0.1, started as
//     mono LantetixWebApi.exe <port> [token seconds]
// It serves the routes that the add-in calls (006_MiriNia/src: Constants.cs, ServerService.cs,
// CompanyLookUp.cs, Authenticate.cs) and those of the engine (007_FenraLin/src: AdapterService.vb,
// ClsAuthenticate.vb) and computes each reply from the request and the data set
// webapi-data.json beside it (Tokens.cs signs in, Routes.cs answers, DataSet.cs holds the data).
//
// Replies are what the add-in reads: one value is {"data": {...}} with an "entity" number (the
// add-in's Constants.EntityType), a history {"dataArray": [...]}, lists and dictionaries plain
// JSON. The add-in reads the body of a 200 reply only (any other status becomes #Err 1005), so a
// refused request is a 200 reply whose body is an error object
// {"entity": 6, "status": <HTTP status it stands for>, "errorCode": N, "message": "..."}, which
// the add-in shows as "#Err N - message": 3001 unknown company, 3003 unknown index, 3010 unknown
// field, 3011 field not allowed to the user, 3013 calculated field, 3020-3026 period and dates,
// 3030 parameter, 3032 currency, 3034 frequency. errorCode 19 is a session timeout (no token, a
// token not issued here, or an expired one): the add-in then drops its token and shows #Err 1001.
// errorCode 17 is a refused sign-in. A route that does not exist answers 404.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Newtonsoft.Json.Serialization;

namespace LantetixWebApi
{
    internal static class Program
    {
        private static readonly JsonSerializerSettings JsonSettings = new JsonSerializerSettings
        {
            ContractResolver = new DefaultContractResolver { NamingStrategy = new CamelCaseNamingStrategy() }
        };

        private static Tokens tokens;
        private static Dictionary<string, Func<Call, object>> routes;

        /// <summary>
        /// Calls that need no bearer token.
        /// </summary>
        private static readonly HashSet<string> Open = new HashSet<string> { "GET /ping-pong", "POST /api/token", "POST /api/v1/directaccess" };

        public static int Main(string[] args)
        {
            if (args.Length < 1 || !int.TryParse(args[0], out int port))
            {
                Console.Error.WriteLine("usage: mono LantetixWebApi.exe <port> [token seconds]");
                return 2;
            }
            DataSet data = DataSet.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "webapi-data.json"));
            if (args.Length > 1)
                data.TokenSeconds = int.Parse(args[1]);

            tokens = new Tokens(data);
            Routes api = new Routes(data);
            routes = new Dictionary<string, Func<Call, object>>
            {
                ["GET /ping-pong"] = call => "pong",
                ["POST /api/token"] = call => tokens.Grant(ParseForm(call.Text)),
                ["POST /api/v1/directaccess"] = call => tokens.DirectAccess(call.Query),
                ["GET /api/v1/dictionary/layer"] = api.Dictionary,
                ["GET /api/v1/dictionary/api-parameter/items"] = api.ApiParameters,
                ["GET /api/v1/dictionary/api-parameter/scale-factor"] = api.ScaleFactors,
                ["GET /api/v1/dictionary/currencies"] = api.Currencies,
                ["GET /api/v1/index/info/list"] = api.IndexList,
                ["GET /api/v1/get-user-lists"] = api.UserLists,
                ["POST /api/v1/get-user-list"] = api.UserList,
                ["GET /api/v1/get-user-lists-details"] = api.UserListsDetails,
                ["POST /api/v1/get-user-list-by-name"] = api.UserListByName,
                ["POST /api/v1/peer"] = api.Peers,
                ["POST /api/v1/timeserie/fxrate/range"] = api.FxRateRange,
                ["POST /api/v1/lookup/company"] = api.Lookup,
                ["POST /api/v1/company"] = api.Fundamentals,
                ["POST /api/v1/company/info"] = api.CompanyInfo,
                ["POST /api/v1/index/info"] = api.IndexInfo,
                ["POST /api/v1/company/esg"] = api.Esg,
                ["POST /api/v1/company/details"] = api.Details,
                ["POST /api/v1/company/as-reported"] = api.AsReported,
                ["POST /api/v1/calculator"] = api.Calculator,
                ["POST /api/v1/timeserie/company"] = api.CompanyPoint,
                ["POST /api/v1/timeserie/company/range"] = api.CompanyRange,
                ["POST /api/v1/timeserie/index"] = api.IndexPoint,
                ["POST /api/v1/timeserie/index/range"] = api.IndexRange
            };

            HttpListener listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            Console.WriteLine("Lantetix web API stand-in on http://127.0.0.1:" + port + " (tokens last " + data.TokenSeconds + " s)");
            while (true)
            {
                HttpListenerContext context = listener.GetContext();
                ThreadPool.QueueUserWorkItem(_ => Serve(context));
            }
        }

        private static void Serve(HttpListenerContext context)
        {
            HttpListenerRequest request = context.Request;
            string route = request.HttpMethod + " " + Regex.Replace(request.Url.AbsolutePath, "/+", "/").TrimEnd('/');
            int status = 200;
            string body;
            try
            {
                if (!routes.TryGetValue(route, out Func<Call, object> handler))
                {
                    status = 404;
                    body = Json(new { status, message = "No route " + route });
                }
                else
                {
                    string text;
                    using (StreamReader reader = new StreamReader(request.InputStream, Encoding.UTF8))
                    {
                        text = reader.ReadToEnd();
                    }
                    Call call = new Call(text, request.QueryString);
                    if (!Open.Contains(route))
                        call.User = tokens.Check(request.Headers["Authorization"]);
                    object reply = handler(call);
                    body = reply as string ?? Json(reply);
                }
            }
            catch (ApiError e)
            {
                body = Json(new { entity = 6, status = e.Status, errorCode = e.Code, message = e.Message });
            }
            catch (Exception e)
            {
                status = 500;
                body = Json(new { status, message = e.Message });
            }

            Console.WriteLine(route + " -> " + status + " " + (body.Length > 160 ? body.Substring(0, 160) + "..." : body));
            try
            {
                byte[] bytes = Encoding.UTF8.GetBytes(body);
                context.Response.StatusCode = status;
                context.Response.ContentType = "application/json; charset=utf-8";
                context.Response.ContentLength64 = bytes.Length;
                context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                context.Response.Close();
            }
            catch (Exception e)
            {
                // The client went away, or the listener answered already (a POST without a length).
                Console.WriteLine(route + " not answered: " + e.Message);
            }
        }

        private static string Json(object value)
        {
            return JsonConvert.SerializeObject(value, JsonSettings);
        }

        /// <summary>
        /// An application/x-www-form-urlencoded body.
        /// </summary>
        private static Dictionary<string, string> ParseForm(string text)
        {
            return text.Split(new[] { '&' }, StringSplitOptions.RemoveEmptyEntries)
                .Select(pair => pair.Split(new[] { '=' }, 2))
                .ToDictionary(kv => Decode(kv[0]), kv => kv.Length > 1 ? Decode(kv[1]) : "");
        }

        private static string Decode(string text)
        {
            return Uri.UnescapeDataString(text.Replace('+', ' '));
        }
    }

    /// <summary>
    /// One request: its body, its query and the user of its token.
    /// </summary>
    internal class Call
    {
        private JObject body;

        public Call(string text, NameValueCollection query)
        {
            Text = text;
            Query = query;
        }

        public string Text { get; }
        public NameValueCollection Query { get; }
        public User User { get; set; }

        /// <summary>
        /// The JSON body; {} when empty.
        /// </summary>
        public JObject Body
        {
            get
            {
                if (body == null)
                {
                    try
                    {
                        body = string.IsNullOrWhiteSpace(Text) ? new JObject() : JObject.Parse(Text);
                    }
                    catch (JsonReaderException)
                    {
                        throw new ApiError(400, 3031, "AdvParam : Invalid Json");
                    }
                }
                return body;
            }
        }

        /// <summary>
        /// A value of the body, its key matched without regard to case (the add-in sends
        /// "referenceperiod", its panels "referencePeriod"); null when absent or blank.
        /// </summary>
        public string Get(string key)
        {
            JToken token = Body.GetValue(key, StringComparison.OrdinalIgnoreCase);
            string value = token is JValue v ? Convert.ToString(v.Value, CultureInfo.InvariantCulture) : token?.ToString();
            return string.IsNullOrWhiteSpace(value) ? null : value.Trim();
        }
    }

    /// <summary>
    /// A refused request: the add-in shows it as "#Err Code - Message".
    /// </summary>
    internal class ApiError : Exception
    {
        public const int SignInRefused = 17;
        public const int SessionTimeout = 19;

        public ApiError(int status, int code, string message) : base(message)
        {
            Status = status;
            Code = code;
        }

        public int Status { get; }
        public int Code { get; }
    }
}
