/*
 * Obtains and caches a JWT access token for the add-in, held in static fields so every instance
 * shares it. The Token getter uses double-checked locking to call RequestToken when no token
 * exists or the current one is within 30 seconds of expiry. RequestToken picks a route from the
 * "EfPartner" setting: a terminal COM object's GetToken method retried up to 20 times, a
 * direct-access URL built from the terminal's portal URL and posted to the server, or saved or
 * interactive username and password login posted to /api/token. Both HTTP routes pass the response
 * to ParseTokenFromResponse, which stores the new access and refresh tokens.
 */
using Lantetix.Excel.Common.Business;
using Lantetix.Excel.Common.Model;
using Lantetix.Excel.Common.View;
using log4net;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Net;
using System.Net.Http;
using System.Reflection;
using System.Security.Cryptography.X509Certificates;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Web;
using System.Linq;
using Lantetix.Excel.Common.Utils;
using MiriNia;
using JwtSecurityToken = System.IdentityModel.Tokens.Jwt.JwtSecurityToken;

namespace Lantetix.Excel.Functions
{
    public class Authenticate
    {
        /// <summary>
        /// Logger named after the declaring type.
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// Guards token requests so that concurrent Token reads trigger at most one request at a
        /// time.
        /// </summary>
        private static readonly object lockRefreshToken = new object();
        private static JwtSecurityToken jwtSecurityToken = null;
        public static DateTime ExpireTime { get; private set; }

        public string Token
        {
            get
            {
                // The unlocked check skips the lock on most reads; the check inside the lock stops
                // a second thread from requesting again after the first thread has finished.
                if (jwtSecurityToken == null)
                {
                    lock (lockRefreshToken)
                    {
                        if (jwtSecurityToken == null)
                            RequestToken();
                    }
                }

                // CheckTokenLifeTime also returns false for a null token, so if the request above
                // ended without a token, a second request is made here.
                if (!CheckTokenLifeTime())
                {
                    lock (lockRefreshToken)
                    {
                        if (!CheckTokenLifeTime())
                            RequestToken();
                    }
                }

                // Null when RequestToken ends without a token.
                return jwtSecurityToken?.RawData;
            }
        }

        public bool IsNullToken()
        {
            return jwtSecurityToken == null;
        }

        /// <summary>
        /// Holds the refresh_token from the most recent response that parsed successfully.
        /// </summary>
        private static string _RefreshToken;

        /// <summary>
        /// Sets jwtSecurityToken as a side effect; connection failures are thrown as "#Err 1008"
        /// exceptions and reach whoever read Token.
        /// </summary>
        private void RequestToken()
        {
            string username;
            string efPartner = RegEfFull.GetSettingValue("EfPartner");

            // A non-empty setting other than "NO" (any case) selects the terminal routes;
            // otherwise saved or interactive login is used.
            if (StringExtension.IsNotEmpty(efPartner) && !StringExtension.EqualsIgnoreCase(efPartner, "NO"))
            {
                dynamic app = System.Activator.CreateInstance(Type.GetTypeFromProgID("Ontrade.LantetixApplication"));
                int tokenCount = 0;

                if (app.FeatureEnabled("LantetixApplication.GetToken"))
                {
                    // Each failed GetToken call increments tokenCount and sleeps one second; the
                    // 20th failure breaks before sleeping, so about 19 seconds pass before the
                    // message, and the token is left as it was.
                    while (true)
                    {
                        string tokenID = ConfigurationManager.AppSettings["token_id"];
                        log.Info("Requesting token by Terminal GetToken method with token id " + tokenID + "!");
                        string invUsr;
                        // A return value of 0 means success, and the out parameter then holds the
                        // raw JWT string.
                        int retVal = app.GetToken(tokenID, "", "", out invUsr);

                        if (retVal == 0)
                        {
                            jwtSecurityToken = new JwtSecurityToken(invUsr);
                            break;
                        }
                        else
                            tokenCount++;

                        if (tokenCount == 20)
                        {
                            IfMessageBox messagebox = new IfMessageBox();
                            messagebox.ShowMessage("Unable to acquire login credentials from IPT!", MessageBoxButton.OK);
                            break;
                        }
                        Thread.Sleep(1000);
                    }
                }
                else
                {
                    string directAccessUrl = string.Empty;
                    // The loop runs for i = 0 to 10, so there are at most 11 attempts with 500 ms
                    // between them, and it stops once a URL is returned.
                    for (int i = 0; i <= 10; i++)
                    {
                        if (!string.IsNullOrWhiteSpace(directAccessUrl))
                            break;
                        log.Info("Requesting token by Terminal GetFullURL method!");
                        directAccessUrl = GetDirectAccessUrl(out username);

                        // GetDirectAccessUrl returns this text when the user declines to start the
                        // terminal; here it becomes an exception.
                        if ("#Err 1008 - Connection Error".EqualsIgnoreCase(directAccessUrl))
                        {
                            log.Info("CONNECTION ADS: failed");
                            throw new Exception("#Err 1008 - Connection Error");
                        }

                        // The header goes on the shared client, so the check keeps repeated
                        // requests from adding it twice.
                        if (!ServerService.Client.DefaultRequestHeaders.Contains("X-Accept-Version"))
                            ServerService.Client.DefaultRequestHeaders.Add("X-Accept-Version", "2");
                        if (!string.IsNullOrWhiteSpace(directAccessUrl))
                            break;

                        Thread.Sleep(500);
                    }

                    if (string.IsNullOrWhiteSpace(directAccessUrl))
                    {
                        log.Info("CONNECTION ADS: failed to retrieve direct access");
                        throw new Exception("#Err 1008 - Connection Error");
                    }

                    // The POST has no body and blocks on Result until the server replies.
                    var response = ServerService.Client.PostAsync(directAccessUrl, null).Result;
                    ParseTokenFromResponse(response);
                }
            }
            else if (!CheckSavedLogin(out username) && !Login.GetContentInfo(SetContent, out username))
            {
                FunctionsAddin.LoginFailed = true;
                log.Info("CONNECTION ADS: failed not connected");
                throw new Exception("#Err 1008 - Connection Error");
            }

            // Reached on every path that does not throw, including when GetToken gave up after 20
            // attempts.
            ServerService.ReportingCall(Activity.GetInfos(), "https://rep2.reporting.example/piwik/reportingObj/ia-function-report.php?user=");
        }

