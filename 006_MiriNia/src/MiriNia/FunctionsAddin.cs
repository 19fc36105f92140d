using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Threading;
using ExcelDna.Integration;
using Lantetix.Excel.Common.Business;
using Lantetix.Excel.Common.Utils;
using Lantetix.Excel.Functions;
using log4net;
using MiriNia.Model;
using MiriNia.View;
using Newtonsoft.Json;
using static Lantetix.Excel.Functions.Constants;
using Application = Microsoft.Office.Interop.Excel.Application;
using Range = Microsoft.Office.Interop.Excel.Range;
using Workbook = Microsoft.Office.Interop.Excel.Workbook;
using Worksheet = Microsoft.Office.Interop.Excel.Worksheet;

namespace MiriNia
{
    /// <summary>
    /// The add-in: AutoOpen sets up the state that the functions, macros and ribbon share (Excel, the
    /// caches, the login, the worker threads), and the helpers here read and write the sheet for them.
    /// </summary>
    public class FunctionsAddin : IExcelAddIn
    {
        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        private static readonly object initLock = new object();
        private static volatile bool initialized;
        private static Thread loaderThread;
        private static Dictionary<string, List<string>> apiParameters;
        private static List<string> scaleParameters;
        private static List<CurrencyItem> currencies;

        public static Application XLapp;
        public static double ExcelVersion;
        public static string PACKAGE_VERSION;

        public static CacheInfGet cacheInfGet;
        public static CacheInfArrays cacheInfArrays;
        public static CacheCodeConvert cacheCodeConvert;
        public static CacheInfGetPanel cacheInfGetPanel;

        public static Authenticate myAuthenticate;
        public static bool LoginFailed;
        public static Activity activity;
        public static CalculatedIndicator indicator;
        public static Dictionary<string, Index> _indexes;
        public static SocketClient socketClient;
        public static double AverageResponseTimeFromPingPong;

        public static List<Thread> listThread = new List<Thread>();
        public static volatile bool exit_pgm;

        public void AutoOpen()
        {
            lock (initLock)
            {
                if (initialized) return;

                AppDomain.CurrentDomain.UnhandledException += ServerService.sendCrashReportEvent;
                XLapp = (Application)ExcelDnaUtil.Application;
                double.TryParse(XLapp.Version, NumberStyles.Any, CultureInfo.InvariantCulture, out ExcelVersion);
                PACKAGE_VERSION = Assembly.GetExecutingAssembly().GetName().Version.ToString();

                cacheInfGet = new CacheInfGet();
                cacheInfArrays = new CacheInfArrays();
                cacheCodeConvert = new CacheCodeConvert();
                cacheInfGetPanel = new CacheInfGetPanel();
                activity = new Activity();
                indicator = new CalculatedIndicator();
                myAuthenticate = new Authenticate();

                // The ping sizes the pool of INFGET workers (and builds the shared HTTP client the
                // login needs).
                exit_pgm = false;
                NB_USABLE_THREAD = GetNbUsableThread();
                for (int i = 0; i < NB_USABLE_THREAD; i++)
                {
                    StartWorker(Workers.MainTask, "MainTask" + i);
                }
                StartWorker(Workers.CodeConvertTask, "CodeConvertTask");
                StartWorker(Workers.MatrixTask, "MatrixTask");
                StartWorker(Workers.UpdateNbQueriesPerSecond, "UpdateNbQueriesPerSecond");

                Login();

                if ((RegEfFull.isLantetixPartner() || RegEfFull.isLantetixIPT()) && !RegEfFull.DisableIDPManager())
                {
                    socketClient = new SocketClient();
                }
                try
                {
                    HookRibbon();
                }
                catch (Exception e)
                {
                    Log.Error("AutoOpen: ribbon", e);
                }

                try
                {
                    LoadIndexes();
                }
                catch (Exception e)
                {
                    Log.Error("AutoOpen: indexes", e);
                }

                XmlCreator.CheckForUpdate(true);
                initialized = true;
            }
        }

        public void AutoClose()
        {
            exit_pgm = true;
        }

        /// <summary>
        /// Every function starts here, so the set-up runs once even when Excel calls a function
        /// before AutoOpen, and a function waits for a set-up under way.
        /// </summary>
        public void InitializeTasks()
        {
            if (!initialized)
            {
                AutoOpen();
            }
        }

        private static void StartWorker(ThreadStart work, string name)
        {
            Thread thread = new Thread(work) { IsBackground = true, Name = name };
            listThread.Add(thread);
            thread.Start();
        }

