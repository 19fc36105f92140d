using ExcelDna.Integration;
using Lantetix.Excel.Common.Business;
using Lantetix.Excel.Common.Utils;
using Lantetix.Excel.Common.View;
using static Lantetix.Excel.Functions.Constants;
using Lantetix.Excel.Functions.View;
using MiriNia.Model;
using log4net;
using Microsoft.Office.Interop.Excel;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows;

namespace MiriNia
{
    public static class InfCommandMacro
    {
        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        public static bool CancelSyncWaitRequest = false;
        public static Lantetix.Excel.Functions.View.EndSyncForm form = null;
        #region const

        public static int timeout = 0;

        // Advanced parameter
        private const string INSTRUMENT = "Instrument";
        private const string INDEX = "Index";
        private const string SYNCHRONE = "Synchronous";
        private const string INTERACTIVE = "Interactive";
        private const string TARGET_CELL = "TargetCell";
        private const string POST_MACRO = "PostMacro";
        private const string USER_LIST_NAME = "UserList";
        private const string PG_SCOPE = "PgScope";
        private const string DISPLAY_TITLE = "DisplayTitle";
        private const string OUTPUT_FORMAT = "OutputFormat";
        public const string OUTPUT_LAYOUT = "OutputLayout";
        private const string TIMEOUT = "Timeout";
        private const string SYMBOL_FORMAT_CODE = "SymbolFormatCode";
        private const string DISABLE_ALERT = "DisableAlert";
        public const string INSTRUMENT_TYPE = "InstrumentType";

        private const string INTERNATIONAL = "International";
        private const string REGIONAL = "Regional";
        private const string LOCAL = "Domestic";
        private const string COMPANYCODE = "CompanyCode";
        private const string INSTRUMENTCODE = "InstrumentCode";
        private const string STOCK = "Stock";
        private const string BOND = "Bond";
        private const string OPTION = "Option";
        private const string FUTURE = "Future";
        private const string COMMODITY = "Commodity";
        private const string FOREX = "Forex";
        private const string FUND = "Fund";
        private const string CFD = "CFD";
        private const string CERTIFICATE = "Certificate";
        private const string INDICATOR = "Indicator";
        private const string ALL = "All";
        private const string NONE = "None";
        private const string UNKNOWN = "Unknown";

        //command type
        private const string DOWNLOAD_INDEX_LIST = "DOWNLOADINDEXLIST";
        private const string DOWNLOAD_INDEX_CONSTITUANTS = "DOWNLOADINDEX";
        private const string DOWNLOAD_CURRENCY_LIST = "DOWNLOADCURRENCYLIST";
        private const string CODE_LOOKUP = "CODELOOKUP";
        private const string DOWNLOAD_USER_LIST = "DOWNLOADUSERLIST";
        private const string DOWNLOAD_ALL_USER_LIST = "DOWNLOADALLUSERLIST";
        private const string DOWNLOAD_PEER_GROUP = "DOWNLOADPEERGROUP";

        private const string USER_LIST = "USERLIST";
        private const string PEER_GROUP = "PEERGROUP";
        private const string CONSTITUANT = "CONSTITUANT";
        private const string TABLE = "TABLE";
        private const string ALLUSERLIST = "ALL_USER_LISTS";

        private const string IS_CONNECTED = "ISCONNECTED";
        private const string REFRESH_WKBS = "REFRESHACTIVEWORKBOOK";
        private const string REFRESH_WKSH = "REFRESHACTIVEWORKSHEET";
        private const string SYMBOL_TYPE = "GETSYMBOLTYPE";
        private const string REFRESH_ACTIVE_QR = "REFRESHACTIVEQR";
        private const string REFRESH_ACTIVE_TS = "REFRESHACTIVETS";

        #endregion const

        #region private member

        private static int displayWide;
        private static bool synchrone;
        private static bool interactive;
        private static bool displayTitle;
        private static bool formCode;
        private static bool disableAlert;
        private static string targetCell;
        private static string instrument;
        private static string PGName;
        private static string postMacro;
        private static string pgScope;
        private static string index;
        private static string instrumentType;
        private static Range cell;