        /// <summary>
        /// Returns the direct-access URL, an empty string when none can be built, or the "#Err
        /// 1008" text when the user answers No.
        /// </summary>
        private string GetDirectAccessUrl(out string username)
        {
            username = string.Empty;
            dynamic app = null;
            // If the terminal process is not running, the user is asked first; a failure showing
            // the dialog counts as Yes.
            if (!Lantetix.Excel.Common.Business.ProcessInfo.IsAlreadyRunning("ontrade"))
            {
                MessageReport messageBox;
                try
                {
                    IfInfoMessageBox ifInfoMessageBox = new LaunchTerminalMessageBox { Topmost = true, WindowStartupLocation = WindowStartupLocation.CenterScreen };
                    messageBox = ifInfoMessageBox.ShowMessage();
                }
                catch (Exception ex)
                {
                    log.Error("GetDirectAccessUrl", ex);
                    messageBox = MessageReport.Yes;
                }
                
                // Any answer other than Yes or No leaves app null, so the method returns an empty
                // string.
                if (messageBox == MessageReport.Yes)
                {
                    app = System.Activator.CreateInstance(Type.GetTypeFromProgID("Ontrade.LantetixApplication"));
                    Thread.Sleep(2000);
                }
                else if (messageBox == MessageReport.No)
                {
                    FunctionsAddin.LoginFailed = true;
                    return "#Err 1008 - Connection Error";
                }
            }
            else
                app = System.Activator.CreateInstance(Type.GetTypeFromProgID("Ontrade.LantetixApplication"));

            // A URL is built only when one of the two features is enabled and the logged-in state
            // is 1.
            if (app != null && (app.FeatureEnabled("JaltarelPlus") || app.FeatureEnabled("Jaltarel")))
            {
                int loggedin = app.GetLoggedInState(null);
                if (loggedin == 1)
                {
                    string defaultLogin;
                    defaultLogin = app.GetFullURL("https://www.portal.example/");
                    if (!string.IsNullOrEmpty(defaultLogin))
                    {
                        // The Uri constructor throws on a malformed URL, and that exception passes
                        // out through RequestToken.
                        Uri myUri = new Uri(defaultLogin);
                        var tkn = HttpUtility.ParseQueryString(myUri.Query).Get("tkn") as string;
                        var usr = HttpUtility.ParseQueryString(myUri.Query).Get("usr") as string;
                        var nonce = HttpUtility.ParseQueryString(myUri.Query).Get("nonce") as string;
                        username = usr;
                        // tkn, usr and nonce are taken from the terminal's portal URL and encoded
                        // again for the back-end direct-access call. The Random value is a number from 0 to
                        // 99999.
                        return Constants.ROOT_URL + "/api/v1/directaccess?tkn=" + HttpUtility.UrlEncode(tkn) + "&usr=" + HttpUtility.UrlEncode(usr) + "&nonce=" + HttpUtility.UrlEncode(nonce) + "&Random=" + new Random().Next(0, 100000);
                    }
                }
            }
            return string.Empty;
        }

        /// <summary>
        /// Tenta efetuar login com as credenciais guardadas
        /// </summary>
        private bool CheckSavedLogin(out string username)
        {
            // The stored password is decrypted and sent as a password grant; success saves the
            // credentials again in SetContent.
            username = RegEfFull.GetSettingValue("EfSettingsU");

            if (username.IsNotEmpty())
            {
                string pss = RegEfFull.GetSettingValue("EfSettingsP2");

                pss = Crypto.Decrypt(pss);

                return SetContent(username, pss, "", false).IsValid;
            }

            return false;
        }

