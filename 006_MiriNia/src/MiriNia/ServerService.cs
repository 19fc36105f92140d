/*
 * Connects the add-in's spreadsheet functions to a REST backend. One shared static HttpClient,
 * built by the first constructor call, posts JSON or sends GETs with a bearer token taken from
 * FunctionsAddin.myAuthenticate. Responses come back as text that GetResponseMessage,
 * GetResultFromData and GetValidResult turn into cell values, "#N/A", "#GETTINGDATA" placeholders
 * or error strings. Instrument codes are resolved to company codes through CompanyLookUp and the
 * cacheCodeConvert cache. Asynchronous calls go through ExcelTaskUtil, whose observables only seed
 * pending cache entries that other code later completes. The static flags ServerInMaintenance and
 * pingError are shared state written here and read elsewhere.
 */
namespace MiriNia
{
    using Lantetix.Excel.Common.Business;
    using Lantetix.Excel.Common.Utils;
    using ExcelDna.Integration;

    using Lantetix.Excel.Functions;
    using Lantetix.Excel.Functions.Model.UserLists;

    using WelnoFen;

    using log4net;
    using Newtonsoft.Json;
    using Newtonsoft.Json.Linq;

    using System;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.Linq;
    using System.Net;
    using System.Net.Http;
    using System.Net.Http.Headers;
    using System.Reflection;
    using System.Text;
    using System.Threading;
    using System.Threading.Tasks;
    using System.Windows;

    using Model;

    using static Lantetix.Excel.Functions.Constants;

    /// <summary>
    /// Any static method that touches Client needs at least one instance to have been constructed
    /// first, because the shared client is created only in the constructor.
    /// </summary>
    internal class ServerService
    {
        /// <summary>
        /// Set to true by GetResponseMessage on any non-200 status and back to false on a 200.
        /// While it is true, RequestConvertedCode skips writing to the code-convert cache.
        /// </summary>
        public static bool ServerInMaintenance = false;
        private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// Set to true when the first ping probe fails and back to false after a full timing run in
        /// GetPing.
        /// </summary>
        public static bool pingError = false;

        public static bool StockInCache = true;

        /// <summary>
        /// Per instance, so it starts out null in every new object. It is filled only on the
        /// construction that also builds the shared client, and it stays attached to that client's
        /// handler.
        /// </summary>
        CookieContainer _CookieContainer;

        public static HttpClient Client { get; set; }

        private static IWebProxy proxy { get; set; }

        private static HttpClientHandler clientHandler { get; set; }

        /// <summary>
        /// The client, handler, proxy and TLS setting are built once per process, guarded by Client
        /// being null. The connection limit is reapplied on every construction.
        /// </summary>
        public ServerService()
        {
            if (Client == null)
            {
                if (proxy == null)
                {
                    // The proxy is kept in a static field, so later handler builds in this process
                    // reuse it.
                    proxy = Proxy.getWebProxy();
                }
                if (_CookieContainer == null)
                {
                    _CookieContainer = new CookieContainer();
                }

                clientHandler = new HttpClientHandler { Proxy = proxy, CookieContainer = _CookieContainer };

                Client = new HttpClient(clientHandler)
                {
                    Timeout = TimeSpan.FromSeconds(150)
                };

                // ServicePointManager settings apply to the whole process, not just this client.
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls | SecurityProtocolType.Tls11 | SecurityProtocolType.Tls12;
            }
            // With NB_USABLE_THREAD at 4 the limit becomes 8. A value of zero or below falls back
            // to the processor count.
            if (NB_USABLE_THREAD > 0)
            {
                ServicePointManager.DefaultConnectionLimit = NB_USABLE_THREAD * 2;
            }
            else
            {
                ServicePointManager.DefaultConnectionLimit = NB_PROCESSOR;
            }
        }

        /// <summary>
        /// Hands the call to ExcelTaskUtil.Run, which registers an Excel-DNA observable keyed by
        /// the caller name and parameters. A result that is not a string becomes null through the
        /// as cast. Any exception is logged and also returns null.
        /// </summary>
        public string RunDownloadData(CacheItemCaller callerFunctionId, string[] parameters, string key)
        {
            try
            {
                return ExcelTaskUtil.Run(callerFunctionId, parameters, key, (cancellationToken) =>
                CheckCache(cancellationToken)) as string;
            }
            catch (Exception e)
            {
                log.Error("RunDownloadData", e);
                return null;
            }
        }

        private static async Task<string> CheckCache(CancellationToken cancellationToken)
        {
            return ("#GETTINGDATA");
        }

        /// <summary>
        /// Sends advParam as a UTF-8 JSON body with the current bearer token and deserializes the
        /// reply into T. Token and transport failures surface as exceptions, and nothing is mapped
        /// to an error string.
        /// </summary>
        public static T DownloadDataWithOutErrorHandling<T>(string url, string advParam)
        {
            StringContent content = new StringContent(advParam, System.Text.Encoding.UTF8, "application/json");
            // An expired token is cleared, and the Token getter is then expected to supply a fresh
            // one. Null here means re-authentication failed.
            if (!FunctionsAddin.myAuthenticate.CheckTokenLifeTime())
            {
                FunctionsAddin.myAuthenticate.ClearToken();
                if (FunctionsAddin.myAuthenticate.Token == null)
                {
                    throw new Exception("Authentication failed, jwt token is null");
                }
            }
            string jwtToken = FunctionsAddin.myAuthenticate.Token;
            // The header is set on the shared client's default headers, so it stays in force for
            // every later request through that client until it is replaced.
            Client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Bearer", jwtToken);
            // Blocks on the POST and on reading the body. A non-200 reply becomes a serialized
            // error object, which deserialization then maps onto T.
            string webData = GetResponseMessage(Client.PostAsync(url, content).Result).Result;
            return JsonConvert.DeserializeObject<T>(webData);
        }