        #endregion private member

        public static void init()
        {
            displayWide = 1;
            synchrone = false;
            interactive = false;
            displayTitle = false;
            formCode = false;
            disableAlert = false;
            targetCell = string.Empty;
            instrument = string.Empty;
            PGName = string.Empty;
            postMacro = string.Empty;
            pgScope = string.Empty;
            index = string.Empty;
            instrumentType = ALL;
            timeout = 0;
            CancelSyncWaitRequest = false;
        }

        [ExcelCommand]
        public static Object InfCommand(string commandName = null, Object advParam = null)
        {
            Log.Debug("XL_InfCommand");
            init();

            if (commandName.EqualsIgnoreCase(IS_CONNECTED) == false)
            {
                // Check if connected user
                if (FunctionsAddin.myAuthenticate.Token == null)
                {
                    displayError("ERROR: not connected !\n");
                    return false;
                }
            }
            // Check advanced parameter
            if (advParam.IsNotA<ExcelMissing>() && advParam.IsNotA<ExcelError>())
            {
                bool isValidParam;
                Dictionary<string, object> parameters = ParseAdvancedParameters(advParam, out isValidParam);

                if (isValidParam)
                {
                    isValidParam = setAndValidateParameters(parameters);
                }
                if (!isValidParam) return false;
            }
            else
            {
                // No advanced parameter so interactive by default
                interactive = true;
            }

            try
            {
                if (targetCell != null && targetCell.IsNotEmpty())
                {
                    cell = FunctionsAddin.XLapp.ActiveSheet.Range[targetCell];
                }
                else
                {
                    cell = FunctionsAddin.XLapp.ActiveCell;
                }
            }
            catch (Exception)
            {
                displayError("ERROR in Macro InfCommand: the cell '" + targetCell + "' is not valid !\n");
                return false;
            }

            //restore dll state

            ExcelWrapper.OpenEfFull(FunctionsAddin.XLapp);

            try
            {
                switch (commandName.ToUpper())
                {
                    case IS_CONNECTED:
                        if (FunctionsAddin.myAuthenticate.Token == null)
                        {
                            return false;
                        }
                        return true;
                    case REFRESH_WKBS:
                        if (synchrone == true)
                        {
                            displayError("ERROR: InfCommand does not support synchronous command for RefreshActiveWorkBook");
                            return false;
                        }
                        XmlCreator.RefreshWorkbook(postMacro);
                        break;
                    case REFRESH_WKSH:
                        if (synchrone == true)
                        {
                            displayError("ERROR: InfCommand does not support synchronous command for RefreshActiveWorkSheet");
                            return false;
                        }
                        XmlCreator.RefreshWorksheet(postMacro);
                        break;
                    case REFRESH_ACTIVE_QR:
                        if (targetCell.IsEmpty())
                        {
                            Range range = ExternalMacro.GetRangeCaller(TypeRequest.QR21);
                            if (range != null)
                            {
                                cell = range;
                            }
                        }
                        
                        XmlCreator.RefreshQR(cell, postMacro, timeout);
                        break;
                    case REFRESH_ACTIVE_TS:
                        if (targetCell.IsEmpty())
                        {
                            Range range = ExternalMacro.GetRangeCaller(TypeRequest.TS21);
                            if (range != null)
                            {
                                cell = range;
                            }
                        }
                        XmlCreator.RefreshTS(cell, postMacro, timeout);
                        break;
                    case SYMBOL_TYPE:
                        object result = Functions.InfGetSymbolType(instrument, formCode);
                        int outInt;

                        //need to return int to workaround XLL chaining
                        if (int.TryParse(result.ToString(), out outInt))
                        {
                            return outInt;
                        }

                        return (string)result;

                    case DOWNLOAD_INDEX_LIST:
                        Dictionary<string, Index> indexes = IndexManager.getIndexes();

                        if (indexes != null)
                        {
                            // Convert to Collection String
                            Collection<string> termList = new Collection<string>();

                            foreach (Index index in indexes.Values.ToList())
                            {
                                termList.Add(index.IndexName);
                            }
                            fillDataFromCollection(cell, termList);
                        }
                        break;
                    case DOWNLOAD_CURRENCY_LIST:
                        List<CurrencyItem> currencyItems = FunctionsAddin.GetCurrencies();
                        if (currencyItems != null)
                        {
                            Collection<string> currencies = new Collection<string>();
                            foreach (CurrencyItem currencyItem in currencyItems)
                            {
                                currencies.Add(currencyItem.Code);
                            }
                            fillDataFromCollection(cell, currencies);
                        }
                        break;
                    case DOWNLOAD_ALL_USER_LIST:
                        XmlCreator.Xl_Download(TABLE, ALLUSERLIST, string.Empty, cell, synchrone, postMacro, displayTitle, displayWide, interactive, timeout);
                        break;
                    case DOWNLOAD_INDEX_CONSTITUANTS:
                        if (index.IsNotEmpty())
                        {
                            XmlCreator.Xl_Download(CONSTITUANT, index, string.Empty, cell, synchrone, postMacro, displayTitle, displayWide, interactive, timeout);
                        }
                        else
                        {
                            XmlCreator.Xl_Download(CONSTITUANT, " ? ", string.Empty, cell, synchrone, postMacro, displayTitle, displayWide, interactive, timeout);
                        }
                        break;
                    case CODE_LOOKUP:
                        try
                        {
                            bool allEmpty = true;
                            if (FunctionsAddin.XLapp.Selection is Range)
                            {
                                Range currentSelection = FunctionsAddin.XLapp.Selection as Range;

                                foreach (Range c in currentSelection.Cells)
                                {
                                    if (c.get_Value() != null)
                                        allEmpty = false;
                                }
                            }

                            if (allEmpty && !interactive)
                                synchrone = false;
                        }
                        catch (Exception)
                        {
                        }
                        XmlCreator.QuickLookup(cell, synchrone, interactive, postMacro, timeout, instrumentType);
                        break;
                    case DOWNLOAD_USER_LIST:
                        PGName = PGName.IsEmpty() ? " ? " : PGName;
                        XmlCreator.Xl_Download(USER_LIST, PGName, string.Empty, cell, synchrone, postMacro, displayTitle, displayWide, interactive, timeout);
                        break;
                    case DOWNLOAD_PEER_GROUP:
                        instrument = instrument.IsEmpty() ? " ? " : instrument;
                        XmlCreator.Xl_Download(PEER_GROUP, instrument, string.Empty, cell, synchrone, postMacro, displayTitle, displayWide, interactive, timeout);
                        break;
                    default:
                        displayError("ERROR: invalid InfCommand '" + commandName + "' !\n");
                        return false;
                }
            }
            catch (Exception ex)
            {
                displayError("ERROR InfCommand: " + ex.Message + "\n");
                return false;
            }

            if (synchrone)
            {
                // Add Form
                return WaitForEndSync();
            }

            return true;
        }