        /// <summary>
        /// The ribbon's panels follow the selection; the context menu entry of older versions goes.
        /// </summary>
        private static void HookRibbon()
        {
            XLapp.SheetSelectionChange += Ribbon.SelectCell_Change;
            Ribbon.DeleteOldContextMenu();
        }

        private static void LoadIndexes()
        {
            if (FEATURE_FLAG_LOADINDEXFROMAPI)
            {
                IndexManager.LoadIndexApi();
            }
            else
            {
                IndexManager.LoadIndexEurofin();
            }
            _indexes = IndexManager.getIndexes();
        }

        private static void Login()
        {
            try
            {
                string token = myAuthenticate.Token;
            }
            catch (Exception e)
            {
                LoginFailed = true;
                Log.Info("AutoOpen: login failed", e);
            }
        }

        public static Worksheet ActiveWorksheet
        {
            get { return (Worksheet)XLapp.ActiveSheet; }
        }

        public static Workbook ActiveWorkbook
        {
            get { return XLapp.ActiveWorkbook; }
        }

        public static Range GetActiveCell()
        {
            return XLapp.ActiveCell;
        }

        public static string RangeAddress(Range range)
        {
            return ExcelWrapper.RangeAddress(range);
        }

        /// <summary>
        /// The range that a reference formula points at, e.g. "=B2" or "='Sheet 2'!B2:B9", read from the
        /// text or else from the cell's formula; null when the formula is anything but a reference.
        /// </summary>
        public static Range GetRangeFromFormula(Range cell, string formula = null)
        {
            try
            {
                string text = formula ?? (cell != null && cell.HasFormula ? cell.Formula.ToString() : null);
                if (text == null || !text.StartsWith("="))
                {
                    return null;
                }
                string address = text.Substring(1).Trim();
                if (address.Contains("!"))
                {
                    return XLapp.Range[address];
                }
                Worksheet sheet = cell != null ? cell.Worksheet : ActiveWorksheet;
                return sheet.Range[address];
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// The displayed text of the cell an address like "=B2" names, or null when it names none.
        /// </summary>
        public static string GetTextFromCellAdress(string address)
        {
            if (address == null) return null;
            Range range = GetRangeFromFormula(null, address.StartsWith("=") ? address : "=" + address);
            return range != null ? range.Text : null;
        }

        /// <summary>
        /// The value that Excel gives the formula (or the cell it names), as text; null for an Excel
        /// error or a formula Excel cannot evaluate.
        /// </summary>
        public static string GetTextFromCellFormula(string formula)
        {
            try
            {
                object result = XLapp.Evaluate(formula);
                if (result is Range range)
                {
                    result = range.Value;
                }
                // Excel errors come back as integer codes.
                if (result == null || result is int)
                {
                    return null;
                }
                return result.ToString();
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// The panels write into the cell they were opened on.
        /// </summary>
        private static Range TargetCell()
        {
            return Ribbon.OpenCell ?? GetActiveCell();
        }

        private static void SetNumberFormat(Range cell, string format)
        {
            if (format.IsNotEmpty() && !format.EqualsIgnoreCase("string"))
            {
                cell.NumberFormat = format;
            }
        }

        public static void SetFormulaInfGet(string formula, string format, bool fromMatrix)
        {
            Range cell = TargetCell();
            cell.Formula = formula;
            // A matrix holds values of several kinds, so it keeps the sheet's formats.
            if (!fromMatrix)
            {
                SetNumberFormat(cell, format);
            }
        }

        /// <summary>
        /// Writes an INFGET as a line of cells: company, field, period and the formula that reads them,
        /// along a row, or down a column when transposed; the advanced parameters stay in the formula.
        /// The full table (isArray) goes to a new sheet under a line of labels. With newFormat the line
        /// continues a table whose formula cell lies just before the target, and the next line gets a
        /// NEWFIELD formula, selected, ready for the next field of the same company.
        /// </summary>
        public static void SetTableInfGet(string companyCode, string fieldId, string period, Dictionary<string, object> advParams,
                                          bool isArray, bool isTranspose, string format, bool newFormat)
        {
            Range start;
            if (isArray)
            {
                start = NewSheetTable(isTranspose, "Company", "Field", "Period", "Value");
            }
            else
            {
                Range target = TargetCell();
                Range lineStart = Along(target, -3, isTranspose);
                start = newFormat && lineStart != null && IsInfGetFormula(Across(target, -1, isTranspose), false) ? lineStart : target;
            }

            Range companyCell = start;
            Range fieldCell = Along(start, 1, isTranspose);
            Range periodCell = Along(start, 2, isTranspose);
            Range formulaCell = Along(start, 3, isTranspose);
            companyCell.Value = Unquote(companyCode);
            fieldCell.Value = Unquote(fieldId);
            periodCell.Value = Unquote(period);
            formulaCell.Formula = "=INFGET(" + RangeAddress(companyCell) + "," + RangeAddress(fieldCell) + "," + RangeAddress(periodCell)
                                  + AdvancedParameterArgument(advParams) + ")";
            SetNumberFormat(formulaCell, format);

            if (newFormat)
            {
                Range next = Across(formulaCell, 1, isTranspose);
                next.Formula = "=INFGET(" + RangeAddress(companyCell) + ",\"" + NEW_FIELD + "\",\"" + NEW_FIELD + "\")";
                next.Select();
            }
        }

        /// <summary>
        /// Writes an INFGETHIST as a line of cells (company, field, start and end), labelled when
        /// header is set, down a column when transposed, and the formula that reads them next to it,
        /// where its grid of dates and values unfolds.
        /// </summary>
        public static void SetTableInfGetHist(string companyCode, string fieldId, string fromDate, string toDate, Dictionary<string, object> advParams,
                                              bool transpose, bool header, bool fromMatrix)
        {
            Range start = TargetCell();
            if (header)
            {
                WriteLine(start, transpose, "Company", "Field", "From", "To");
                start = Across(start, 1, transpose);
            }
            Range[] cells = WriteLine(start, transpose, Unquote(companyCode), Unquote(fieldId), Unquote(fromDate), Unquote(toDate));
            Range formulaCell = Across(start, 1, transpose);
            formulaCell.Formula = "=INFGETHIST(" + string.Join(",", cells.Select(RangeAddress)) + AdvancedParameterArgument(advParams) + ")";
        }

        private static Range NewSheetTable(bool transpose, params string[] labels)
        {
            Worksheet sheet = (Worksheet)ActiveWorkbook.Worksheets.Add();
            Range first = sheet.Range["A1"];
            WriteLine(first, transpose, labels);
            return Across(first, 1, transpose);
        }

        private static Range[] WriteLine(Range start, bool transpose, params string[] values)
        {
            Range[] cells = new Range[values.Length];
            for (int i = 0; i < values.Length; i++)
            {
                cells[i] = Along(start, i, transpose);
                cells[i].Value = values[i];
            }
            return cells;
        }

        /// <summary>
        /// The cell n steps further along a line: to the right, or down when transposed.
        /// </summary>
        private static Range Along(Range cell, int n, bool transpose)
        {
            return transpose ? Step(cell, n, 0) : Step(cell, 0, n);
        }

        /// <summary>
        /// The cell n lines further: down, or to the right when transposed.
        /// </summary>
        private static Range Across(Range cell, int n, bool transpose)
        {
            return transpose ? Step(cell, 0, n) : Step(cell, n, 0);
        }

        /// <summary>
        /// The cell rows and columns away, or null before the sheet's first row or column.
        /// </summary>
        private static Range Step(Range cell, int rows, int columns)
        {
            return cell.Row + rows < 1 || cell.Column + columns < 1 ? null : cell.Offset[rows, columns];
        }

        /// <summary>
        /// The advanced parameters as the formula's last argument, a JSON text with single quotes,
        /// e.g. ,"{'currency':'EUR'}"; nothing when there are none.
        /// </summary>
        private static string AdvancedParameterArgument(Dictionary<string, object> advParams)
        {
            if (advParams == null || !advParams.Any())
            {
                return string.Empty;
            }
            return ",\"" + JsonConvert.SerializeObject(advParams).Replace("\"", "'") + "\"";
        }

        private static string Unquote(string value)
        {
            return value == null ? string.Empty : value.Trim().Trim('"');
        }

        /// <summary>
        /// Whether the cell holds an INFGET formula, or with anyAddinFunction any function of the
        /// add-in (INFGETNAME, INFINFO ...).
        /// </summary>
        private static bool IsInfGetFormula(Range cell, bool anyAddinFunction)
        {
            if (cell == null || !cell.HasFormula) return false;
            string formula = cell.Formula.ToString().ToUpper();
            return formula.Contains("INFGET(") || (anyAddinFunction && formula.StartsWith("=INF"));
        }

        /// <summary>
        /// Whether the cell above or left of the active cell holds an INFGET, the previous line of a
        /// table that a new field can extend; with includeDiagnosticFunction any other function of
        /// the add-in counts too. The answer is the new-field mode of the functions.
        /// </summary>
        public static bool hasPreviousCellFormula(bool includeDiagnosticFunction)
        {
            bool found = false;
            try
            {
                Range cell = GetActiveCell();
                found = IsInfGetFormula(Step(cell, -1, 0), includeDiagnosticFunction) || IsInfGetFormula(Step(cell, 0, -1), includeDiagnosticFunction);
            }
            catch (Exception e)
            {
                Log.Debug("hasPreviousCellFormula", e);
            }
            Functions.newField = found;
            return found;
        }

        /// <summary>
        /// Loads once the advanced parameters that the server accepts, by function: a JSON object
        /// from a function name (INFGET, INFGETHIST, INFGETTABLE, COMPANYDETAILS for the company
        /// details tables ...) to its parameter names.
        /// </summary>
        public static void GetApiParameters()
        {
            if (apiParameters != null) return;
            try
            {
                string json = new ServerService().GetJsonApiParameters().Result;
                Dictionary<string, List<string>> items = JsonConvert.DeserializeObject<Dictionary<string, List<string>>>(json);
                if (items != null)
                {
                    apiParameters = new Dictionary<string, List<string>>(items, StringComparer.OrdinalIgnoreCase);
                }
            }
            catch (Exception e)
            {
                Log.Error("GetApiParameters", e);
            }
        }

        /// <summary>
        /// The lower-case names of the advanced parameters that the caller accepts; none while the
        /// server's list cannot be had.
        /// </summary>
        public static List<string> GetAdvancedParamItems(CacheItemCaller? callerId, bool fromCompanyDetailsTable)
        {
            GetApiParameters();
            string key = fromCompanyDetailsTable ? "COMPANYDETAILS" : (callerId ?? CacheItemCaller.INFGET).ToString();
            if (apiParameters == null || !apiParameters.TryGetValue(key, out List<string> items))
            {
                return new List<string>();
            }
            return items.Select(item => item.ToLower()).ToList();
        }

        /// <summary>
        /// The scale factor ids, read once from the server (a JSON list of {id, description}).
        /// </summary>
        public static List<string> GetScaleParameters()
        {
            if (scaleParameters == null)
            {
                try
                {
                    string json = new ServerService().GetJsonParameters("scalefactor").Result;
                    scaleParameters = JsonConvert.DeserializeObject<List<ScaleFactor>>(json)?.Select(s => s.Id).ToList();
                }
                catch (Exception e)
                {
                    Log.Error("GetScaleParameters", e);
                }
            }
            return scaleParameters;
        }

        /// <summary>
        /// The currencies, read once from the server (a JSON list of {code, name, countryCode}).
        /// </summary>
        public static List<CurrencyItem> GetCurrencies()
        {
            if (currencies == null)
            {
                try
                {
                    string json = new ServerService().GetJsonCurrencies().Result;
                    currencies = JsonConvert.DeserializeObject<List<Currency>>(json)?.Select(c => CurrencyItem.CreateCurrency(c, true)).ToList();
                }
                catch (Exception e)
                {
                    Log.Error("GetCurrencies", e);
                }
            }
            return currencies;
        }

        /// <summary>
        /// The IDP functions need the manager (001) reached through the socket client.
        /// </summary>
        public static bool IsActiveIdpManager()
        {
            return socketClient != null && SocketClient.Status == SocketClient.IDPSocketserverStatus.RUNNING;
        }

        /// <summary>
        /// The contribution monitor is the IDP manager's contribution log.
        /// </summary>
        public static void displayMonitor()
        {
            Process.Start(LOG_IDP_FULLNAME);
        }

        /// <summary>
        /// Shows the load indicator while queries are pending, on a thread of its own; the window
        /// closes itself once none is left.
        /// </summary>
        public static void displayLoader()
        {
            if (cacheInfGet.InfGetPendingCache.Count + cacheCodeConvert.PendingCache.Count == 0 || (loaderThread != null && loaderThread.IsAlive))
            {
                return;
            }
            loaderThread = new Thread(() =>
            {
                try
                {
                    ShowLoader();
                }
                catch (Exception e)
                {
                    Log.Error("displayLoader", e);
                }
            }) { IsBackground = true, Name = "IndicatorLoader" };
            loaderThread.SetApartmentState(ApartmentState.STA);
            loaderThread.Start();
        }

        private static void ShowLoader()
        {
            IndicatorLoader loader = new IndicatorLoader();
            loader.Closed += (sender, e) => loader.Dispatcher.InvokeShutdown();
            loader.Show();
            System.Windows.Threading.Dispatcher.Run();
        }
    }
}