        /// <summary>
        /// Same request as DownloadDataWithOutErrorHandling, but each failure is turned into a
        /// numbered error string through Error.displayError. displayError is passed through so the
        /// caller decides whether it is shown to the user.
        /// </summary>
        public static string DownloadData(string url, string advParam, bool displayError = false)
        {
            try
            {
                StringContent content = new StringContent(advParam, System.Text.Encoding.UTF8, "application/json");
                if (FunctionsAddin.myAuthenticate.CheckTokenLifeTime() == false) // need to re launch authentification
                {
                    FunctionsAddin.myAuthenticate.ClearToken();
                    if (FunctionsAddin.myAuthenticate.Token == null)
                    {
                        return (string)Error.displayError("#Err 1001 - Session timeout : please refresh", displayError);
                    }
                }
                string jwtToken = FunctionsAddin.myAuthenticate.Token;
                Client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Bearer", jwtToken);
                return GetResponseMessage(Client.PostAsync(url, content).Result).Result;
            }
            catch (AggregateException e)
            {
                log.Error("DownloadDataAsyncNoCancel TaskCanceledException [" + url + advParam + "] ", e);
                return (string)Error.displayError("#Err 1003 - Internal Error : InfGet 3", displayError);
            }
            catch (TaskCanceledException e)
            {
                log.Error("DownloadDataAsyncNoCancel TaskCanceledException [" + url + advParam + "] ", e);
                return (string)Error.displayError("#Err 1003 - Internal Error : InfGet 1", displayError);
            }
            catch (Exception e)
            {
                // A "session revoked" message from the server clears the stored token, so the next
                // call re-authenticates instead of reusing it.
                if (e.Message.ContainsIgnoreCase(Error.GetMessage("#Err 1002 - Session revoked : please refresh")))
                {
                    FunctionsAddin.myAuthenticate.ClearToken();
                    return (string)Error.displayError("#Err 1002 - Session revoked : please refresh", displayError);
                }
                log.Error("DownloadDataAsyncNoCancel Exception", e);
                return (string)Error.displayError("#Err 1003 - Internal Error : InfGet 2", displayError);
            }
        }

        /// <summary>
        /// Maps a raw response body to the string a cell shows. The checks run in order: empty
        /// gives "#GETTINGDATA", "#N/A" passes through, known error strings are formatted, non-JSON
        /// text passes through, and JSON is then inspected by its top-level keys. Only the callers
        /// INFGETHIST and INFGETTABLE take the matrix path for JSON that has none of the recognised
        /// keys.
        /// </summary>
        public static string GetResultFromData(string responseString, string caller = null)
        {
            bool cachable = caller != null && (caller.EqualsIgnoreCase("INFGETHIST") || caller.EqualsIgnoreCase("INFGETTABLE"));

            if (string.IsNullOrEmpty(responseString))
            {
                return ("#GETTINGDATA");
            }

            if (responseString.EqualsIgnoreCase("#N/A"))
            {
                return (responseString);
            }

            if (Error.IsAnError(responseString))
            {
                return (string)Error.displayError(responseString, false);
            }

            try
            {
                string result = "#GETTINGDATA";
                if (responseString.EqualsIgnoreCase("#GETTINGDATA"))
                {
                    return result;
                }

                // Safe to index here because empty input already returned above. Example: "12.5"
                // is returned unchanged.
                if (responseString[0] != '{') // not JSON
                {
                    return (responseString);
                }

                var myJsonObject = JObject.Parse(responseString);

                if (myJsonObject.ContainsKey("data"))
                {
                    // Example: {"data":{"value":"3"}} with no caller gives "3". With caller
                    // "INFGETHIST" the whole data object is returned as JSON text instead, because
                    // GetValidResult takes its caller branch.
                    JObject dataJson = (JObject)myJsonObject.GetValue("data");
                    if (dataJson.ContainsKey("errorCode"))
                    {
                        result = Error.GetErrorFromJson(dataJson.ToString(), false);
                    }
                    else
                    {
                        return (GetValidResult(myJsonObject, caller));
                    }
                }

                else if (myJsonObject.ContainsKey("dataArray"))
                {
                    // An array payload is re-serialized and returned whole for the caller to
                    // unpack.
                    return (JsonConvert.SerializeObject(((JArray)myJsonObject.GetValue("dataArray"))));
                }
                else if (myJsonObject.ContainsKey("errorCode"))
                {
                    result = Error.GetErrorFromJson(responseString);
                }
                else if (cachable)
                {
                    return GetValidMatrixResult(myJsonObject);
                }

                // Still "#GETTINGDATA" when the object has none of the recognised keys and the
                // caller is not cachable.
                return result;
            }
            catch (Exception e)
            {
                log.Warn(e);
                return (string)Error.displayError("#Err 2000 - Error Getting Data", false);
            }
        }