        private static void displayError(string errorMsg)
        {
            if (!disableAlert)
                new IfMessageBox().ShowMessage(errorMsg, MessageBoxButton.OK, "");
        }

        public static bool WaitForEndSync()
        {
            form = new Lantetix.Excel.Functions.View.EndSyncForm();
            form.Topmost = false;
            form.ShowDialog();

            return CancelSyncWaitRequest;
        }

        [ExcelCommand]
        public static void Inf_ReceivingEndSync()
        {
            CancelSyncWaitRequest = true;
            if (form != null)
            {
                form.Close();
            }
        }

        [ExcelCommand]
        public static void Inf_ReceivingCancelEndSync()
        {
            CancelSyncWaitRequest = false;
            if (form != null)
            {
                form.Close();
            }
        }

        /// <summary>
        /// Permit to get a dictionary from the json object
        /// Return null if format not valid
        /// </summary>
        /// <param name="advParam"></param>
        /// <returns></returns>
        public static Dictionary<string, object> ParseAdvancedParameters(Object advParam, out bool isValidParam)
        {
            Dictionary<string, object> parameters = null;
            isValidParam = true;
            try
            {
                if (advParam.ToString().StartsWith("{"))
                {
                    if (advParam.ToString().IsValidJson())
                    {
                        parameters = JsonConvert.DeserializeObject<Dictionary<string, object>>(advParam.ToString());
                    }
                    else
                    {
                        isValidParam = false;
                        displayError("ERROR in Macro InfCommand : format json invalid.\n");
                        return null;
                    }
                }
                else if (advParam.GetType().Name.Equals("Object[,]"))
                {
                    parameters = new Dictionary<string, object>();
                    object[,] advParams = (Object[,])advParam;
                    for (int i = 0; i <= advParams.GetUpperBound(0); i++)
                    {
                        string param = advParams[i, 0].ToString();
                        object val = advParams[i, 1];
                        parameters.Add(
                            param,
                            val
                        );
                    }
                }
            }
            catch (Exception)
            {
                isValidParam = false;
                displayError("ERROR in Macro InfCommand : format (json or Array) invalid.\n");
                return null;
            }
            return parameters;
        }

