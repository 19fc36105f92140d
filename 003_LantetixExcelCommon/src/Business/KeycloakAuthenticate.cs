/**
    * KeycloakAuthenticate
    * Refresh the token for the API authentication
    */

using Lantetix.Excel.Common.Model;
using Lantetix.Excel.Common.Utils;
using Lantetix.Global.Utils;
using log4net;
using Microsoft.VisualBasic;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Reflection;

namespace Lantetix.Excel.Common.Business
{
    /// <summary>
    /// Holds one process-wide token pair in static fields. Callers read Token, which logs in with
    /// the stored password on first use and then renews through CheckTokenLifeTime.
    /// </summary>
    public class KeycloakAuthenticate
    {
        private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
        private static String keycloak_url_prodution = "https://idm.cloud.example/auth/realms/main/protocol/openid-connect/token";
        private static String _access_token;
        private static String _refresh_token;
        private static int _expires_in;

        private static int _refresh_expires_in;
        /// <summary>
        /// This boxed object serves only as a monitor. Token and CheckTokenLifeTime both lock it,
        /// and the nested lock on the same thread works because C# locks are re-entrant.
        /// </summary>
        private static readonly object lockRefreshToken = 0;

        private static String Access_token { get => _access_token; set => _access_token = value; }
        public static string Refresh_token { get => _refresh_token; set => _refresh_token = value; }
        
        public static int Expires_in { get => _expires_in; set => _expires_in = value; }
        public static int Refresh_expires_in { get => _refresh_expires_in; set => _refresh_expires_in = value; }
        public static DateTime TokenExpireTime { get; private set; }
        public static DateTime RefreshTokenExpireTime { get; private set; }

        public static String Token
        {
            get
            {
                lock (lockRefreshToken)
                {
                    if (string.IsNullOrEmpty(Access_token)) { getAccessToken(); }

                    CheckTokenLifeTime();
                    // Access_token is null here whenever the last server call failed, because
                    // ParseResponse clears it before checking the reply.
                    if (Access_token == null) { throw new Exception("TOKEN REVOKED"); }
                    else
                    {
                        return Access_token;
                    }
                }

            }

        }