        /// <summary>
        /// Synchronous single-value request. It validates advParam into the POST body first and
        /// returns the validation error without any network call if that fails. The parsed result
        /// is stored in cacheInfGetPanel unless the call comes from the panel.
        /// </summary>
        public string RequestDataSync(string companyCode, Field myField, string advParam, string customField = null, bool fromPanel = false)
        {
            string url = GetURLFromField(myField, companyCode);
            AdvancedParameters advProp = new AdvancedParameters(advParam, ConvertDoubleToInt: true);
            // this validation is for parameter validation
            string postData = advProp.ValidateAllParameters(companyCode, "", myField, CacheItemCaller.INFGET, customField, null, fromPanel).Text;

            if (Error.IsAnError(postData))
            {
                return (string)Error.displayError(postData, fromPanel);
            }

            // DownloadData already turns transport and session failures into error strings, so
            // those are caught by the checks below rather than by the try.
            string responseString = DownloadData(url, postData, fromPanel);

            if (string.IsNullOrEmpty(responseString))
            {
                return ("#GETTINGDATA");
            }

            if (responseString.EqualsIgnoreCase("#N/A"))
            {
                return (responseString);
            }

            if (Error.IsAnError(responseString))
            {
                return (string)Error.displayError(responseString, fromPanel);
            }

            try
            {
                string result = "#GETTINGDATA";
                if (responseString.EqualsIgnoreCase("#GETTINGDATA"))
                {
                    return result;
                }

                // Unlike GetResultFromData there is no non-JSON pass-through here, so plain text
                // that is not an error goes to the catch and returns the InfGet 3 error.
                var myJsonObject = JObject.Parse(responseString);
                if (myJsonObject.ContainsKey("data"))
                {
                    JObject dataJson = (JObject)myJsonObject.GetValue("data");
                    if (dataJson.ContainsKey("errorCode"))
                    {
                        result = Error.GetErrorFromJson(dataJson.ToString(), fromPanel);
                    }
                    else
                    {
                        result = GetValidResult(myJsonObject, fromDisplayResult: fromPanel);
                    }
                }
                else if (myJsonObject.ContainsKey("errorCode"))
                {
                    result = Error.GetErrorFromJson(responseString, fromPanel);
                }

                if (!fromPanel)
                {
                    // The key is built from the raw advParam, not from the validated postData, so
                    // it matches what the caller passed in.
                    string key = CacheInfGetPanel.GetKey(companyCode, myField.FieldId, advParam);
                    FunctionsAddin.cacheInfGetPanel[key] = result;
                }

                return result;
            }
            catch (Exception e)
            {
                log.Warn(e);
                return (string)Error.displayError("#Err 1003 - Internal Error : InfGet 3", false);
            }
        }

        // this function is used when returning formula result to the user.
        public static string GetValidResult(JObject myJsonObject, string caller = null, bool fromDisplayResult = false)
        {
            string result = null;
            // With any non-empty caller, only the "data" token is returned, as JSON text, or null
            // when it is missing. The scalar handling below is skipped.
            if (caller.IsNotEmpty())
            {
                if (myJsonObject.TryGetValue("data", out JToken innerbJson))
                {
                    return JsonConvert.SerializeObject(innerbJson);
                }
                return result;
            }

            // Expects "data" to be an object. GetResultFromData and RequestDataSync only call this
            // after checking that key exists.
            JObject myJson = (JObject)myJsonObject.GetValue("data");
            var value = (string)myJson.GetValue("value");
            if (myJson.ContainsKey("isNullVal"))
            {
                myJson.GetValue("isNullVal").TryConvertValue(out bool isNullVal, false);
                // Example: {"value":"7","isNullVal":true} gives "#N/A", and with isNullVal false
                // it gives "7". An isNullVal value that cannot be converted falls back to false.
                result = isNullVal ? "#N/A" : value;
                if (myJson.ContainsKey("entity") && (int)myJson.GetValue("entity") == 21) // ConsensusReco
                {
                    // Entity 21 replaces the result with the DTO's value even when isNullVal has
                    // just produced "#N/A".
                    ConsensusRecoDto consensusRecoPricingDto = Transparency.CreateGenericItem<ConsensusRecoDto>(myJson);
                    result = consensusRecoPricingDto.value;
                }
            }
            else
            {
                result = value;
            }

            // A server error object inside "data" has a null value, so its message is formatted as
            // the result.
            if ((result == null) && myJson.ContainsKey("errorCode"))
            {
                result = (string)Error.displayError((string)myJson.GetValue("message"), fromDisplayResult);
            }

            return result;
        }

        // this function is used when returning formula result to the user.
        public static string GetValidMatrixResult(JObject myJsonObject)
        {
            // Works on the top-level object, not on "data". The steps below run in order, so a
            // later step can override an earlier one.
            string result;
            string value = null;

            try
            {
                if (myJsonObject.TryGetValue("value", out JToken myJson))
                {
                    value = (string)myJson;
                }

                // A "columns" key overrides any scalar "value" and returns the whole object as
                // JSON text for table rendering.
                if (myJsonObject.ContainsKey("columns"))
                {
                    value = JsonConvert.SerializeObject(myJsonObject);
                }

                if (myJsonObject.ContainsKey("isNullVal"))
                {
                    myJsonObject.GetValue("isNullVal").TryConvertValue(out bool isNullVal, false);
                    result = isNullVal ? "#N/A" : value;
                }
                else
                {
                    result = value;
                }

                if ((result == null) && myJsonObject.ContainsKey("errorCode"))
                {
                    result = (string)Error.displayError((string)myJsonObject.GetValue("message"), false);
                }
            }
            catch (Exception)
            {
                // Any failure while reading the object, such as a value that cannot be cast to a
                // string, falls back to returning the whole object serialized.
                result = JsonConvert.SerializeObject(myJsonObject);
            }

            return result;
        }