        private static bool setAndValidateParameters(Dictionary<string, object> parameters)
        {
            if (parameters != null)
            {
                List<string> allowedParam = GetAdvancedParamAvailable();
                foreach (KeyValuePair<string, object> d in parameters)
                {
                    if (!Validator.IsValidParam(d.Key.ToLower(), allowedParam))
                    {
                        displayError(string.Format("ERROR in Macro InfCommand : The parameter {0} is not valid.\n", d));
                        return false;
                    }
                    try
                    {
                        if (d.Key.EqualsIgnoreCase(INTERACTIVE))
                        {
                            interactive = bool.Parse(d.Value.ToString());
                        }
                        if (d.Key.EqualsIgnoreCase(USER_LIST_NAME))
                        {
                            PGName = d.Value.ToString();
                            if (PGName.IsEmpty())
                            {
                                interactive = true;
                            }
                        }
                        if (d.Key.EqualsIgnoreCase(INSTRUMENT))
                        {
                            instrument = d.Value.ToString();
                        }
                        if (d.Key.EqualsIgnoreCase(TARGET_CELL))
                        {
                            targetCell = d.Value.ToString();
                        }
                        if (d.Key.EqualsIgnoreCase(SYNCHRONE))
                        {
                            synchrone = bool.Parse(d.Value.ToString());
                        }
                        if (synchrone && timeout == 0)
                        {
                            timeout = 30;
                        }
                        if (d.Key.EqualsIgnoreCase(POST_MACRO))
                        {
                            postMacro = d.Value.ToString();
                        }
                        if (d.Key.EqualsIgnoreCase(PG_SCOPE))
                        {
                            pgScope = d.Value.ToString().ToLower();
                            if (!PGScopeTypes().Contains(pgScope))
                            {
                                displayError("ERROR in Macro InfCommand : The value selected for PGSCOPE is not recognize : '" + pgScope + "'." +
                                             "\nPlease select 'International', 'Regional' or 'Domestic' value.");
                                return false;
                            }
                        }
                        if (d.Key.EqualsIgnoreCase(INDEX))
                        {
                            index = d.Value.ToString();
                        }
                        if (d.Key.EqualsIgnoreCase(DISPLAY_TITLE))
                        {
                            displayTitle = bool.Parse(d.Value.ToString());
                        }
                        if (d.Key.EqualsIgnoreCase(OUTPUT_FORMAT) || d.Key.EqualsIgnoreCase(OUTPUT_LAYOUT))
                        {
                            outputLayout layout;
                            if (Enum.TryParse(((string)d.Value).ToLower(), out layout))
                            {
                                displayWide = (int)layout;
                            }
                            else
                            {
                                displayError(string.Format("ERROR in Macro InfCommand : The value selected for {1} is not recognize : '{0}'.\n", d.Value, d.Key) +
                                             "Please select '" + outputLayout.code.ToString() + "', '" + outputLayout.name.ToString() + "' or '" + outputLayout.all.ToString() + "'.");
                                return false;
                            }
                        }
                        if (d.Key.EqualsIgnoreCase(TIMEOUT))
                        {
                            timeout = Int32.Parse(d.Value.ToString());
                        }
                        if (d.Key.EqualsIgnoreCase(SYMBOL_FORMAT_CODE))
                        {
                            formCode = bool.Parse(d.Value.ToString());
                        }
                        if (d.Key.EqualsIgnoreCase(DISABLE_ALERT))
                        {
                            disableAlert = bool.Parse(d.Value.ToString());
                        }
                        if (d.Key.EqualsIgnoreCase(INSTRUMENT_TYPE))
                        {
                            instrumentType = d.Value.ToString().ToLower();
                            if (!InstrumentFilterTypes().Contains(instrumentType))
                            {
                                displayError("ERROR in Macro InfCommand : The value selected for instrumentType is not recognize : '" + instrumentType + "'." +
                                             "\nPlease select 'All', 'CompanyCode', 'InstrumentCode' or any filter value.");
                                return false;
                            }
                        }
                    }
                    catch (Exception)
                    {
                        displayError(string.Format("ERROR in Macro InfCommand : The value '{0}' for the parameter '{1}' is not in a valid format.\n", d.Value, d.Key));
                        return false;
                    }
                }
            }
            else
            {
                interactive = true;
            }
            return true;
        }

