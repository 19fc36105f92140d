using System.Net.Http;
using System.Net.Http.Headers;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using Lantetix.Excel.Common.Model;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using WelnoFen;
using static Lantetix.Excel.Functions.Constants;

namespace MiriNia
{
    /// <summary>
    /// Company search and company metadata, posted through ServerService's shared client like the
    /// other data requests. Both routes answer {"data": {...}}; an answer without data, or whose
    /// data is an error, gives null.
    /// </summary>
    internal static class CompanyLookUp
    {
        public static async Task<LookupItemsDto> lookupItems(string text, CancellationToken cancellation, bool activeOnly, int limit)
        {
            var request = new AutocompleteRequest { search = text, activeOnly = activeOnly, limit = limit };
            string answer = await Post(ROOT_URL + URL_LAYER_LOOKUP_COMPANY, JsonConvert.SerializeObject(request), cancellation).ConfigureAwait(false);
            return GetData(answer)?.ToObject<LookupItemsDto>();
        }

        /// <summary>
        /// Same search as INFCODECONVERT makes (inactive companies included, 20 matches), waited
        /// for.
        /// </summary>
        public static LookupItemsDto lookupItems(string text)
        {
            return lookupItems(text, CancellationToken.None, false, 20).Result;
        }

        public static CompanyMetaDto getCompanyMeta(string code)
        {
            var request = new JObject { [JSON_PARAM_REF_COMPANY] = code };
            string answer = Post(ROOT_URL + URL_LAYER_GENERAL_COMPANY, request.ToString(Formatting.None), CancellationToken.None).Result;
            return GetData(answer)?.ToObject<CompanyMetaDto>();
        }

        /// <summary>
        /// The awaits leave the caller's context, so the waiting overloads can be called from the
        /// panels' thread.
        /// </summary>
        private static async Task<string> Post(string url, string json, CancellationToken cancellation)
        {
            // The constructor builds the shared client on first use.
            new ServerService();
            ServerService.Client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Bearer", FunctionsAddin.myAuthenticate.Token);
            StringContent content = new StringContent(json, Encoding.UTF8, "application/json");
            HttpResponseMessage response = await ServerService.Client.PostAsync(url, content, cancellation).ConfigureAwait(false);
            return await ServerService.GetResponseMessage(response).ConfigureAwait(false);
        }

        private static JObject GetData(string answer)
        {
            try
            {
                JObject data = JObject.Parse(answer)["data"] as JObject;
                return data != null && data["errorCode"] == null ? data : null;
            }
            catch (JsonReaderException)
            {
                return null;
            }
        }
    }
}
