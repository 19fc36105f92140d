/*
 * Fetches the transparency and audit detail behind a formula's value and turns the server's JSON
 * into typed DTOs. GetTransparency reads the formula's parameters, evaluates any Excel references,
 * resolves the field by id or name, and merges the advanced parameters with cached ones. It then
 * forces the transparency and audit flags on before calling ServerService. CreateItem picks a DTO
 * type from the numeric entity tag of the response's data object. Calculation items carry a
 * transparency array that CreateTransparency decodes the same way, and because its calculation
 * entries go back through CreateCalculatedItem, nesting is followed to any depth.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using log4net;
using Lantetix.Excel.Functions;
using Lantetix.Excel.Common.Utils;
using WelnoFen;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Lantetix.Excel.Common.Model;
using static Lantetix.Excel.Functions.Constants;
using MiriNia.Model;
using MiriNia.View;


namespace MiriNia
{
    /// <summary>
    /// Returned by CreateItem; data holds the decoded DTO, or stays null when the response is empty
    /// or its entity code is not handled.
    /// </summary>
    public class ClsItem
    {
        public object data;
    }

    public class Transparency
    {
        private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// Parameter 0 is the company, 1 the field, and 2 and 3 are optional advanced parameters.
        /// With codeConvert set, only the company text is resolved through CompanyLookUp and
        /// returned, skipping the field and the server call.
        /// </summary>
        internal static Object GetTransparency(Dictionary<int, string> mapFormula, bool codeConvert, CacheItemCaller callerId)
        {
            var arrParameters = ViewController.GetParameters(mapFormula);
            var companyFormula = arrParameters[0];
            // A leading "=" marks an Excel expression, and its evaluated display text is used in
            // its place; the field text below is handled the same way.
            if (companyFormula.StartsWith("="))
            {
                companyFormula = FunctionsAddin.XLapp.Evaluate(companyFormula).Text;
            }

            if (codeConvert)
            {
                return CompanyLookUp.lookupItems(companyFormula);
            }
            //Getting FieldID
            var fieldFormula = arrParameters[1];
            var strWithoutQuotesAdvPar = "";
            var advParFromCell = "";
            AdvancedParameters advancedParameter = null;

            if (fieldFormula.StartsWith("="))
            {
                fieldFormula = FunctionsAddin.XLapp.Evaluate(fieldFormula).Text;
            }

            // The field text first goes through GetFieldByCustomField and is tried as an id, then
            // as a field name. An empty id from that name lookup returns an ErrorItemDto naming
            // the text instead of calling the server.
            Field field = FieldManager.getFieldById(fieldFormula.GetFieldByCustomField());
            if (field == null)
            {
                // IF fieldId is FieldName
                var fieldId = FieldManager.GetFieldIdbyName(fieldFormula.GetFieldByCustomField());
                if (fieldId.IsEmpty()) { return new ErrorItemDto { ErrorCode = 3003, Message = "#Err 3010 - Invalid field_name [" + fieldFormula.GetFieldByCustomField() + "]" }; }
                field = FieldManager.getFieldById(fieldId);
            }

            // Parameter 2 is changed only when it starts with "=": it is evaluated, stripped of
            // single quotes and passed with the field through Functions.analyzeKeyWord. If any
            // step throws, the text as far as it got is kept and is also wrapped in an
            // AdvancedParameters. Plain text is passed on as typed.
            if (arrParameters.Count > 2)
            {
                strWithoutQuotesAdvPar = arrParameters[2];
                if (strWithoutQuotesAdvPar.StartsWith("="))
                {
                    try
                    {
                        strWithoutQuotesAdvPar = FunctionsAddin.XLapp.Evaluate(strWithoutQuotesAdvPar).Text;

                        if (strWithoutQuotesAdvPar.Contains("\'"))
                            strWithoutQuotesAdvPar = strWithoutQuotesAdvPar.RemoveAll("\'");


                        strWithoutQuotesAdvPar = Functions.analyzeKeyWord(strWithoutQuotesAdvPar, field, false);
                    }
                    catch
                    {
                        advancedParameter = new AdvancedParameters(strWithoutQuotesAdvPar);
                    }
                }
            }

            // A non-null parameter 3 takes precedence, replacing any AdvancedParameters created in
            // the catch above.
            if (arrParameters.Count > 3)
            {
                advParFromCell = arrParameters[3];
                if (advParFromCell != null)
                {
                    advancedParameter = new AdvancedParameters(advParFromCell);
                }
            }
            // The cache lookup is keyed by callerId. An invalid result stops here with its error
            // code and text, while a valid one supplies the JSON that is merged with parameter 2
            // below.
            if (advancedParameter != null)
            {
                ResultValidation resultAdvParCache = advancedParameter.GetAdvParamFromCache(callerId);
                if (resultAdvParCache.IsNotValid)
                {
                    return new ErrorItemDto { ErrorCode = resultAdvParCache.ErrorCode, Message = resultAdvParCache.Text };
                }
                else
                {
                    advParFromCell = resultAdvParCache.Text;
                }
            }

            //Composing AdvParam
            strWithoutQuotesAdvPar = JsonWrapper.MergeJson(advParFromCell, strWithoutQuotesAdvPar);
            // Runs outside the try below, so malformed JSON or another exception here reaches the
            // caller instead of becoming an error message.
            strWithoutQuotesAdvPar = ComposeAdvancedParameter(strWithoutQuotesAdvPar);

            try
            {
                var serverService = new ServerService();
                // .Result blocks until the server answers. The connection error text is passed
                // back unchanged, and any other failure, including one while decoding the
                // response, is logged and returned as the no-transparency message.
                var responseString = serverService.GetTransparencyAsync(companyFormula, field, strWithoutQuotesAdvPar, fieldFormula.ToUpper()).Result;
                if ("#Err 1008 - Connection Error".Equals(responseString))
                    return "#Err 1008 - Connection Error";
                return CreateItem(responseString, field.Services);
            }
            catch (Exception e)
            {
                log.Warn(e);
                return "#Err 2001 - No Transparency available";
            }
        }

        /// <summary>
        /// Empty text gives a ClsItem with null data. Otherwise the text must be a JSON object. A
        /// "data" object is decoded by its integer entity code, with some codes sharing a DTO type
        /// (5 and 11, 2 and 28), and an unknown code leaves data null. Without "data", the whole
        /// object is read as an ErrorItemDto.
        /// </summary>
        internal static ClsItem CreateItem(string myresponseString, List<Int32> fieldTypes)
        {
            var resp = new ClsItem();
            if (myresponseString.IsNotEmpty())
            {
                var jsonObject = JObject.Parse(myresponseString);
                if (jsonObject.ContainsKey("data"))
                {
                    var data = (JObject)jsonObject.GetValue("data");

                    var entity = (int)data.GetValue("entity");

                    if (entity == 6)
                    {
                        resp.data = CreateGenericItem<ErrorItemDto>(data);
                    }
                    else if (entity == 5) //==  "time_point"
                    {
                        resp.data = CreateGenericItem<TimePointDto>(data);
                    }
                    else if (entity == 14) //== price_target
                    {
                        resp.data = CreateGenericItem<TargetPriceDto>(data);

                    }
                    else if (entity == 11) // ======  "AGGREGATE"
                    {
                        resp.data = CreateGenericItem<TimePointDto>(data);
                    }
                    else if (entity == 2) //==  "company_info"
                    {
                        resp.data = CreateGenericItem<CompanyInfoItemDto>(data);
                    }
                    else if (entity == 3)
                    {
                        resp.data = CreateGenericItem<CompanyMetaItemDto>(data);
                    }
                    else if (entity == 1) //== "field_item"
                    {
                        resp.data = CreateGenericItem<FinancialMetaItemDto>(data);
                    }
                    else if (entity == 4) //== "calculation"
                    {
                        resp.data = CreateCalculatedItem(data);
                    }
                    else if (entity == 0)
                    {
                        resp.data = CreateGenericItem<FinancialItemDto>(data);
                    }
                    else if (entity == 9) //== "index"
                    {
                        resp.data = CreateGenericItem<IndexTimePointDto>(data);
                    }
                    else if (entity == 10) //== "index_metadata"
                    {
                        resp.data = CreateGenericItem<IndexMetaItemDto>(data);
                    }
                    else if (entity == 7) //== "beta"
                    {
                        resp.data = CreateGenericItem<BetaItemDto>(data);
                    }
                    else if (entity == 8) //== "volatility"
                    {
                        resp.data = CreateGenericItem<VolatilityItemDto>(data);
                    }
                    else if (entity == 12) //== "lookup"
                    {
                        resp.data = CreateGenericItem<LookupItemsDto>(data);
                    }
                    else if (entity == 21) //consensus 
                    {
                        resp.data = CreateGenericItem<ConsensusRecoDto>(data);
                    }
                    else if (entity == 26)
                    {
                        resp.data = CreateGenericItem<CompanyMetaDto>(data);
                    }
                    else if (entity == 28)
                    {
                        resp.data = CreateGenericItem<CompanyInfoItemDto>(data);
                    }
                    else if (entity == 29)
                    {
                        resp.data = CreateGenericItem<EsgItemDto>(data);
                    }
                }
                else
                {
                    resp.data = CreateGenericItem<ErrorItemDto>(jsonObject);
                }
            }
            return resp;
        }

        //Cluster and Average return an array of JObject to return
        private static List<Object> CreateTransparency(JArray array)
        {
            // Decodes each element by its entity code, but the codes differ from CreateItem: 13
            // and 15 appear only here, 12, 21, 28 and 29 only there, and 26 maps to
            // CompanyMetaItemDto here. Elements with an unknown code or a failed decode are
            // dropped, so the list can be shorter than the array.
            var resp = new List<Object>();
            // A non-object element makes this cast throw; CreateCalculatedItem catches that and
            // leaves its Transparency unset.
            foreach (JObject obj in array)
            {
                object item = null;
                var entity = (int)obj.GetValue("entity");

                if (entity == 6)
                {
                    item = CreateGenericItem<ErrorItemDto>(obj);
                }
                else if (entity == 5)  //==  "time_point"
                {
                    item = CreateGenericItem<TimePointDto>(obj);
                }
                else if (entity == 14) //== "price_target"
                {
                    item = CreateGenericItem<TargetPriceDto>(obj);


                }
                else if (entity == 15) //== "vwap"
                {
                    item = CreateGenericItem<VwapItemDto>(obj);
                }
                else if (entity == 11) //======  "AGGREGATE"
                {
                    item = CreateGenericItem<TimePointDto>(obj);
                }
                else if (entity == 2) //==  "company_info"
                {
                    item = CreateGenericItem<CompanyInfoItemDto>(obj);
                }
                else if (entity == 26)
                {
                    item = CreateGenericItem<CompanyMetaItemDto>(obj);
                }
                else if (entity == 1)  //== "field_item"
                {
                    item = CreateGenericItem<FinancialMetaItemDto>(obj);
                }
                else if (entity == 4)  //== "calculation"
                {
                    item = CreateCalculatedItem(obj);
                }
                else if (entity == 0)
                {
                    item = CreateGenericItem<FinancialItemDto>(obj);
                }
                else if (entity == 9)  //== "index"
                {
                    item = CreateGenericItem<IndexTimePointDto>(obj);
                }
                else if (entity == 10)  //== "index_metadata"
                {
                    item = CreateGenericItem<IndexMetaItemDto>(obj);
                }
                else if (entity == 7)  //== "beta"
                {
                    item = CreateGenericItem<BetaItemDto>(obj);
                }
                else if (entity == 8)  //== "volatility"
                {
                    item = CreateGenericItem<VolatilityItemDto>(obj);
                }
                else if (entity == 13)  // Summary Stats
                {
                    item = CreateGenericItem<SummaryStatsItemDto>(obj);
                }

                if (item != null)
                    resp.Add(item);
            }
            return resp;
        }

        // Gets the transparency item from the response data
        internal static T CreateGenericItem<T>(JObject myJsonObject)
        {
            // Round-trips the JObject through its JSON text into T. A deserialization error is
            // logged, and default(T), which is null for reference types, is returned.
            T resp = default(T);

            try
            {
                resp = JsonWrapper.ReadJsonTextObject<T>(myJsonObject.ToString());
            }
            catch (Exception e)
            {
                log.Warn(e);
            }

            return resp;
        }

        // Gets the transparency item from the response data for calculated items
        private static CalculatedItemDto CreateCalculatedItem(JObject myJsonObject)
        {

            // Starts from an empty instance so that, if the main deserialization throws, the
            // transparency list can still be attached. A "transparency" value that is not an array
            // makes the cast below throw; that is logged, and the list is left as deserialized.
            CalculatedItemDto resp = new CalculatedItemDto();
            try
            {
                resp = JsonWrapper.ReadJsonTextObject<CalculatedItemDto>(myJsonObject.ToString());
            }
            catch (Exception e)
            {
                log.Warn(e);
            }

            try
            {
                var jsonObjectTransparency = (JArray)myJsonObject.GetValue("transparency");
                if (jsonObjectTransparency != null)
                    resp.Transparency = CreateTransparency(jsonObjectTransparency);
            }
            catch (Exception e)
            {
                log.Warn(e);
            }

            return resp;
        }

        /// <summary>
        /// Adds "transparency" and "audit" set to true unless the text already contains the word
        /// transparency anywhere, ignoring case, in which case the text is returned unchanged. For
        /// example, empty text becomes {"transparency":true,"audit":true}, and {"x":1} becomes
        /// {"x":1,"transparency":true,"audit":true}. An existing "audit" key without transparency
        /// makes JObject.Add throw.
        /// </summary>
        private static string ComposeAdvancedParameter(string advParam)
        {
            JObject jsonObject;
            if (String.IsNullOrEmpty(advParam))
            {
                jsonObject = new JObject();
            }
            else
            {
                jsonObject = JObject.Parse(advParam);
            }

            if (!advParam.ContainsIgnoreCase("transparency"))
            {
                jsonObject.Add("transparency", true);
                jsonObject.Add("audit", true);
                advParam = JsonConvert.SerializeObject(jsonObject);
            }

            return advParam;
        }
    }
}