        /// <summary>
        /// Resolves an instrument code or ISIN to a company code, using cacheCodeConvert before
        /// calling the lookup service. Returns null on any exception, which ConvertToCompanyCode
        /// maps to a no-match error.
        /// </summary>
        private static string GetCompanyCodeDirectly(string inputCode)
        {
            FunctionsAddin.activity.AddCodeConvertCall();

            try
            {
                // Codes containing ':' are keyed as instrument codes, and all others as ISINs. The
                // key is upper-cased for every cache access so that lookups ignore case.
                string keyConvertCode = inputCode.ContainsIgnoreCase(":") ?
                    CacheInfGetPanel.GetKey("instrument", "company", inputCode) : CacheInfGetPanel.GetKey("isin", "company", inputCode);

                if (FunctionsAddin.cacheCodeConvert.ContainsKey(keyConvertCode.ToUpper()))
                {
                    CacheItem myCachedResult = FunctionsAddin.cacheCodeConvert[keyConvertCode.ToUpper()];
                    // A cache entry still in INIT is a pending request with a placeholder result,
                    // so it is skipped and a fresh lookup is made instead.
                    if (myCachedResult != null && myCachedResult.Status > Constants.CacheItemStatus.INIT)
                    {
                        return myCachedResult.Result.ToString();
                    }
                }

                ServerService serverService = new ServerService();
                // The "company" target falls to RequestConvertedCode's default branch, which
                // returns the lookup result's id and caches it under keyConvertCode.
                string result = serverService.RequestConvertedCode(string.Empty, "company", inputCode, keyConvertCode);
                return result;
            }
            catch (Exception ex)
            {
                log.Warn("GetCompanyCodeDirectly", ex);
                return null;
            }
        }

        private static string GetCodeFeedTicker(string inputCode)
        {
            if (!LantetixConnectionIsOk())
            {
                return (string)Error.displayError("#Err 1008 - Connection Error");
            }

            return string.Empty;
        }

        /// <summary>
        /// Picks the endpoint from the field's service list. Branches are tested in order and the
        /// first match wins, so a field carrying services from several groups follows the earliest
        /// group. The caller only affects the as-reported and details branches, and only for
        /// INFGETTABLE.
        /// </summary>
        public static string GetURLFromField(Field myField, string inputCode, CacheItemCaller? caller = null)
        {
            string url;
            if (myField.Services.Contains((int)proxyApi.promptdata) || myField.Services.Contains((int)proxyApi.historical_data)
               || myField.Services.Contains((int)proxyApi.consensus_holding) || myField.Services.Contains((int)proxyApi.options_derivatives)
               || myField.Services.Contains((int)proxyApi.historical_data_by_security) || myField.Services.Contains((int)proxyApi.lastprice)
               || myField.Services.Contains((int)proxyApi.orderbook))
            {
                // An input that IndexManager recognises as an index goes to the index route. An
                // empty code defaults to the company route.
                if (inputCode.IsNotEmpty())
                {
                    url = IndexManager.isValidIndex(inputCode) ? ROOT_URL + "/api/v1/timeserie/index/" : ROOT_URL + "/api/v1/timeserie/company/";
                }
                else
                {
                    url = ROOT_URL + "/api/v1/timeserie/company/";
                }

            }

            else if (myField.Services.Contains((int)proxyApi.esg_data_by_company))
            {
                url = ROOT_URL + "/api/v1/company/esg";
            }
            else if (myField.Services.Contains((int)proxyApi.metadata) || myField.Services.Contains((int)proxyApi.company_information) || myField.Services.Contains((int)proxyApi.isin_corporate_action))
            {
                if (inputCode.IsNotEmpty())
                {
                    url = IndexManager.isValidIndex(inputCode) ? ROOT_URL + "/api/v1/index/info/" : ROOT_URL + "/api/v1/company/info/";
                }
                else
                {
                    url = ROOT_URL + "/api/v1/company/info/";
                }
            }
            else if (myField.Services.Contains((int)proxyApi.lantetix_historical_data_refinitiv_identifier))
            {
                // Example: a field whose only service is the refinitiv-identifier one goes to the
                // second time-series route when useLantetixTS() is true, and to the company
                // time-series route otherwise.
                url = useLantetixTS() ? ROOT_URL + "/api/v1/lantetix/timeserie/" : ROOT_URL + "/api/v1/timeserie/company/";
            }
            else if (myField.Services.Contains((int)proxyApi.calculator_pricer)
              || myField.Services.Contains((int)proxyApi.calculator_yield) || myField.Services.Contains((int)proxyApi.calculator_new))
            {
                url = ROOT_URL + "/api/v1/calculator/";

            }
            else if (caller.HasValue && caller.Value == CacheItemCaller.INFGETTABLE && myField.Services.Contains((int)proxyApi.evolution_as_reported_data))
            {
                url = ROOT_URL + "/api/v1/company/as-reported/";
            }
            else if ((caller.HasValue && caller.Value == CacheItemCaller.INFGETTABLE && myField.Services.Contains((int)proxyApi.lantetix_fundamental_data_info)) || myField.Services.Contains((int)proxyApi.evolution_details) || myField.Services.Contains((int)proxyApi.corporate_group_members_details))
            {
                url = ROOT_URL + "/api/v1/company/details/";
            }
            else
            {
                url = ROOT_URL + "/api/v1/company/";
            }

            return url;
        }