        private static bool CheckTokenLifeTime()
        {
            lock (lockRefreshToken)
            {
                //TRICK TO FIND IF THE TOKEN EXPIRED
                if (RefreshTokenExpireTime == DateTime.MinValue) { RefreshTokenExpireTime = DateTime.Now.AddSeconds(-30); }
                // An unset refresh expiry is moved 30 seconds into the past so it counts as
                // expired. Once that time has passed and a refresh token exists, a full password
                // login replaces both tokens and the refresh step below is skipped.
                if (DateTime.Now >= RefreshTokenExpireTime && Refresh_token != null) { getAccessToken(); return true; }

                //TRICK TO FIND IF needs to be refreshed
                if (TokenExpireTime == DateTime.MinValue) { TokenExpireTime = DateTime.Now.AddSeconds(-3600); }
                // Refreshes once the current time is within 3600 seconds of access-token expiry.
                // With expires_in 7200 obtained at 10:00, renewal starts at 11:00. With expires_in
                // 300 the threshold is already past, so every Token read sends a refresh request.
                if (DateTime.Now >= TokenExpireTime.AddSeconds(-3600) && Refresh_token != null) { getRefreshToken(); }

                // Always returns true, and Token ignores the value and checks Access_token
                // instead.
                return true;
            }
        }
        private static void getAccessToken()
        {
            ServerService serverService = new ServerService();

            string userName = RegEfFull.GetLantetixValue("lantetixLogin");
            string password = RegEfFull.GetLantetixValue("lantetixPwd");

            Crypto.KeyEncrypt = "<encryption-key>";
            string lantetixPwd = Crypto.Decrypt(password);

            try
            {
                log.Info("accessToken request Begin");
                HttpContent content = new FormUrlEncodedContent(new List<KeyValuePair<string, string>>
                {
                    new KeyValuePair<string, string>("username", userName),
                    new KeyValuePair<string, string>("password", lantetixPwd),
                    new KeyValuePair<string, string>("grant_type", "password"),
                    new KeyValuePair<string, string>("client_id", "<client-id>")
                });
                // Adds the Accept header to the shared client's default headers only when it is
                // not already present.
                if (!ServerService.Client.DefaultRequestHeaders.Accept.Contains(new MediaTypeWithQualityHeaderValue("application/x-www-form-urlencoded"))) { ServerService.Client.DefaultRequestHeaders.Accept.Add(new MediaTypeWithQualityHeaderValue("application/x-www-form-urlencoded")); }
                // .Result blocks the calling thread until the endpoint answers; when called from
                // Token, the lock is still held during the wait. ParseResponse's result is
                // discarded, so success shows only through the updated static fields.
                ParseResponse(ServerService.Client.PostAsync(keycloak_url_prodution, content).Result);
            }
            catch (HttpRequestException e)
            {
                log.Error(e);
            }
            finally
            {
                log.Info("authenticate End");
            }
            return;
        }
        private static void getRefreshToken()
        {
            ServerService serverService = new ServerService();

            try
            {
                log.Info("refreshToken request Begin");
                // Exchanges the current refresh token for a new pair, using a different client_id
                // from the password login. A failed reply leaves Access_token null, which makes
                // Token throw.
                HttpContent content = new FormUrlEncodedContent(new List<KeyValuePair<string, string>>
                            {
                                new KeyValuePair<string, string>("grant_type", "refresh_token"),
                                new KeyValuePair<string, string>("refresh_token", Refresh_token),
                                new KeyValuePair<string, string>("client_id", "<test-client-id>")
                            });
                if (!ServerService.Client.DefaultRequestHeaders.Accept.Contains(new MediaTypeWithQualityHeaderValue("application/x-www-form-urlencoded"))) { ServerService.Client.DefaultRequestHeaders.Accept.Add(new MediaTypeWithQualityHeaderValue("application/x-www-form-urlencoded")); }
                ParseResponse(ServerService.Client.PostAsync(keycloak_url_prodution, content).Result);
            }
            catch (HttpRequestException e)
            {
                log.Error(e);
            }
            finally
            {
                log.Info("authenticate End");
            }

            return;
        }

        private static ResultValidation ParseResponse(HttpResponseMessage response)
        {
            // Access_token is cleared first so every early return or parse failure leaves no stale
            // token. Refresh_token and both expiry times keep their previous values in those
            // cases.
            Access_token = null;
            // A 503 is reported with code 0, and any other non-200 status is reported with its own
            // numeric code.
            if (response.StatusCode.Equals(HttpStatusCode.ServiceUnavailable)) { return ResultValidation.GetInvalidResult("ERR", 0); }
            if (!response.StatusCode.Equals(HttpStatusCode.OK)) { return ResultValidation.GetInvalidResult("ERR", (int)response.StatusCode); }
            string result = response.Content.ReadAsStringAsync().Result;


            try
            {
                if (result.IsNotEmpty())
                {
                    //get access token var
                    JObject deserialized = JObject.Parse(result);

                    //Keep the access token here
                    Access_token = (string)deserialized.GetValue("access_token");
                    Refresh_token = (string)deserialized.GetValue("refresh_token");

                    // A missing or non-integer expiry throws into the catch below, which clears
                    // Access_token even if it was already assigned.
                    Expires_in = (int)deserialized.GetValue("expires_in");
                    Refresh_expires_in = (int)deserialized.GetValue("refresh_expires_in");
                    // Each expiry is now plus the given seconds, so expires_in 300 read at
                    // 10:00:00 gives 10:05:00.
                    TokenExpireTime = Microsoft.VisualBasic.DateAndTime.DateAdd(DateInterval.Second, Expires_in, DateTime.Now);
                    RefreshTokenExpireTime = Microsoft.VisualBasic.DateAndTime.DateAdd(DateInterval.Second, Refresh_expires_in, DateTime.Now);

                    return ResultValidation.GetValidResult("Token Ok");
                }
            }
            catch (Exception e)
            {
                Access_token = null;
                log.Error(e);
            }
            // Reached for an empty body or a parse failure.
            return ResultValidation.GetInvalidResult("Server error!", 0);
        }
    }


}
