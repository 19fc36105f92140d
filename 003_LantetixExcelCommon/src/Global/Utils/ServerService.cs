using Lantetix.Excel.Common.Business;
using System;
using System.Net;
using System.Net.Http;

namespace Lantetix.Global.Utils
{
    /// <summary>
    /// The HTTP client shared by the library's calls to the Lantetix servers, built once through
    /// the user's proxy settings.
    /// </summary>
    public class ServerService
    {
        public static HttpClient Client { get; set; }

        public ServerService()
        {
            if (Client == null)
                Client = new HttpClient(new HttpClientHandler { Proxy = Proxy.getWebProxy(), CookieContainer = new CookieContainer() }) { Timeout = TimeSpan.FromSeconds(150) };
        }
    }
}