        /// <summary>
        /// Builds the request body from advParam plus an identifier property and the field id, then
        /// posts it asynchronously. An unresolvable code returns a serialized 3002 error object. A
        /// failed request returns the exception message text.
        /// </summary>
        public async Task<string> GetTransparencyAsync(string companyCode, Field myField, string advParam, string custom_field)
        {
            string url = GetURLFromField(myField, companyCode);
            JObject myJson;
            try
            {
                // Invalid JSON in advParam is logged and replaced by an empty object, so the
                // request still goes out with only the added properties.
                myJson = JObject.Parse(advParam);
            }
            catch (Exception ex)
            {
                log.Warn(ex);
                myJson = new JObject();
            }
            string key = "company";
            string namedCode;
            // The branch order matters. Lantetix time series with an instrument code come first,
            // then indices, then plain codes without ':', and everything else goes through code
            // conversion.
            if (useLantetixTS() && companyCode.Contains(":") && myField.Services.Contains((int)proxyApi.lantetix_historical_data_refinitiv_identifier))
            {
                url = ROOT_URL + "/api/v1/lantetix/timeserie/";
                namedCode = GetCodeFeedTicker(companyCode);
                key = "instrument";
            }
            else if (IndexManager.isValidIndex(companyCode))
            {
                namedCode = IndexManager.getIndexName(companyCode);
                key = "instrument";
            }
            else if (Model.Instrument.IsValidEfCode(companyCode) && !companyCode.Contains(":"))
            {
                // A valid code without ':' is used as is, upper-cased, and sent under the
                // "company" property.
                namedCode = companyCode.ToUpper();
            }
            else
            {
                namedCode = GetCompanyCodeDirectly(companyCode);
            }

            if (namedCode == null || namedCode.ContainsIgnoreCase("#N/A"))
            {
                int errorCode = Error.GetErrorCode("#Err 3002 - No match found");
                var message = "#Err 3002 - No match found for [" + companyCode + "]";
                return JsonConvert.SerializeObject(Error.SetError(errorCode, message, errorCode));
            }
            // advParam must not already hold this property or "id", because JObject.Add throws on
            // a duplicate name and this line is outside the try.
            myJson.Add(key, namedCode);
            string myField_id;
            // A custom field starting with "#" replaces the field's own id in the request.
            if (custom_field.IsNotEmpty() && custom_field.StartsWith("#"))
            {
                myField_id = custom_field;
            }
            else
            {
                myField_id = myField.FieldId;
            }

            myJson.Add("id", myField_id);

            advParam = JsonConvert.SerializeObject(myJson);
            try
            {
                StringContent content = new StringContent(advParam, System.Text.Encoding.UTF8, "application/json");

                // Unlike DownloadData, the token's lifetime is not checked here, so the stored
                // token is sent as it is.
                string jwtToken = FunctionsAddin.myAuthenticate.Token;
                Client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Bearer", jwtToken);
                return await GetResponseMessage(await Client.PostAsync(url, content));
            }
            catch (Exception ex)
            {
                log.Error("RequestTransparencyAsync", ex);
                sendCrashReport(ex);
                return ex.Message;
            }
        }

        /// <summary>
        /// Fetches the field dictionary. An empty or null body comes back as an empty string.
        /// </summary>
        public async Task<string> GetJsonFields()
        {
            string jwtToken = FunctionsAddin.myAuthenticate.Token;
            string url = ROOT_URL + "/api/v1/dictionary/layer";
            Client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Bearer", jwtToken);
            string result = await GetResponseMessage(await Client.GetAsync(url));
            return result.IsNotEmpty() ? result : string.Empty;
        }

        /// <summary>
        /// Fetches the user's lists. A non-200 reply arrives as a serialized error object, and
        /// deserialization maps that onto GetUserListsResponse.
        /// </summary>
        public async Task<GetUserListsResponse> GetUserLists()
        {
            string jwtToken = FunctionsAddin.myAuthenticate.Token;
            string url = ROOT_URL + "/api/v1/get-user-lists";
            Client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Bearer", jwtToken);
            string responseBody = await GetResponseMessage(await Client.GetAsync(url));
            return JsonConvert.DeserializeObject<GetUserListsResponse>(responseBody);
        }

        /// <summary>
        /// Uses the blocking, exception-throwing path, so token and network failures reach the
        /// caller as exceptions.
        /// </summary>
        public UserListDto GetUserList(string listId)
        {
            string url = ROOT_URL + "/api/v1/get-user-list";
            UserListRequest request = new UserListRequest(listId);
            DataItemDto response = DownloadDataWithOutErrorHandling<DataItemDto>(url, JsonConvert.SerializeObject(request));
            return response.Node;
        }

        public async Task<string> GetJsonApiParameters()
        {
            string jwtToken = FunctionsAddin.myAuthenticate.Token;
            string url = ROOT_URL + "/api/v1/dictionary/api-parameter/items";
            Client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Bearer", jwtToken);
            string result = await GetResponseMessage(await Client.GetAsync(url));
            return result.IsNotEmpty() ? result : string.Empty;
        }

        /// <summary>
        /// Maps a parameter type name, case-insensitively, to a dictionary sub-path. An
        /// unrecognised type leaves the path empty and queries the base api-parameter endpoint.
        /// </summary>
        public async Task<string> GetJsonParameters(string type)
        {
            string urlpath = string.Empty;
            switch (type.ToLower())
            {
                case "scalefactor":
                    urlpath = "/scale-factor";
                    break;
                case "referenceperiod":
                    urlpath = "/periods";
                    break;
                case "datasettype":
                    urlpath = "/dataset-types";
                    break;
                case "source":
                    urlpath = "/sources";
                    break;
            }
            string jwtToken = FunctionsAddin.myAuthenticate.Token;
            string url = ROOT_URL + "/api/v1/dictionary/api-parameter" + urlpath;
            Client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Bearer", jwtToken);
            string result = await GetResponseMessage(await Client.GetAsync(url));
            return result ?? string.Empty;
        }