        /// <summary>
        /// A 503 response sets the maintenance flag and a non-200 response returns its status code.
        /// A 200 body with an errorCode key returns its message; otherwise it stores both tokens
        /// and clears LoginFailed. A parse failure clears the token, and it and an empty body both
        /// give "Server error!".
        /// </summary>
        private static ResultValidation ParseTokenFromResponse(HttpResponseMessage response)
        {
            if (response.StatusCode == HttpStatusCode.ServiceUnavailable)
            {
                ServerService.ServerInMaintenance = true;
                return ResultValidation.GetInvalidResult("#Err 1007 - Service Unavailable", 0);
            }
            else if (response.StatusCode != HttpStatusCode.OK)
            {
                //The remote server returned an error: (500) Internal Server Error.
                return ResultValidation.GetInvalidResult("#Err 1005 - Internal Server Error", (int)response.StatusCode);
            }

            string json = response.Content.ReadAsStringAsync().Result;

            try
            {
                if (json.IsNotEmpty())
                {
                    JObject jo = JObject.Parse(json);

                    if (jo.ContainsKey("errorCode"))
                    {
                        return ResultValidation.GetInvalidResult((string)jo.GetValue("message"), 0);
                    }

                    // A missing or malformed access_token makes this constructor throw, which the
                    // catch below turns into a null token.
                    jwtSecurityToken = new JwtSecurityToken((string)jo.GetValue("access_token"));
                    _RefreshToken = (string)jo.GetValue("refresh_token");

                    FunctionsAddin.LoginFailed = false;
                    return ResultValidation.GetValidResult("Token Ok");
                }
            }
            catch (Exception ex)
            {
                jwtSecurityToken = null;
                log.Error(ex);
            }

            return ResultValidation.GetInvalidResult("Server error!", 0);
        }

        /// <summary>
        /// Gets realm from full username
        /// </summary>
        private bool GetRealmHostFromUsername(string username, out string realmHost)
        {
            // A name such as "abc\xyz" splits into two parts and puts "abc" into the host
            // template; a name with no backslash or with two backslashes returns false.
            string realmStr = "https://{0}.cloud.eu.platform.example/api/excel-adapter";
            string[] arrUser = username.Split(new[] { '\\' });
            realmHost = null;

            if (arrUser.Length == 2)
            {
                string realm = arrUser[0];
                realmHost = string.Format(realmStr, realm);
                return true;
            }

            return false;
        }

        private ResultValidation SetContent(string userName, string passwd, string refresh_tkn, bool refresh_access)
        {
            ResultValidation result;
            string rootUrl;
            // Overwrites the shared ROOT_URL, so later token and direct-access calls go to the
            // realm host.
            if (GetRealmHostFromUsername(userName, out rootUrl))
            {
                Constants.ROOT_URL = rootUrl;
            }

            string address = Constants.ROOT_URL + "/api/token";

            Dictionary<string, string> dict = new Dictionary<string, string>();
            // A refresh request sends only the refresh token; otherwise the username and password
            // are sent.
            dict.Add("grant_type", !refresh_access ? "password" : "refresh_token");

            if (refresh_access)
                dict.Add("refresh_token", refresh_tkn);
            else
            {
                dict.Add("username", userName);
                dict.Add("password", passwd);
            }
            HttpContent requestContent = new FormUrlEncodedContent(dict);

            try
            {
                // Only TaskCanceledException, which is what an HttpClient timeout raises, is
                // caught; other exceptions pass to the caller.
                var response = ServerService.Client.PostAsync(address, requestContent).GetAwaiter().GetResult();
                result = ParseTokenFromResponse(response);

                // Credentials are persisted only after a successful password grant, with the
                // password encrypted first.
                if (!refresh_access && result.IsValid)
                {
                    string passwdc = Crypto.Encrypt(passwd);
                    RegEfFull.SetSettingValue("EfSettingsU", userName);
                    RegEfFull.SetSettingValue("EfSettingsP2", passwdc);
                }
            }
            catch (TaskCanceledException e)
            {
                log.Error(nameof(SetContent), e);
                return ResultValidation.GetInvalidResult("#Err 1007 - Service Unavailable", 0);
            }
            return result;
        }

        public void ClearToken()
        {
            // The next Token read then calls RequestToken; _RefreshToken is not cleared.
            jwtSecurityToken = null;
        }

        /// <summary>
        /// To check the token lifetime (only if not empty)
        /// if to expire in 30s, return false
        /// </summary>
        public bool CheckTokenLifeTime()
        {
            if (jwtSecurityToken == null)
                return false;

            // ValidTo is compared with UTC now; a token expiring in 25 seconds returns false and
            // triggers a new request in Token.
            return (jwtSecurityToken.ValidTo - DateTime.UtcNow).TotalSeconds > 30;
        }
    }
}