        public static List<string> GetAdvancedParamAvailable()
        {
            return new List<string>
            {
                INSTRUMENT.ToLower(),
                INDEX.ToLower(),
                SYNCHRONE.ToLower(),
                INTERACTIVE.ToLower(),
                TARGET_CELL.ToLower(),
                POST_MACRO.ToLower(),
                USER_LIST_NAME.ToLower(),
                PG_SCOPE.ToLower(),
                DISPLAY_TITLE.ToLower(),
                OUTPUT_FORMAT.ToLower(),
                OUTPUT_LAYOUT.ToLower(),
                TIMEOUT.ToLower(),
                SYMBOL_FORMAT_CODE.ToLower(),
                DISABLE_ALERT.ToLower(),
                INSTRUMENT_TYPE.ToLower()
            };
        }

        #region private

        private static List<string> PGScopeTypes()
        {
            return new List<string>
            {
                INTERNATIONAL.ToLower(),
                REGIONAL.ToLower(),
                LOCAL.ToLower(),
            };
        }

        private static List<string> InstrumentFilterTypes()
        {
            return new List<string>
            {
                COMPANYCODE.ToLower(),
                INSTRUMENTCODE.ToLower(),
                STOCK.ToLower(),
                BOND.ToLower(),
                OPTION.ToLower(),
                FUTURE.ToLower(),
                COMMODITY.ToLower(),
                INDEX.ToLower(),
                FOREX.ToLower(),
                FUND.ToLower(),
                CFD.ToLower(),
                CERTIFICATE.ToLower(),
                INDICATOR.ToLower(),
                ALL.ToLower(),
                NONE.ToLower(),
                UNKNOWN.ToLower()
            };
        }

        private static void fillDataFromCollection(Range DestCell, Collection<string> list)
        {
            Range cell1 = DestCell.Cells[1, 1];

            // Paste Result in spreadSheet
            int count = list.Count;
            for (int i = 0; i < count; i++)
            {
                cell1.get_Offset(i, 0).Value = list[i];
            }
        }

        private static void fillDataFromArray(Range DestCell, object[,] array)
        {
            Range cell1 = DestCell.Cells[1, 1];

            int rows = array.Length;
            for (int i = 0; i < rows; i++)
            {
            }
        }

        #endregion private
    }
}