        public async Task<string> GetJsonCurrencies()
        {
            string jwtToken = FunctionsAddin.myAuthenticate.Token;
            string url = ROOT_URL + "/api/v1/dictionary/currencies";
            Client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Bearer", jwtToken);
            string result = GetResponseMessage(Client.GetAsync(url).Result).Result;
            return result ?? string.Empty;
        }

        /// <summary>
        /// Looks up inputCode, reads the requested code type from the first match only, and caches
        /// the answer as a TERMINATED item. "#N/A" means there was no match or the match lacks that
        /// code type. Blocks on the lookup task.
        /// </summary>
        public string RequestConvertedCode(string fromSource, string toSource, string inputCode, string key, bool activeOnly = false)
        {
            string result;

            var task = CompanyLookUp.lookupItems(inputCode, CancellationToken.None, activeOnly, 20);

            LookupItemsDto lookupResult;
            lookupResult = task.Result;

            if (lookupResult == null)
            {
                return (string)Error.displayError("#Err 1005 - Internal Server Error", false);
            }

            // A count of zero is read before results is touched, so the ElementAt(0) below only
            // runs when at least one match was reported.
            if (lookupResult.count == 0)
            {
                result = "#N/A";
            }
            else
            {
                LookupItemDto firstResult = lookupResult.results.ElementAt(0);
                if (toSource.EqualsIgnoreCase("isin"))
                {
                    // The ISIN, instrument and bloomberg code fields are collections, and only
                    // their first element is used.
                    result = firstResult.isin != null ? firstResult.isin.First().ToString() : "#N/A";
                }
                else if (toSource.EqualsIgnoreCase("instrument"))
                {
                    result = firstResult.lantetix_code != null ? firstResult.lantetix_code.First().ToString() : "#N/A";
                }
                else if (toSource.EqualsIgnoreCase("bloomberg"))
                {
                    result = firstResult.bg_code != null ? firstResult.bg_code.First().ToString() : "#N/A";
                }
                else if (toSource.EqualsIgnoreCase("ticker"))
                {
                    result = firstResult.ticker != null ? firstResult.ticker : "#N/A";
                }
                else if (toSource.EqualsIgnoreCase("company name"))
                {
                    result = firstResult.name != null ? firstResult.name : "#N/A";
                }
                else
                {
                    // Any other toSource, including "company", returns the match's id.
                    result = firstResult.id;
                }
            }


            // While a non-200 reply is in effect, results are returned but not cached.
            if (!ServerInMaintenance)
            {
                if (key.IsEmpty())
                {
                    key = CacheCodeConvert.GetKey(fromSource, toSource, inputCode);
                }

                // "#N/A" counts as non-empty, so no-match answers are cached too and will not be
                // looked up again.
                if (result.IsNotEmpty())
                {
                    IExcelObserver nullObs = null;
                    // An empty parameter array and a null observer mark this as a completed entry
                    // with nothing left to notify.
                    CacheItem myCachedResult = new CacheItem(CacheItemStatus.TERMINATED, new string[] { }, nullObs, result, null);
                    FunctionsAddin.cacheCodeConvert[key.ToUpper()] = myCachedResult;
                }
            }

            return result;
        }

        public static void ReportingCall(string data, string URL)
        {
            return;
        }

        /// <summary>
        /// Turns an HTTP reply into text. A 200 gives the body. Any other status, including other
        /// 2xx codes, sets ServerInMaintenance and gives a serialized error object. Example: a 404
        /// gives SetError(500, "#Err 1005 - Internal Server Error", 404), and a 503 gives the 1007
        /// error.
        /// </summary>
        internal static async Task<string> GetResponseMessage(HttpResponseMessage response)
        {
            string result;
            if (response.StatusCode == HttpStatusCode.OK)
            {
                ServerInMaintenance = false;

                try
                {
                    result = await response.Content.ReadAsStringAsync();
                }
                catch (TaskCanceledException e)
                {
                    log.Error("GetResponseMessage ", e);
                    result = "#Err 2000 - Error Getting Data";
                }
            }
            else
            {
                ServerInMaintenance = true;
                if (response.StatusCode == HttpStatusCode.ServiceUnavailable)
                {
                    result = JsonConvert.SerializeObject(Error.SetError(503, "#Err 1007 - Service Unavailable", (int)response.StatusCode));
                }
                else
                {
                    result = JsonConvert.SerializeObject(Error.SetError(500, "#Err 1005 - Internal Server Error", (int)response.StatusCode));
                }
            }

            return result;
        }

        internal static bool LantetixConnectionIsOk()
        {
            return false;
        }

        internal static void sendCrashReportEvent(object sender, UnhandledExceptionEventArgs e)
        {
            sendCrashReport(e.ExceptionObject as Exception);
        }

        internal static void sendCrashReport(Exception ex, string message = null)
        {
            string url = "http://reports.example/piwik/reportingObj/addin-crash-report.php?user=";
            string data = (message ?? string.Empty) + ex.StackTrace + (Activity.GetVersions(false)).ToString();
            ReportingCall(data, url);
        }

        /// <summary>
        /// Measures the average round-trip time in milliseconds to the ping endpoint. When ROOT_URL
        /// is not the local development URL, a single probe runs first. If that probe fails or gets
        /// a non-success status, pingError is set and 35 is returned without any timing.
        /// </summary>
        internal static double GetPing()
        {
            HttpResponseMessage response = null;
            ServerService serverService = new ServerService();
            string URL = ROOT_URL + "/ping-pong";
            int nbTest = 5;
            var responseTimeArray = new double[nbTest];
            int serverError = 0;
            if (!ROOT_URL.ContainsIgnoreCase(LOCAL_DEV_URL))
            {
                try
                {
                    response = Client.GetAsync(URL).Result;
                    if (!response.IsSuccessStatusCode)
                    {
                        pingError = true;
                        log.Warn($"GetPing failed - status code: {response.StatusCode}");
                        return 35;
                    }
                }
                catch (Exception ex)
                {
                    log.Error("GetPing", ex);
                    pingError = true;
                    return 35;
                }
            }
            // Five timed requests follow. A failed request is counted in serverError, but its
            // elapsed time is still recorded in the finally block.
            for (int i = 0; i < nbTest; i++)
            {
                Stopwatch responseTimer = new Stopwatch();
                responseTimer.Start();
                try
                {
                    response = Client.GetAsync(URL).Result;
                }
                catch (AggregateException e)
                {
                    log.Warn("GetPing", e);
                    serverError++;
                }
                finally
                {
                    responseTimer.Stop();
                    responseTimeArray[i] = responseTimer.Elapsed.TotalMilliseconds;
                }
            }

            // Avoiding fisrt call which is generally quite long
            responseTimeArray = responseTimeArray.Where(w => w != responseTimeArray[0]).ToArray();
            // Every sample equal to the first is removed before averaging, so the average covers
            // the remaining samples.
            pingError = false;
            return responseTimeArray.AsQueryable().Average();
        }

        /// <summary>
        /// Fetches an index listing from a fixed external address and parses the body with
        /// HtmlWrapper.LoadIndex. No header is set here, so whatever Authorization header the
        /// shared client last received is sent with it.
        /// </summary>
        public string[][] GetListOfIndex()
        {
            string url = "https://www.analytics.example/Eurofin/magic?id=getallindex&nb=1&p0=1";
            string response = GetResponseMessage(Client.GetAsync(url).Result).Result;
            if (response != null)
            {
                string[][] result = HtmlWrapper.LoadIndex(response, 0);
                return result;
            }

            return null;
        }

        /// <summary>
        /// Fetches the index list from the backend. An empty body gives an empty list rather than
        /// null.
        /// </summary>
        public List<IndexInfoListDto> GetListOfIndexList()
        {
            string jwtToken = FunctionsAddin.myAuthenticate.Token;
            string url = ROOT_URL + "/api/v1/index/info/list";
            Client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Bearer", jwtToken);
            string result = GetResponseMessage(Client.GetAsync(url).Result).Result;
            if (result.IsNotEmpty())
            {
                return JsonConvert.DeserializeObject<List<IndexInfoListDto>>(result);
            }

            return new List<IndexInfoListDto>();
        }

        /// <summary>
        /// Normalises any input code to a company code. A code with ':' or one of 12 characters
        /// (ISIN length) is looked up. An index maps to its name. Anything else is returned
        /// unchanged. Example: "ABC" passes through as "ABC".
        /// </summary>
        public static string ConvertToCompanyCode(string inputCode)
        {
            string result;
            if (inputCode.Contains(":"))
            {
                result = GetCompanyCodeDirectly(inputCode);
            }
            else if (IndexManager.isValidIndex(inputCode))
            {
                result = IndexManager.getIndexName(inputCode);
            }
            else if (inputCode.Length == 12)
            {
                result = GetCompanyCodeDirectly(inputCode);
            }
            else
            {
                result = inputCode;
            }

            // Null, not-found, server-error and "#N/A" results are all collapsed into the single
            // 3002 no-match message.
            return result == null || result.ContainsIgnoreCase("#Err 3002 - No match found") || result.ContainsIgnoreCase("#Err 1005 - Internal Server Error") || result.ContainsIgnoreCase("#N/A") ? "#Err 3002 - No match found" : result;
        }

        private static class ExcelTaskUtil
        {
            /// <summary>
            /// Caller ids from 1000 to 1002 inclusive that have no explicit case in Subscribe are
            /// treated as array callers.
            /// </summary>
            private const int FirstArrayCaller = 1000;
            private const int LastArrayCaller = 1002;

            /// <summary>
            /// Excel-DNA's Observe reuses one observable per distinct function name and parameter
            /// array. The factory below, and so taskSource, runs only when that pair has no live
            /// observable yet.
            /// </summary>
            public static object Run<TResult>(CacheItemCaller callerFunctionId, string[] callerParameters, string key, Func<CancellationToken, Task<TResult>> taskSource)
            {
                return ExcelAsyncUtil.Observe(Enum.GetName(typeof(CacheItemCaller), callerFunctionId), callerParameters, () =>
                {
                    CancellationTokenSource cts = new CancellationTokenSource();
                    return new ExcelTaskObservable<TResult>(taskSource(cts.Token), cts, callerParameters, key, callerFunctionId);
                });
            }

            /// <summary>
            /// Bridges one Excel-DNA topic to the add-in caches. Subscribing registers or reads a
            /// cache entry keyed by _key, and the observer stored in that entry receives the value
            /// when another part of the add-in completes it.
            /// </summary>
            private class ExcelTaskObservable<TResult> : IExcelObservable
            {
                public IExcelObserver Observer;
                private readonly Task<TResult> _task;
                private readonly CancellationTokenSource _cts;
                public string[] _parameters;
                public string _key;
                public CacheItemCaller _callerFunctionId;

                public ExcelTaskObservable(Task<TResult> task, string[] parameters, string key, CacheItemCaller caller)
                {
                    _task = task;
                    _parameters = parameters;
                    _key = key;
                    _callerFunctionId = caller;
                }

                public ExcelTaskObservable(Task<TResult> task, CancellationTokenSource cts, string[] parameters, string key, CacheItemCaller caller)
                    : this(task, parameters, key, caller)
                {
                    _cts = cts;
                }

                /// <summary>
                /// Routes by caller to one of three caches, each guarded by a lock on the cache
                /// itself. The same pattern applies to each: an existing entry past INIT is pushed
                /// to the observer at once; an existing entry still in INIT gets nothing and waits;
                /// a new key gets an INIT placeholder in both the cache and its pending list.
                /// </summary>
                public IDisposable Subscribe(IExcelObserver observer)
                {
                    Observer = observer;
                    switch (_callerFunctionId)
                    {
                        case CacheItemCaller.INFGETHIST:
                        case CacheItemCaller.INFGETTABLE:
                            SubscribeArray(observer);
                            break;
                        case CacheItemCaller.INFGET:
                            lock (FunctionsAddin.cacheInfGet)
                            {
                                if (FunctionsAddin.cacheInfGet.ContainsKey(_key))
                                {
                                    CacheItem cachedItem = FunctionsAddin.cacheInfGet[_key];
                                    if (cachedItem.Status > CacheItemStatus.INIT)
                                    {
                                        observer.OnNext(cachedItem);
                                    }
                                }
                                else
                                {
                                    // The cache is cleared before a new entry is added, so
                                    // ClearCache(false) runs only when a key is first seen.
                                    FunctionsAddin.cacheInfGet.ClearCache(false);
                                    CacheItem newItem = new CacheItem(CacheItemStatus.INIT, _parameters, observer, "#GETTINGDATA", _callerFunctionId);
                                    FunctionsAddin.cacheInfGet[_key] = newItem;
                                    FunctionsAddin.cacheInfGet.InfGetPendingCache[_key] = newItem;
                                }
                            }
                            break;
                        case CacheItemCaller.CC_COMPANY_CALLER:
                        case CacheItemCaller.CC_INSTRUMENT_CALLER:
                        case CacheItemCaller.INFCODECONVERT:
                            lock (FunctionsAddin.cacheCodeConvert)
                            {
                                if (FunctionsAddin.cacheCodeConvert.ContainsKey(_key))
                                {
                                    CacheItem cachedItem = FunctionsAddin.cacheCodeConvert[_key];
                                    if (cachedItem.Status > CacheItemStatus.INIT)
                                    {
                                        observer.OnNext(cachedItem);
                                    }
                                }
                                else
                                {
                                    CacheItem newItem = new CacheItem(CacheItemStatus.INIT, _parameters, observer, "#GETTINGDATA", _callerFunctionId);
                                    FunctionsAddin.cacheCodeConvert[_key] = newItem;
                                    FunctionsAddin.cacheCodeConvert.PendingCache[_key] = newItem;
                                }
                            }
                            break;
                        default:
                            int callerValue = (int)_callerFunctionId;
                            if (callerValue >= FirstArrayCaller && callerValue <= LastArrayCaller)
                            {
                                SubscribeArray(observer);
                            }
                            break;
                    }

                    // The returned disposable does nothing, so unsubscribing leaves the cache
                    // entry and the task in place.
                    return DefaultDisposable.Instance;
                }

                private void SubscribeArray(IExcelObserver observer)
                {
                    lock (FunctionsAddin.cacheInfArrays)
                    {
                        if (FunctionsAddin.cacheInfArrays.ContainsKey(_key))
                        {
                            CacheItem cachedItem = FunctionsAddin.cacheInfArrays[_key];
                            if (cachedItem.Status > CacheItemStatus.INIT)
                            {
                                observer.OnNext(cachedItem);
                            }
                        }
                        else
                        {
                            // A contribution call shows "#SENDING_DATA" while pending, and every
                            // other array caller shows "#GETTINGDATA".
                            string initialResult = _callerFunctionId.Equals(CacheItemCaller.INFCONTRIBUTE) ? "#SENDING_DATA" : "#GETTINGDATA";
                            FunctionsAddin.cacheInfArrays.ClearCache(false);
                            CacheItem newItem = new CacheItem(CacheItemStatus.INIT, _parameters, observer, initialResult, _callerFunctionId);
                            FunctionsAddin.cacheInfArrays[_key] = newItem;
                            FunctionsAddin.cacheInfArrays.InfGetMatrixPendingCache[_key] = newItem;
                        }
                    }
                }
            }

            /// <summary>
            /// Shared no-op disposable returned by every Subscribe call. The private constructor
            /// keeps Instance as the only object.
            /// </summary>
            private sealed class DefaultDisposable : IDisposable
            {
                public static readonly DefaultDisposable Instance = new DefaultDisposable();

                private DefaultDisposable()
                {
                }

                public void Dispose()
                {
                }
            }

            /// <summary>
            /// Wraps a CancellationTokenSource so that disposing cancels its token. The
            /// parameterless constructor creates its own source.
            /// </summary>
            private sealed class CancellationDisposable : IDisposable
            {
                private readonly CancellationTokenSource cts;

                public CancellationDisposable(CancellationTokenSource cts)
                {
                    this.cts = cts ?? throw new ArgumentNullException("cts");
                }

                public CancellationDisposable() : this(new CancellationTokenSource())
                {
                }

                public CancellationToken Token
                {
                    get { return cts.Token; }
                }

                public void Dispose()
                {
                    cts.Cancel();
                }
            }
        }
    }
}
