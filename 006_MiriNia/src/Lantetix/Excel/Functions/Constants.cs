/*
 * Gathers the add-in's shared values in one static class: settings read from the application
 * configuration, server route paths and help links, worksheet function names and descriptions,
 * JSON request and response keys, cell status and error texts, enums and lookup sets. A few
 * methods parse user text against the regexes declared here. GetFieldByCustomField runs
 * ParseCalculatedField, which uses ParseComposedDuration and caches four entries per field in
 * calculatedFieldDico. ParseComposedPeriod leaves its result in composedPeriod, while
 * ParseReferenceDate returns a list. That cache, composedPeriod and customFormatDico are static
 * state shared by every caller. GetNbUsableThread pings the server, records the response time on
 * FunctionsAddin and scales a thread count from the processor count.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;

using System.IO;
using Lantetix.Excel.Functions.Model;
using Lantetix.Excel.Common.Utils;
using MiriNia;
using System.Linq;

namespace Lantetix.Excel.Functions
{
    /// <summary>
    /// Static fields here are initialized in the order they appear, on first access to a static
    /// field or method. That order matters wherever one field reads another, as MAX_USED_THREAD
    /// reads NB_PROCESSOR.
    /// </summary>
    public static class Constants
    {
        /// <summary>
        /// Public const values like this one are copied into every assembly that references them at
        /// compile time, so a changed value only reaches those assemblies once they are rebuilt.
        /// The static and static readonly fields further down are read at run time instead.
        /// </summary>
        public const string LOG_FILE_NAME = "MiriNia.log";
        public const string VERSION_FILE_NAME = "VersionInfo.txt";

        public const string PARAM_UNINSTALL = "uninstall";
        public const string PARAM_LOAD_XLL = "loadXll";
        public const string PARAM_CHECK_UPDATE = "checkUpdate";

        /// <summary>
        /// LOG_IDP_FULLNAME joins this same file name to the application base directory.
        /// </summary>
        public const string LOG_IDP_FILE_NAME = "Lantetix.Excel.Manager.IDP.Contribution.log";

        /// <summary>
        /// Boolean.Parse accepts only true or false, in any case and with surrounding spaces, and
        /// throws for anything else, including a missing key, for which AppSettings yields null.
        /// Because this runs during type initialization, such a failure appears as a
        /// TypeInitializationException on the first access to a static field or method of the
        /// class. Unlike this flag, useLantetixTS parses its setting with TryParse.
        /// </summary>
        public static readonly bool FEATURE_FLAG_LOADINDEXFROMAPI = Boolean.Parse(System.Configuration.ConfigurationManager.AppSettings["loadindexfromapi"]);

        /// <summary>
        /// Path.Combine joins the application domain's base directory with the log name, so the log
        /// sits beside the loaded assemblies rather than in a per-user folder.
        /// </summary>
        public static readonly string LOG_FULLNAME = Path.Combine(AppDomain.CurrentDomain.BaseDirectory,
            "MiriNia.log");
        public static readonly string LOG_IDP_FULLNAME = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Lantetix.Excel.Manager.IDP.Contribution.log");

        /// <summary>
        /// AppSettings returns null for a missing key, so this stays null when dictionary_path is
        /// not configured. As a plain static field, it can also be reassigned after startup.
        /// </summary>
        public static string DICO_PATH = System.Configuration.ConfigurationManager.AppSettings["dictionary_path"];

        /// <summary>
        /// Only the per-user local application data root is returned; any subfolder has to be
        /// appended by the code that uses it.
        /// </summary>
        public static readonly string LOCAL_DATA_PATH = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData);

        /// <summary>
        /// Null when root_url is absent from the configuration. The route constants below are
        /// relative paths starting with '/', meant to follow a root such as this one.
        /// </summary>
        public static string ROOT_URL = System.Configuration.ConfigurationManager.AppSettings["root_url"];

        /// <summary>
        /// A loopback IP and a localhost root on port 8888, kept apart from the configured
        /// ROOT_URL.
        /// </summary>
        public static readonly string LOCAL_DEV_URL = "127.0.0.1";
        public static readonly string ROOT_LOCAL_URL = "http://localhost:8888/";

        // ------------ ROUTES ---------------------
        public const string API = "/api/";
        /// <summary>
        /// API and API_VERSION together form the version prefix, but the routes below write that
        /// prefix out in full, so changing these two does not change them.
        /// </summary>
        public const string API_VERSION = "v1/";

        /// <summary>
        /// The only route here without the versioned API prefix.
        /// </summary>
        public const string URL_LAYER_PING_PONG = "/ping-pong";

        /// <summary>
        /// Routes that end with '/' take an identifier appended directly, while the ESG, list and
        /// range routes end without one.
        /// </summary>
        public const string URL_LAYER_FUND = "/api/v1/company/";

        public const string URL_LAYER_ESG = "/api/v1/company/esg";

        public const string URL_LAYER_COMPANY_LIST = "/api/v1/companies/list";
        public const string URL_LAYER_COMPANY_RANGE = "/api/v1/timeserie/company/range";

        public const string URL_LAYER_GENERAL_COMPANY = "/api/v1/company/info/";

        public const string URL_LAYER_COMPANY_DETAILS = "/api/v1/company/details/";

        public const string URL_LAYER_COMPANY_AS_REPORTED = "/api/v1/company/as-reported/";

        public const string URL_LAYER_LOOKUP_COMPANY = "/api/v1/lookup/company";

        public const string URL_LAYER_GENERAL_INDEX = "/api/v1/index/info/";

        public const string URL_LAYER_TS_COMPANY = "/api/v1/timeserie/company/";
        public const string URL_LAYER_TS_INDEX = "/api/v1/timeserie/index/";

        public const string URL_LAYER_LANTETIX_TS = "/api/v1/lantetix/timeserie/";

        public const string URL_LAYER_DICTIONARY = "/api/v1/dictionary/layer";
        public const string URL_LAYER_PARAMETER = "/api/v1/dictionary/api-parameter";
        public const string URL_CALCULATOR = "/api/v1/calculator/";
        public const string URL_CURRENCIES = "/api/v1/dictionary/currencies";
        public const string URL_INDEX_INFO_LIST = "/api/v1/index/info/list";

        public const string URL_GET_USER_LISTS = "/api/v1/get-user-lists";
        public const string URL_GET_USER_LIST = "/api/v1/get-user-list";

        public const string URL_LAYER_AUTHENTICATE = "/api/v1/authenticate";
        /// <summary>
        /// Unlike the first authentication route, this one has no version segment.
        /// </summary>
        public const string URL_LAYER_AUTHENTICATE_V2 = "/api/token";
        /// <summary>
        /// Ends at the equals sign, so the refresh token value goes right after it.
        /// </summary>
        public const string URL_LAYER_REFRESH = "/api/v1/refresh?refresh_token=";
        /// <summary>
        /// Ends with '?', so query pairs are appended straight after it.
        /// </summary>
        public const string URL_LAYER_DIRECT_ACCESS = "/api/v1/directaccess?";

        /// <summary>
        /// Each suffix starts with a slash, so it fits after a route that ends without one, such as
        /// URL_LAYER_PARAMETER.
        /// </summary>
        public const string PARAMETER_ITEMS = "/items";
        public const string PARAMETER_SCALE = "/scale-factor";
        public const string PARAMETER_PERIOD = "/periods";
        public const string PARAMETER_DATASETTYPE = "/dataset-types";
        public const string PARAMETER_SOURCES = "/sources";
        
        
        /// <summary>
        /// The search URL and the three reporting URLs end with an open query parameter, so the key
        /// name or user value is appended straight after '='.
        /// </summary>
        public const string URL_EUROFIN_INDEX = "https://www.analytics-portal.example/portal/magic?id=getallindex&nb=1&p0=1";
        public const string URL_EUROFIN_SEARCH_IA = "https://www.analytics-portal.example/portal/autocomplete?keyname=";
        public const string ROOT_URL_REPORTING = "https://reports.analytics-portal.example/piwik/reportingObj/ia-function-report.php?user=";
        public const string ROOT_URL_REPORTING_ACTIVITY = "https://reports.analytics-portal.example/piwik/reportingObj/ia-function-report-activity.php?user=";
        public const string ROOT_URL_REPORTING_CRASH = "https://reports.analytics-portal.example/piwik/reportingObj/addin-crash-report.php?user=";


        // --------------- YOUTUBE ---------------------
        public const string YOUTUBE = "https://www.youtube.com/watch?v=";
        /// <summary>
        /// Both video links end with an open id parameter, so a video or playlist id is appended
        /// directly.
        /// </summary>
        public const string YOUTUBE_PLAYLIST = "https://www.youtube.com/playlist?list=";

        // ---------------- HELPCENTER -------------------
        public const string URL_HELPCENTER = "https://helpcenter.analytics-portal.example/excel-add-in/latest/";

        /// <summary>
        /// Every VIDEO_ link below is URL_HELPCENTER, then this page name, then a '#' anchor. All
        /// of them are const, so the compiler performs the concatenation.
        /// </summary>
        public const string VIDEO_TUTORIALS = "video-tutorials";

        public const string VIDEO_INFGET_PANEL = URL_HELPCENTER + VIDEO_TUTORIALS + "#id-.video-tutorialsvlatest-InfgetPanel";
        public const string VIDEO_INFGET_CONCEPT = URL_HELPCENTER + VIDEO_TUTORIALS + "#id-.video-tutorialsvlatest-CompanyAnalytics";
        public const string VIDEO_ADV_PARAMETERS = URL_HELPCENTER + VIDEO_TUTORIALS + "#id-.video-tutorialsvlatest-AdvancedParameters";
        public const string VIDEO_REF_PERIOD_DATE = URL_HELPCENTER + VIDEO_TUTORIALS + "#id-.video-tutorialsvlatest-Period_Date";
        public const string VIDEO_BUILD_MODEL = URL_HELPCENTER + VIDEO_TUTORIALS + "#id-.video-tutorialsvlatest-BuildModel";
        public const string VIDEO_CALCULATION = URL_HELPCENTER + VIDEO_TUTORIALS + "#id-.video-tutorialsvlatest-Calculation";
        public const string VIDEO_CALCULATION_TS = URL_HELPCENTER + VIDEO_TUTORIALS + "#id-.video-tutorialsvlatest-Calculation_TS";
        public const string VIDEO_EXCEL_PRESENTATION = URL_HELPCENTER + VIDEO_TUTORIALS + "#id-.video-tutorialsvlatest-Overview";

        /// <summary>
        /// The HELP_ links differ only in their contentKey value: 100 for the main page, then 110
        /// through 126.
        /// </summary>
        public const string HELP = URL_HELPCENTER + "?contentKey=100";
        public const string HELP_FUNCTIONS = URL_HELPCENTER + "?contentKey=110";
        public const string HELP_INFGET = URL_HELPCENTER + "?contentKey=111";
        public const string HELP_INFCODECONVERT = URL_HELPCENTER + "?contentKey=112";
        public const string HELP_AUDIT = URL_HELPCENTER + "?contentKey=113";
        public const string HELP_FIELDS = URL_HELPCENTER + "?contentKey=114";
        public const string HELP_CUSTOMS = URL_HELPCENTER + "?contentKey=115";
        public const string HELP_PERIOD = URL_HELPCENTER + "?contentKey=116";
        public const string HELP_ADVPARAM = URL_HELPCENTER + "?contentKey=117";
        public const string HELP_NEWFIELD = URL_HELPCENTER + "?contentKey=118";
        public const string HELP_CREATE_TABLE = URL_HELPCENTER + "?contentKey=119";
        public const string HELP_INFGETHIST = URL_HELPCENTER + "?contentKey=120";
        public const string HELP_INFGETHIST_ADVPARAM = URL_HELPCENTER + "?contentKey=121";
        public const string HELP_INFGETTABLE = URL_HELPCENTER + "?contentKey=122";
        public const string HELP_INSTRUMENTSEARCH = URL_HELPCENTER + "?contentKey=123";
        public const string HELP_INFCOMMAND = URL_HELPCENTER + "?contentKey=124";
        public const string HELP_INFCONTRIBUTE = URL_HELPCENTER + "?contentKey=125";
        public const string HELP_RTD = URL_HELPCENTER + "?contentKey=126";

        // -----------------     END HELPCENTER     -------------------

        public const string INF_GET = "INFGET";
        /// <summary>
        /// Worksheet function names in upper case. Go by each value rather than the constant's
        /// name: INF_FIELDNAME holds INFGETNAME, for example.
        /// </summary>
        public const string INF_GET_DETAILS = "INFGETDETAILS";
        public const string INF_GET_TABLE = "INFGETTABLE";
        public const string INF_GET_HIST = "INFGETHIST";
        public const string INF_ADVSETTINGS = "INFADVSETTINGS";
        public const string INF_PERIODSETTINGS = "INFPERIODSETTINGS";
        public const string INF_FIELDSETTINGS = "INFFIELDDSETTINGS";
        public const string INF_CODECONVERT = "INFCODECONVERT";
        public const string INF_FIELDNAME = "INFGETNAME";
        public const string INF_GET_INDEXES = "INFGETINDEXES";
        public const string INF_INSTRUMENT_SEARCH = "INFINSTRUMENTSEARCH";
        public const string INF_ALL_LISTINGS = "INFALLLISTINGS";
        public const string INF_CONTRIBUTE = "INFCONTRIBUTE";
        public const string RTD = "RTD";
        public const string INF_GET_SYMBOL_TYPE = "INFGETSYMBOLTYPE";
        public const string INF_INFO = "INFINFO";

        //////////////////////
        /// DESCRIPTIONS
        //////////////////////

        public const string DES_INFGET = "Lantetix Analytics Function - Retrieve one fundamental, estimates data or time serie point from a combination of a companyCode, a field and a defined period. Can handle extra parameters set as a 2-dimensional array.";
        /// <summary>
        /// Each DES_ text describes the function with the matching suffix above. They are plain
        /// sentences with no placeholders to fill.
        /// </summary>
        public const string DES_INFGETTABLE = "Lantetix Analytics Function - Displays a range of company details like the list of Officers, Shareholders or last Upcoming events. Estimates details are also available using the EstimatesAsReported field id.";
        public const string DES_INFGETHIST = "Lantetix Analytics Function - Displays a history of time series points for a given company on a given period of time.";
        public const string DES_INFCODECONVERT = "Lantetix Analytics Function - Allows to convert one instrument code, ISIN or Bloomberg code into company code or vice versa. By default, converts an Instrument Code to a Company Code";
        public const string DES_INFGETNAME = "Lantetix Analytics Function - Retrieve the full name of a field from it's field id.";
        public const string DES_INFGETINDEXES = "Lantetix Analytics Function - Displays the last updated list of indexes.";
        public const string DES_INFINSTRUMENTSEARCH = "Lantetix Analytics Function - Displays the list of all instruments linked with a given name or feed.";
        public const string DES_INFALLLISTINGS = "Lantetix Analytics Function - Displays the list of a given instrument or ISIN in all market places.";
        public const string DES_INFCONTRIBUTE = "Lantetix Analytics Function - Allow to contribute values on specific instruments and feed. Needs to be persmissioned to use it.";
        public const string DES_RTD = "Lantetix Analytics Function - Retrieve real time data on symbol, time series and quotes for instruments.";
        public const string DES_INFGETSYMBOLTYPE = "Lantetix Analytics Function - Displays the typology of the symbol. In text or in code.";
        public const string DES_INFINFO = "Lantetix Analytics Function - Retrieve the current Add-In version or test the right permissioning for one Feed.";

        /// <summary>
        /// Every value is given explicitly from 1 to 31, so reordering members does not change
        /// them. default(ServiceType) is 0, which names no member.
        /// </summary>
        public enum ServiceType
        {
            FUNDAMENTALS = 1,
            INTERIM = 2,
            ESTIMATES = 3,
            HISTORICAL_ESTIMATES = 4,
            MARKETCAP = 5,
            QUOTES = 6,
            COMPANY_META = 7,
            COMPANY_INFO = 8,
            GENERAL = 9,
            LTM = 10,
            NTM = 11,
            FINANCIAL_META = 12,
            CALCULATION_ITEM = 13,
            LANTETIX_TS = 14,
            CALCULATOR = 15,
            BETA = 16,
            VOLATILITY = 17,
            INDEX_QUOTES = 18,
            INDEX_META = 19,
            TS_CALCULATOR = 20,
            TS_OUTSTANDING_SHARES = 21,
            TS_TARGETPRICE = 22,
            SHAREHOLDERS = 23,
            OFFICERS = 24,
            TS_DIVIDEND = 25,
            TS_CONSENSUSRECO = 26,
            ESTIMATES_ASREPORTED = 27,
            UPCOMINGEVENTS = 28,
            COMPANY_SERVER_META = 29,
            ESGDATA = 30,
            TS_REBASE = 31
        }

        /// <summary>
        /// Members are lower case, so ToString yields code, name or all exactly as written; values
        /// run 1 to 3, leaving the default 0 unnamed.
        /// </summary>
        public enum outputLayout
        {
            code = 1,
            name = 2,
            all = 3
        }

        /// <summary>
        /// Values start at 0, so an uninitialized EntityType reads as FINANCIAL_ITEM rather than as
        /// an unnamed value.
        /// </summary>
        public enum EntityType
        {
            FINANCIAL_ITEM = 0,
            FINANCIAL_META = 1,
            COMPANY_INFO = 2,
            COMPANY_META_ITEM = 3,
            CALCULATED_ITEM = 4,
            TIME_POINT = 5,
            ERROR_ITEM = 6,
            BETA_ITEM = 7,
            VOLATILITY_ITEM = 8,
            INDEX_QUOTE = 9,
            INDEX_META = 10,
            OUTSTANDING_SHARES = 11,
            LOOKUP = 12,
            SUMMARY_STATS_ITEM = 13,
            TARGET_PRICE = 14,
            VWAP_ITEM = 15,
            TIME_POINT_RANGE = 16,
            SHAREHOLDER_ITEM = 17,
            OFFICER_ITEM = 18,
            DIVIDEND = 19,
            TARGET_PRICE_RANGE = 20,
            CONSENSUS_RECO = 21,
            ESTIMATES_AS_REPORTED = 22,
            UPCOMING_EVENT = 23,
            DETAILS_ITEM = 24,
            TABLE_MATRIX_RESPONSE = 25,
            COMPANY_META_FULL = 26,
            CONSENSUS_RECO_RANGE = 27,
            CALCULATED_STRING_ITEM = 28,
            ESG_ITEM = 29,
            AGGREGATES_UNIVERSE_COMPO = 30,
            AGGREGATES_UNIVERSE_RANKING = 31,
            REBASE_ITEM = 32,
            SCREENER_ITEM = 33
        }
        /// <summary>
        /// These are the field names of a standard OAuth 2.0 token response.
        /// </summary>
        public const string TOKEN = "access_token";
        public const string REFRESH_TOKEN = "refresh_token";
        public const string EXPIRES_IN = "expires_in";

        public const string KEYPASS = "KEYPASS_PLACEHOLDER";

        /// <summary>
        /// Cell status texts, each starting with '#'. STOPPED and FULL share names with the
        /// CacheItemStatus members STOPPED and FULL.
        /// </summary>
        public const string WORKING = "#GETTINGDATA";
        public const string SENDING = "#SENDING_DATA"; 
        public const string STOPPED = "#STOPPED";
        public const string FULL = "#QUEUE_FULL";

        /// <summary>
        /// Period keywords. FY holds FY-1, which periodRegex splits into FY, - and 1. FY0 to FY3
        /// have no separator, so they do not match that pattern.
        /// </summary>
        public const string LASTY = "LASTY";
        public const string LTM = "LTM";
        public const string NTM = "NTM";
        public const string CY = "CY";
        public const string CWS = "CWS";
        public const string CMS = "CMS";
        public const string CYS = "CYS";
        public const string LASTINT = "LASTINT";
        public const string FY = "FY-1";
        public const string FY0 = "FY0";
        public const string FY1 = "FY1";
        public const string FY2 = "FY2";
        public const string FY3 = "FY3";

        /// <summary>
        /// TODAY and YESTERDAY, together with CYS, CWS and CMS, form the referenceDates list that
        /// ParseReferenceDate accepts as date words.
        /// </summary>
        public const string TODAY = "TODAY";
        public const string YESTERDAY = "YESTERDAY";

        public const string FIGURES_HIST = "historical";
        public const string FIGURES_ESTI = "forecast";

        /// <summary>
        /// The letter codes, the names below and the numeric factors line up by suffix: M pairs
        /// with millions and 1,000,000.
        /// </summary>
        public const string SCALE_FACTOR_DEF_U = "U";
        public const string SCALE_FACTOR_DEF_K = "K";
        public const string SCALE_FACTOR_DEF_M = "M";
        public const string SCALE_FACTOR_DEF_B = "B";

        public const string SCALE_FACTOR_DEF_UNITS = "unit";
        public const string SCALE_FACTOR_DEF_THOUSANDS = "thousands";
        public const string SCALE_FACTOR_DEF_MILLIONS = "millions";
        public const string SCALE_FACTOR_DEF_BILLIONS = "billions";

        /// <summary>
        /// Doubles, all exact in that type; SCALE_FACTOR_B is 1e9.
        /// </summary>
        public const double SCALE_FACTOR_U = 1;
        public const double SCALE_FACTOR_K = 1000;
        public const double SCALE_FACTOR_M = 1000000;
        public const double SCALE_FACTOR_B = 1000000000;

        public const int GLOBAL_TIMEOUT = 150;

        /// <summary>
        /// Decimal counts kept as strings rather than numbers.
        /// </summary>
        public const string ROUNDING_DECIMALS_MAX = "9";
        public const string ROUNDING_DECIMALS_MID = "5";
        public const string ROUNDING_DECIMALS_MIN = "0";

        public const string PERIOD_PARAMETER_HIST = "HISTORICAL";
        public const string PERIOD_PARAMETER_EST = "ESTIMATES";

        public const string PERIOD_PARAMETER_MANUAL = "MANUAL";
        /// <summary>
        /// The defaults are the period constants themselves, so changing LASTY or FY0 changes these
        /// as well.
        /// </summary>
        public const string PERIOD_PARAMETER_HIST_DEFAULT = LASTY;
        public const string PERIOD_PARAMETER_EST_DEFAULT = FY0;
        public const string DEFAULT = "Default";

        /// <summary>
        /// These values are spelled like the ServiceType members OFFICERS, SHAREHOLDERS and
        /// UPCOMINGEVENTS.
        /// </summary>
        public const string DETAILS_OFFICERS = "OFFICERS";
        public const string DETAILS_SHAREHOLDERS = "SHAREHOLDERS";
        public const string DETAILS_UPCOMINGEVENTS = "UPCOMINGEVENTS";

        public const string ESTIMATES_DETAILS = "ESTIMATESASREPORTED";
        public const string ESTIMATES_LEVEL = "Level";
        public const string ESTIMATES_MEASURE = "Measure";
        public const string ESTIMATES_DATA = "Data";

        /// <summary>
        /// Three-letter source codes; the display names below pair with them by suffix, while
        /// SOURCE_AUTO_NAME has no code beside it.
        /// </summary>
        public const string SOURCE_FDS = "FDS";
        public const string SOURCE_WVB = "WVB";
        public const string SOURCE_INQ = "INQ";
        public const string SOURCE_CTY = "CTY";
        public const string SOURCE_SNP = "SNP";
        public const string SOURCE_MRS = "MRS";

        public const string SOURCE_FDS_NAME = "FactSet";
        public const string SOURCE_INQ_NAME = "Lantetix";
        public const string SOURCE_CTY_NAME = "Clarity";
        public const string SOURCE_AUTO_NAME = "Auto";
        public const string SOURCE_SNP_NAME = "S&P";
        public const string SOURCE_MRS_NAME = "MorningStar";

        /// <summary>
        /// Dataset-type codes, each followed by its display name.
        /// </summary>
        public const string SOURCE = "SOURCE";
        public const string SOURCE_IND = "IND";
        public const string SOURCE_INDUSTRIAL = "Industrial";
        public const string SOURCE_FIN = "FIN";
        public const string SOURCE_FINANCIAL = "Financial";
        public const string SOURCE_BNK = "BNK";
        public const string SOURCE_BANK = "Bank";
        public const string SOURCE_INS = "INS";
        public const string SOURCE_INSURANCE = "Insurance";

        /// <summary>
        /// The trailing space separates whatever text is appended after it.
        /// </summary>
        public const string META_FYE = "LAST FYE ";

        /// <summary>
        /// Parameter keys used in request JSON; several of them reappear under INFPARM_ aliases
        /// further down.
        /// </summary>
        public const string JSON_PARAM_REF_COMPANY = "company";
        public const string JSON_PARAM_REF_INSTRUMENT = "instrument";
        public const string JSON_PARAM_REF_FIELDID = "id";
        public const string JSON_PARAM_REF_PERIOD = "period";
        public const string JSON_PARAM_REF_PERIOD_TYPE = "periodType";

        public const string NEW_FIELD = "NEWFIELD";
        public const string QR_MODE = "QRMode";

        public const string JSON_PARAM_REF_FROM_DATE = "fromDate";
        public const string JSON_PARAM_REF_TO_DATE = "toDate";

        public const string JSON_PARAM_REF_FIELD = "field";
        public const string JSON_PARAM_REF = "reference";
        public const string JSON_PARAM_REF_P = "referenceperiod";
        public const string JSON_PARAM_REF_PERIOD_RANGE = "referenceperiods";
        public const string JSON_PARAM_REF_DATE = "referencedate";
        public const string JSON_PARAM_SOURCE = "source";
        public const string JSON_PARAM_CURR = "currency";
        public const string JSON_PARAM_DISPLAY_ERROR = "displayerror";
        public const string JSON_PARAM_VERBOSE = "verbose";
        public const string JSON_PARAM_TRANSPARENCY = "transparency";
        public const string JSON_PARAM_BACKD = "backpadding";
        public const string JSON_PARAM_DATASETTYPE = "datasettype";
        public const string JSON_PARAM_SCALE_FACTOR = "scalefactor";
        public const string JSON_PARAM_ROUNDING_DECIMALS = "roundingdecimals";
        public const string JSON_PARAM_DURATION = "duration";
        public const string JSON_PARAM_FREQUENCY = "frequency";
        public const string JSON_PARAM_COMPARED_INSTRUMENT = "comparedinstrument";
        public const string JSON_PARAM_AUDIT = "audit";
        public const string JSON_PARAM_ADJUSTED = "adjustment";
        public const string JSON_PARAM_SORT = "sort";
        public const string JSON_PARAM_HEADER = "header";
        public const string JSON_PARAM_ORIENTATION = "orientation";
        public const string JSON_PARAM_FORMAT_AS_TABLE = "formatAsTable";
        public const string JSON_PARAM_PROPERTY = "property";
        public const string JSON_PARAM_RANK = "rank";
        public const string JSON_PARAM_FALLBACK_ENABLED = "fallbackenabled";
        public const string JSON_PARAM_INTERIM = "interim";
        /// <summary>
        /// Upper-case boolean texts; these are strings, not bools.
        /// </summary>
        public const string TRUE = "TRUE";
        public const string FALSE = "FALSE";

        // Keys of the INFGETHIST panel's parameter lists, the same as the request's.
        public const string INFPARM_COMPANY = JSON_PARAM_REF_COMPANY;
        public const string INFPARM_FIELD = JSON_PARAM_REF_FIELD;
        public const string INFPARM_FROM_DATE = JSON_PARAM_REF_FROM_DATE;
        public const string INFPARM_TO_DATE = JSON_PARAM_REF_TO_DATE;
        public const string REFERENCE_DATE = JSON_PARAM_REF_DATE;
        public const string DURATION = JSON_PARAM_DURATION;
        public const string FREQUENCY = JSON_PARAM_FREQUENCY;
        public const string SORT = JSON_PARAM_SORT;
        public const string CURRENCY = JSON_PARAM_CURR;
        public const string ADJUSTMENT = JSON_PARAM_ADJUSTED;
        public const string SCALEFACTOR = JSON_PARAM_SCALE_FACTOR;
        public const string BACKPADDING = JSON_PARAM_BACKD;
        public const string ROUNDINGDECIMALS = JSON_PARAM_ROUNDING_DECIMALS;
        public const string ORIENTATION = JSON_PARAM_ORIENTATION;
        public const string HEADER = JSON_PARAM_HEADER;
        public const string PROPERTY = JSON_PARAM_PROPERTY;
        /// <summary>
        /// A bare equals sign, kept beside the panel keys.
        /// </summary>
        public const string EQUALS_OP = "=";

        public const string JSON_PARAM_VALUE_NAME = "valuename";

        public const string JSON_PARAM_STATISTICS = "statistics";
        public const string JSON_PARAM_STAT_ATTRIBUTE = "statattribute";
        public const string JSON_PARAM_STAT_EST = "stat_est";

        public const string JSON_PARAM_SUM = "sum";
        public const string JSON_PARAM_THROTTLING = "throttling";
        public const string JSON_PARAM_DECIMAL_DIGIT = "decimaldigit";

        /// <summary>
        /// Values for the adjustment parameter.
        /// </summary>
        public const string JSON_PARAM_ADJUST_SPLIT = "Split";
        public const string JSON_PARAM_ADJUST_SPLIT_DIV = "SplitDividends";
        public const string JSON_PARAM_ADJUST_NO = "No";

        /// <summary>
        /// Values for the sort parameter.
        /// </summary>
        public const string JSON_PARAM_SORT_ASC = "ASC";
        public const string JSON_PARAM_SORT_DESC = "DESC";

        /// <summary>
        /// Header options. HEADER_DATE contains an ampersand and spaces, so compare it as written.
        /// </summary>
        public const string HEADER_ONLY = "Header";
        public const string HEADER_DATE = "Header & dates";
        public const string DATE_ONLY = "Dates";
        public const string NO_HEADER = "None";

        public const string JSON_PARAM_ORIENTATION_VERTICAL = "Vertical";
        public const string JSON_PARAM_ORIENTATION_HORIZONTAL = "Horizontal";

        /// <summary>
        /// These duration texts fit durationRegex. For example, 30-days splits into 30 and days,
        /// and 1-month into 1 and month, and both units appear in the durations list.
        /// </summary>
        public const string DAYS_30 = "30-days";
        public const string DAYS_60 = "60-days";
        public const string DAYS_90 = "90-days";

        public const string MONTH_1 = "1-month";
        public const string MONTH_2 = "2-months";
        public const string MONTH_3 = "3-months";
        public const string MONTH_6 = "6-months";
        public const string MONTH_9 = "9-months";

        public const string YEAR_1 = "1-year";
        public const string YEAR_2 = "2-years";
        public const string YEAR_3 = "3-years";
        public const string YEAR_4 = "4-years";
        public const string YEAR_5 = "5-years";

        /// <summary>
        /// Frequency display names. GetFrequencies maps short and upper-case forms onto these.
        /// </summary>
        public const string DAILY = "Daily";
        public const string WEEKLY = "Weekly";
        public const string MONTHLY = "Monthly";
        public const string QUARTERLY = "Quarterly";
        public const string YEARLY = "Yearly";

        public const string REF_INDEX_REGIONAL = "Regional";
        public const string REF_INDEX_COUNTRY = "Country";

        /// <summary>
        /// Long and short forms for local and reference currency.
        /// </summary>
        public const string CURR_LOCAL = "local";
        public const string CURR_REFERENCE = "reference";
        public const string CURR_LOCAL_2 = "LOC";
        public const string CURR_REFERENCE_2 = "REF";

        // Output Parameters

        public const string FORMAT_OUTPUT_SIMPLE_FUNCTION = "[Active Cell] Simple Function";
        /// <summary>
        /// Output format labels. The Full Transposed Table label has a non-breaking space (U+00A0)
        /// between New and Sheet, so it only equals text that holds that same character.
        /// </summary>
        public const string FORMAT_OUTPUT_SIMPLE_TABLE = "[Active Sheet] Simple Table";
        public const string FORMAT_OUTPUT_SIMPLE_TABLE_TRANSPOSE = "[Active Sheet] Simple Transposed Table";
        public const string FORMAT_OUTPUT_FULL_TABLE = "[New Sheet] Full Table";
        public const string FORMAT_OUTPUT_FULL_TABLE_TRANSPOSE = "[New\u00A0Sheet] Full Transposed Table";



        // JSON RESPONSE PARAMETERS
        public const string JSON_DATA = "data";
        /// <summary>
        /// Keys read from response JSON.
        /// </summary>
        public const string JSON_DATA_ARRAY = "dataArray";
        public const string JSON_VALUE_DATE = "valueDate";
        public const string JSON_ENTITY_TYPE = "entity";
        public const string DATA_VALUE = "value";
        public const string COLUMNS = "columns";
        public const string ROWS = "rows";
        public const string TRANSPARENCY = "transparency";
        public const string CURR_RATE = "currencyRate";
        public const string API_CONDITIONS = "apiConditions";
        public const string EXECUTION_TIME = "executionTime";
        public const string API_REQUEST = "apiRequest";
        public const string IS_NULL_VAL = "isNullVal";
        public const string ERROR_CODE = "errorCode";
        public const string ERROR_MESSAGE = "message";

        // COMPANY CODE CONVERT
        public const string CC_EFCODE = "efcode";
        /// <summary>
        /// Keys of a company code conversion record.
        /// </summary>
        public const string CC_NAME = "name";
        public const string CC_ISIN = "isin";
        public const string CC_COUNTRY = "country";
        public const string CC_TICKER = "ticker";
        public const string CC_INSTRUMENT = "primary_instrument";



        /// <summary>
        /// These strings match the names of methods. Inside CacheItemCaller, CC_COMPANY_CALLER and
        /// CC_INSTRUMENT_CALLER refer to enum members instead, so prefix with Constants. outside
        /// the enum to reach the strings.
        /// </summary>
        public const string CC_COMPANY_CALLER = "DownloadCompanyCodeAsync";
        public const string CC_INSTRUMENT_CALLER = "DownloadInstrumentCodeAsync";
        public const string CC_CODE_CONVERT_CALLER = "GetConvertedCode";

        /// <summary>
        /// Values from 1000 upward mark the callers that isUsingIDP treats as going through IDP.
        /// </summary>
        public enum CacheItemCaller
        {
            CC_COMPANY_CALLER = 0,
            CC_INSTRUMENT_CALLER = 1,
            INFCODECONVERT = 2,
            INFGETHIST = 3,
            INFGETTABLE = 4,
            INFGET = 5,
            INFCOMMAND = 6,
            RTD = 7,
            INFGETNAME = 8,
            TRANSPARENCY = 9,
            INFALLLISTINGS = 1000,
            INFINSTRUMENTSEARCH = 1001,
            INFCONTRIBUTE = 1002
        }

        /// <summary>
        /// Works by the numeric value alone: INFALLLISTINGS (1000), INFINSTRUMENTSEARCH (1001) and
        /// INFCONTRIBUTE (1002) return true, while RTD (7) returns false. A new member therefore
        /// joins the IDP group only if its value is at least 1000.
        /// </summary>
        public static bool isUsingIDP(CacheItemCaller cacheItemCaller)
        {
            return (int)cacheItemCaller >= 1000;
        }

        /// <summary>
        /// Because CALCULATING shares the value 2 with RECEIVED, the two compare equal, and a
        /// switch cannot have a case label for both.
        /// </summary>
        public enum CacheItemStatus
        {
            INIT = 0,
            PENDING = 1,
            RECEIVED = 2,
            TERMINATED = 3,
            FULL = 4,
            STOPPED = 5,
            // From a received result on, the caches answer with the stored result.
            CALCULATING = RECEIVED
        }

        /// <summary>
        /// Values are implicit, 0 to 2, so COMPANY is the default. Inserting a member shifts the
        /// values of every member after it.
        /// </summary>
        public enum InstrumentType
        {
            COMPANY,
            LANTETIX_INSTRUMENT,
            INDEX,
        }

        /// <summary>
        /// Name of the request-method entry inside apiConditions.
        /// </summary>
        public const string API_CONDITIONS_REQUEST_METHOD_PARAMETER = "requestmethod";

        /// <summary>
        /// Both tags appear inside ERR_PERIOD_NOT_SUPPORTED, so that message needs the field and
        /// period substituted for them before it reads correctly.
        /// </summary>
        public const string TAG_PERIOD = "#%period%#";
        public const string TAG_FIELD = "#%field%#";

        // ADDIN INFO
        public const string PERMISSIONED = "feedpermission";
        /// <summary>
        /// Keys for the add-in info values: feed permission and add-in version.
        /// </summary>
        public const string ADDIN_VERSION = "addinversion";

        // ERROR
        public const string NA_VALUE = "#N/A";
        /// <summary>
        /// NA_VALUE holds the text of the spreadsheet #N/A error. Written into a cell as a string,
        /// it stays text rather than becoming an error value.
        /// </summary>
        public const string NaN = "NAN";
        public const string ERR = "#Err";
        /// <summary>
        /// Every message from here on is ERR followed by a number and a description, joined at
        /// compile time. NO_DATA, for example, reads '#Err 5 - Not Available', and any change to
        /// ERR changes all of them.
        /// </summary>
        public const string NO_DATA = ERR + " 5 - Not Available";
        public const string ERROR = "Error";
        public const string JWT_EXPIRED = ERR + " 1001 - Session timeout : please refresh";
        public const string JWT_REVOKED = ERR + " 1002 - Session revoked : please refresh";
        public const string ERR_EXCEPTION = ERR + " 1003 - Internal Error";
        public const string ERR_SERVER = ERR + " 1005 - Internal Server Error";
        public const string ERR_SERVER_UNAVAILABLE = ERR + " 1007 - Service Unavailable";
        public const string ERR_CONNECTION = ERR + " 1008 - Connection Error";
        public const string ERR_IDP_COMMUNICATION = ERR + " 1010 - IDP Communication Error - Wait, Retry or check your credentials.";
        public const string ERR_GETTING_DATA = ERR + " 2000 - Error Getting Data";
        public const string NO_TRANSPARENCY = ERR + " 2001 - No Transparency available";
        public const string ERROR_CONTRIBUTION_DATA = ERR + " 2002 - Invalid contribution value";
        public const string ERROR_CONTRIBUTION_DIMENSION = ERR + " 2004 - Contribution fields and value are not coherent";
        public const string ERR_CONTRIBUTION_ARRAY = ERR + " 2005 - Contribution : Invalid Array";
        public const string ERR_NODATA = ERR + " 2007 - no data to contribute";
        public const string ERR_NOT_DEFINED = ERR + " 2007 - entry not defined";
        public const string ERR_COMPANYCODE = ERR + " 3001 - Invalid Company Code";
        public const string ERR_CONVERTCOMPANYCODE = ERR + " 3002 - No match found";
        public const string ERR_INDEX_UNKNOWN = ERR + " 3003 - Invalid Index code or name";
        public const string ERR_CODE_UNKNOWN = ERR + " 3004 - Invalid code";
        public const string ERR_FEED_UNKNOWN = ERR + " 3005 - Invalid feed";
        public const string ERR_DICO = ERR + " 3010 - Invalid field_name";
        public const string ERR_UNAUTHORIZED_FIELD = ERR + " 3011 - Unauthorized field";
        public const string ERR_CUSTOMS_FIELD = ERR + " 3013 - Invalid field (name or type). Calculation fields are not handled.";
        public const string NOT_IMPLEMENTED = ERR + " 3014 - Not implemented yet";
        public const string ERR_UNAUTHORIZED_FUNCTION = ERR + " 3015 - Feature not available - Upgrade to Lantetix Professional Terminal";
        public const string ERR_UNAUTHORIZED_CONTRIBUTION = ERR + " 3016 - Feature not available - You need a specific package to use it";
        public const string ERR_MISSING_PERIOD = ERR + " 3020 - Period : Missing parameter";
        public const string ERR_PERIOD_KEYWORD = ERR + " 3021 - Period : Invalid keyword";
        /// <summary>
        /// Built around TAG_FIELD and TAG_PERIOD, which stay literal until replaced.
        /// </summary>
        public const string ERR_PERIOD_NOT_SUPPORTED = ERR + " 3022 - The field " + TAG_FIELD + " doesn't support periods " + TAG_PERIOD + ", but expects a reference date";
        public const string ERR_PERIODS = ERR + " 3023 - Invalid or missing dates range (start date, end date or duration)";
        public const string ERR_FROMDATE = ERR + " 3024 - Invalid or missing start date";
        public const string ERR_TODATE = ERR + " 3025 - Invalid or missing end date or duration";
        public const string ERR_DURATION = ERR + " 3026 - Invalid or missing duration parameter";
        public const string ERR_PARAM_UNKNOWN = ERR + " 3030 - AdvParam : Invalid parameter";
        public const string ERR_JSON = ERR + " 3031 - AdvParam : Invalid Json";
        public const string ERR_CURRENCY_UNKNOWN = ERR + " 3032 - Currency : Invalid currency code or name";
        public const string ERR_DIM_PARAM = ERR + " 3033 - AdvParam : Expecting 2 columns array";
        public const string ERR_FREQUENCY = ERR + " 3034 - Invalid frequency parameter";
        public const string ERR_PROPERTY_MAX = ERR + " 3035 - Invalid property parameter: no more than 8 columns.";
        /// <summary>
        /// Ends with ': ' so a detail can be appended; ERR_EXCEPTION_GLOBAL below likewise ends
        /// with '-'.
        /// </summary>
        public const string ERR_PROPERTY = ERR + " 3036 - Invalid property parameter: ";
        public const string ERR_RANK_MAX = ERR + " 3037 - Invalid rank parameter: no more than 10 rows.";
        public const string ERR_MULTIPLE_CELLS = ERR + " 3040 - Multiple cells selection : you can only select one cell";
        public const string ERR_EXCEPTION_GLOBAL = ERR + " 10000 -";

        /// <summary>
        /// Format names. DICO_FORMAT_DATE is also the first element ParseReferenceDate returns when
        /// the input parses as a date.
        /// </summary>
        public const string DICO_FORMAT_NUMBER = "number";
        public const string DICO_FORMAT_MULTIPLE = "multiples";
        public const string DICO_FORMAT_PERCENT = "percent";
        public const string DICO_FORMAT_DATE = "date";
        public const string DICO_FORMAT_STRING = "string";


        /// <summary>
        /// Conversion type names. Only the first four go into ACCEPT_SOURCE_PARAM_TYPE.
        /// </summary>
        public const string CONVERT_TYPE_BLOOMBERG_TICKER = "bloomberg";
        public const string CONVERT_TYPE_INSTRUMENT_CODE = "instrument";
        public const string CONVERT_TYPE_COMPANY_CODE = "company";
        public const string CONVERT_TYPE_ISIN = "isin";
        public const string CONVERT_TYPE_TICKER = "ticker";
        public const string CONVERT_TYPE_COMPANY_NAME = "company name";

        /// <summary>
        /// Built once when the type initializes. GetCodeConvertParam reads only const values, so
        /// the position of this field in the file does not affect it.
        /// </summary>
        public static HashSet<string> ACCEPT_SOURCE_PARAM_TYPE = GetCodeConvertParam();

        /// <summary>
        /// Each call builds a new case-insensitive map from one-letter codes and full names to the
        /// display names above. For example, 'w' and 'WEEKLY' both give Weekly. The upper-cased
        /// keys would match any casing anyway, because of the comparer.
        /// </summary>
        public static Dictionary<string, string> GetFrequencies()
        {
            return new Dictionary<string, string>(StringComparer.InvariantCultureIgnoreCase)
            {
                { "D", Constants.DAILY },
                { "W", Constants.WEEKLY },
                { "M", Constants.MONTHLY },
                { "Y", Constants.YEARLY },
                { Constants.DAILY.ToUpper(), Constants.DAILY },
                { Constants.WEEKLY.ToUpper(), Constants.WEEKLY },
                { Constants.MONTHLY.ToUpper(), Constants.MONTHLY },
                { Constants.YEARLY.ToUpper(), Constants.YEARLY }
            };
        }
        /// <summary>
        /// The single shared instance built at type initialization; a later call to GetFrequencies
        /// returns a separate copy.
        /// </summary>
        public static Dictionary<string, string> FREQUENCIES = GetFrequencies();

        /// <summary>
        /// A case-insensitive set of the bloomberg, instrument, company and isin types, so 'ISIN'
        /// and 'isin' both count as members.
        /// </summary>
        public static HashSet<string> GetCodeConvertParam()
        {
            return new HashSet<string>(StringComparer.InvariantCultureIgnoreCase)
            {
                Constants.CONVERT_TYPE_BLOOMBERG_TICKER,
                Constants.CONVERT_TYPE_INSTRUMENT_CODE,
                Constants.CONVERT_TYPE_COMPANY_CODE,
                Constants.CONVERT_TYPE_ISIN
            };
        }


        /// <summary>
        /// This is the registry path where VBA's SaveSetting stores values, with EfFull as the
        /// application and Setting as the section.
        /// </summary>
        public const string IFENGINE_REG_KEY = @"SOFTWARE\VB and VBA Program Settings\EfFull\Setting";

        /// <summary>
        /// Value names under IFENGINE_REG_KEY.
        /// </summary>
        public const string EF_SETTINGS_U = "EfSettingsU";
        public const string EF_SETTINGS_P2 = "EfSettingsP2";
        public const string EF_SETTINGS_E = "EfSettingsE";
        public const string EF_SETTINGS_PARTNER = "EfPartner";

        /// <summary>
        /// Raw setting text. It may be null when the key is absent; useLantetixTS turns that into
        /// false.
        /// </summary>
        public static string LANTETIX_TS = System.Configuration.ConfigurationManager.AppSettings["lantetixts"];

        /// <summary>
        /// Reads LANTETIX_TS on every call, so reassigning that field changes the result. TryParse
        /// accepts true or false in any case, with surrounding spaces; '1' or 'yes' give false.
        /// </summary>
        public static bool useLantetixTS()
        {
            bool ret;
            bool.TryParse(LANTETIX_TS, out ret);
            return ret;
        }

        /// <summary>
        /// Progress texts for report updating and editing.
        /// </summary>
        public const string UPDATING = "Updating Report In Progress ...";
        public const string EDITING = "Editing Report In Progress ...";

        /// <summary>
        /// Pattern text only, not a compiled Regex. It matches a formula that is nothing but one
        /// cell reference: =A1 and =$AB$12 match, while =A1+1 and A1 do not.
        /// </summary>
        public static string cellByRef = @"^(={1}\$*[a-zA-Z]+\$*[0-9]+)$";

        /// <summary>
        /// The class [-|:|\+] matches one of '-', '|', ':' or '+'; the bars inside the brackets are
        /// literal characters. 2020:2022 splits into 2020, : and 2022 once the third group falls
        /// back to its digits-last alternative.
        /// </summary>
        public static Regex periodRegex = new Regex(@"^([a-zA-Z]+|[0-9]+)([-|:|\+]){1}([0-9]?[a-zA-Z]*|[a-zA-Z]?[0-9]+)$");

        /// <summary>
        /// Upper-case entries compared with the default, case-sensitive List.Contains.
        /// ParseReferenceDate therefore upper-cases the word before checking it.
        /// </summary>
        public static List<string> referenceDates = new List<string> { Constants.TODAY, Constants.CYS, Constants.CWS, Constants.YESTERDAY, Constants.CMS };
        /// <summary>
        /// Group 1 holds any leading whitespace together with the word. Group 2 is an optional '-'
        /// or '+', group 3 is digits, and group 4 is trailing letters plus trailing whitespace.
        /// With IgnoreCase, 'today-5d' splits into today, -, 5 and d.
        /// </summary>
        public static Regex referenceDateRegex = new Regex(@"(^\s*[a-zA-Z]+)(\-|\+?)([0-9]*)([a-zA-Z]*\s*$)",
            RegexOptions.IgnoreCase | RegexOptions.Singleline);

        /// <summary>
        /// Upper-case unit words that ParseComposedDuration accepts after upper-casing the unit
        /// from the input.
        /// </summary>
        public static readonly List<string> durations = new List<string>
        {
            "DAYS", "DAY", "D", "WEEKS", "WEEK", "W",
            "MONTHS", "MONTH", "M", "YEARS", "YEAR", "Y"
        };

        /// <summary>
        /// Only the start is anchored, so text after the unit is ignored: 3M5 still gives 3 and M.
        /// Group 2 takes letters and then any whitespace, so '3M ' gives 'M ', which then fails the
        /// durations lookup.
        /// </summary>
        public static readonly Regex durationRegex = new Regex(@"(^\s*[0-9]+)\-?([a-zA-Z]*\s*)",
            RegexOptions.IgnoreCase | RegexOptions.Singleline);

        /// <summary>
        /// Filled on the first ParseCalculatedField call from CustomFields and then reused; it must
        /// contain the ALL_CUSTOMS entry for '#' fields to parse.
        /// </summary>
        public static Dictionary<string, CustomFormat> customFormatDico;
        /// <summary>
        /// A cache keyed by the upper-cased field text, plus three prefixed keys per field. It uses
        /// the default case-sensitive comparer.
        /// </summary>
        public static Dictionary<string, string> calculatedFieldDico;
        /// <summary>
        /// Overwritten by each successful ParseComposedPeriod call; a false return leaves the
        /// earlier list in place.
        /// </summary>
        public static List<string> composedPeriod;

        /// <summary>
        /// Key prefixes that ParseCalculatedField joins to the field text, giving keys such as
        /// calculationSALES.
        /// </summary>
        public const string JSON_PARAM_CALCULATION = "calculation";
        public const string JSON_PARAM_CALCULATION_DURATION = "calculationDuration";
        public const string JSON_PARAM_CALCULATION_DURATION_PERIOD = "calculationDurationPeriod";

        public const string GROWTH = @"GROWTH";
        public const string CAGR = @"CAGR";
        public const string AVG = @"AVG";
        public const string PERF = @"PERF";
        public const string MIN = @"MIN";
        public const string MAX = @"MAX";
        public const string VWAP = @"VWAP";
        public const string CUMULATIVE = @"CUMULATIVE";

        /// <summary>
        /// ALL_CUSTOMS is the customFormatDico key whose pattern finds the calculation name inside
        /// a '#' field.
        /// </summary>
        public const string DATE = @"DATE";
        public const string ITEM = @"ITEM";
        public const string JSON_PARAM_STATS = @"STAT_EST";
        public const string JSON_PARAM_REBASE = @"REBASE";
        public const string ALL_CUSTOMS = @"ALL_CUSTOM_IDS";

        public const string MEAN = @"MEAN";
        public const string MEDIAN = @"MEDIAN";
        public const string HIGH = @"HIGH";
        public const string LOW = @"LOW";
        public const string STD_DEV = @"STDDEV";
        public const string REL_STD_DEV = @"RELSTDDEV";
        public const string NUMEST = @"NUMEST";
        
        /// <summary>
        /// The plural words match entries of the durations list. YTD is handled by
        /// ParseComposedDuration before any regex runs.
        /// </summary>
        public const string YEAR = @"YEARS";
        public const string MONTH = @"MONTHS";
        public const string WEEK = @"WEEKS";
        public const string DAY = @"DAYS";
        public const string YTD = @"YTD";

        /// <summary>
        /// Neither field is assigned in this class: they hold null and 0 until set.
        /// </summary>
        public static string[] CommandTag;
        public static int NB_USABLE_THREAD;

        /// <summary>
        /// A case-insensitive set of punctuation, end-of-input and function-marker tokens, built
        /// once into IRRELEVANT_TOKEN_FORMULA.
        /// </summary>
        private static HashSet<string> GetIrrelevantToken()
        {
            return new HashSet<string>(StringComparer.InvariantCultureIgnoreCase)
            {
                ",","=","UDFToken","EOF","(",")","'",":", "ExcelFunction",
            };
        }

        public static HashSet<string> IRRELEVANT_TOKEN_FORMULA = GetIrrelevantToken();

        /// <summary>
        /// Upper-cases the key for both calls because calculatedFieldDico compares
        /// case-sensitively. ParseCalculatedField stores an entry for that exact key, so the lookup
        /// then finds the field part. That part is the text itself for a plain field, and may be
        /// empty for an unmatched '#' field. A null key throws on ToUpper.
        /// </summary>
        public static string GetFieldByCustomField(this string key)
        {
            ParseCalculatedField(key.ToUpper());
            calculatedFieldDico.TryGetValue(key.ToUpper(), out string value);
            return value;
        }

        /// <summary>
        /// On a found field, returns the whole shared cache, where the caller reads the
        /// calculation, calculationDuration and calculationDurationPeriod entries for the
        /// upper-cased key.
        /// </summary>
        public static Dictionary<string, string> GetCustomDico(string key)
        {
            return GetFieldByCustomField(key.ToUpper()) != null ? calculatedFieldDico : null;
        }

        /// <summary>
        /// Splits a field into base field, calculation id, duration number and duration period,
        /// then caches all four in calculatedFieldDico. Every branch ends in the same four Add
        /// calls, so each parsed key gets exactly four entries.
        /// </summary>
        private static void ParseCalculatedField(string inputField)
        {
            // Built lazily, so nothing is loaded until the first field is parsed.
            if (customFormatDico == null)
            {
                CustomFields customFields = new CustomFields();
                customFormatDico = customFields.dicoCustomFields;
            }

            if (calculatedFieldDico == null)
            {
                calculatedFieldDico = new Dictionary<string, string>();
            }

            // This guard lets repeated lookups reuse the cache and keeps Add from throwing on a
            // key that already exists.
            if (!calculatedFieldDico.ContainsKey(inputField))
            {
                string retField = string.Empty;
                string retCalculation = string.Empty;
                string retDurationPeriod = string.Empty;
                string retDurationNum = string.Empty;

                // Without '#' the text is a plain field: it maps to itself, and the other three
                // entries are empty strings.
                if (!inputField.Contains("#"))
                {
                    retField = inputField;
                }
                else
                {
                    // The dictionary indexer throws KeyNotFoundException if customFormatDico has
                    // no ALL_CUSTOMS entry.
                    Regex regex = new Regex(customFormatDico[ALL_CUSTOMS].regex, RegexOptions.IgnoreCase | RegexOptions.Compiled);
                    MatchCollection matches = regex.Matches(inputField.Trim());

                    CustomFormat customFormat = null;
                    foreach (Match match in matches)
                    {
                        GroupCollection customgroup = match.Groups;

                        // Groups.Count depends on how many groups the pattern defines, not on
                        // whether they captured. This check therefore tests the shape of the
                        // pattern.
                        if (customgroup.Count > 2)
                        {
                            string calculation = customgroup[2].Value;
                            // Group 2 names the calculation. If several matches occur, the last
                            // one wins, and a name missing from customFormatDico throws
                            // KeyNotFoundException.
                            customFormat = customFormatDico[calculation];
                        }
                    }

                    // If nothing matched, customFormat stays null, so the field maps to an empty
                    // string and no calculation is recorded.
                    if (customFormat != null)
                    {
                        Regex customRegex = new Regex(customFormat.regex, RegexOptions.IgnoreCase | RegexOptions.Compiled);
                        MatchCollection customMatches = customRegex.Matches(inputField.Trim());

                        foreach (Match customMatch in customMatches)
                        {
                            GroupCollection customGroupCollection = customMatch.Groups;
                            if (customGroupCollection.Count > 2)
                            {
                                retCalculation = customFormat.id;
                                // Group 2 of the calculation's own pattern is the underlying
                                // field, and customFormat.id is stored as the calculation.
                                retField = customGroupCollection[2].Value;

                                if (customGroupCollection.Count > 3)
                                {
                                    string duration = customGroupCollection[3].Value;

                                    // A recognized duration such as 3-months yields number 3 and
                                    // period months. Unrecognized text is kept whole as the
                                    // number, with an empty period.
                                    List<string> durationSplit = ParseComposedDuration(duration);
                                    if (durationSplit != null)
                                    {
                                        retDurationNum = durationSplit[0];
                                        retDurationPeriod = durationSplit[1];
                                    }
                                    else
                                    {
                                        retDurationNum = customGroupCollection[3].Value;
                                    }
                                }

                                // Only the first usable match of the calculation pattern is taken.
                                break;
                            }
                        }
                    }
                }

                // For SALES, for example, this stores SALES→SALES plus calculationSALES,
                // calculationDurationSALES and calculationDurationPeriodSALES, each set to an
                // empty string.
                calculatedFieldDico.Add(inputField, retField);
                calculatedFieldDico.Add(JSON_PARAM_CALCULATION + inputField, retCalculation);
                calculatedFieldDico.Add(JSON_PARAM_CALCULATION_DURATION + inputField, retDurationNum);
                calculatedFieldDico.Add(JSON_PARAM_CALCULATION_DURATION_PERIOD + inputField, retDurationPeriod);
            }
        }

        /// <summary>
        /// Returns true and stores [first part, separator, second part] in composedPeriod when
        /// periodRegex matches with a non-empty second part. FY-1 gives [FY, -, 1].
        /// </summary>
        public static bool ParseComposedPeriod(string inputPeriod)
        {
            MatchCollection matches = periodRegex.Matches(inputPeriod);
            foreach (Match match in matches)
            {
                GroupCollection groups = match.Groups;
                // The third group can match empty, so LTM+ matches the pattern yet is rejected
                // here.
                if (groups.Count >= 3 && groups[3].Value.IsNotEmpty())
                {
                    // A new list is created on each success, so earlier references to
                    // composedPeriod keep their old contents.
                    composedPeriod = new List<string>();
                    composedPeriod.Add(groups[1].Value);
                    composedPeriod.Add(groups[2].Value);
                    composedPeriod.Add(groups[3].Value);
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Returns [date, short date] when the text parses as a date, or [word, sign?, number?,
        /// unit?] for a known reference word, or null. Empty parts are skipped, so 'TODAY-5D' gives
        /// [TODAY, -, 5, D] and 'CYS' gives [CYS].
        /// </summary>
        public static List<string> ParseReferenceDate(string input)
        {
            List<string> lst = null;

            // Date parsing is tried first, so text that the helper reads as a date never reaches
            // the keyword regex.
            if (DateTimeWrapper.ParseMultiFormat(input, out DateTime result))
            {
                lst = new List<string>();

                lst.Add(DICO_FORMAT_DATE);
                // ToShortDateString formats with the current culture, so the same date can read
                // differently from machine to machine.
                lst.Add(result.ToShortDateString());
                return lst;
            }

            MatchCollection matches = referenceDateRegex.Matches(input);
            foreach (Match match in matches)
            {
                GroupCollection groups = match.Groups;
                // Group 1 includes any leading whitespace, so ' TODAY' upper-cases to ' TODAY',
                // fails the list check and returns null. The word is stored as typed, not
                // upper-cased.
                if (groups.Count >= 4 && referenceDates.Contains(groups[1].Value.ToUpperInvariant()))
                {
                    lst = new List<string>();
                    lst.Add(groups[1].Value);

                    if (groups[2].Value != "")
                    {
                        lst.Add(groups[2].Value);
                    }
                    if (groups[3].Value != "")
                    {
                        lst.Add(groups[3].Value);
                    }
                    if (groups[4].Value != "")
                    {
                        lst.Add(groups[4].Value);

                    }

                    return lst;
                }
            }

            return null;
        }
        /// <summary>
        /// Returns [number, unit] with the unit as typed, ['', YTD] for year-to-date, or null when
        /// no known unit follows the number. An empty list is never returned.
        /// </summary>
        public static List<string> ParseComposedDuration(string inputDuration)
        {
            List<string> lst = new List<string>();
            // Any input containing YTD takes this branch first, so 5YTD also gives ['', YTD].
            if (inputDuration.EqualsIgnoreCase(Constants.YTD) || inputDuration.ContainsIgnoreCase(Constants.YTD))
            {
                lst.Add(string.Empty);
                lst.Add(Constants.YTD);
                return lst;
            }

            MatchCollection matches = durationRegex.Matches(inputDuration);
            foreach (Match match in matches)
            {
                GroupCollection groups = match.Groups;
                // The unit is upper-cased only for the lookup. For example, 2-years gives [2,
                // years], while 12 alone has an empty unit and falls through to null.
                if (groups.Count >= 2 && durations.Contains(groups[2].Value.ToUpperInvariant()))
                {
                    lst.Add(groups[1].Value);
                    lst.Add(groups[2].Value);
                    return lst;
                }
            }

            return null;
        }

        /// <summary>
        /// Read once at type initialization; the values below are fixed from that moment.
        /// </summary>
        public static int NB_PROCESSOR = Environment.ProcessorCount;
        /// <summary>
        /// Must follow NB_PROCESSOR, because static initializers run in file order and an earlier
        /// position would multiply 0.
        /// </summary>
        public static int MAX_USED_THREAD = NB_PROCESSOR * 5;
        public static int MIN_USED_THREAD = NB_PROCESSOR;


        /// <summary>
        /// Maps the ping time onto a multiple of MIN_USED_THREAD in bands of 5. With 8 processors:
        /// a ping under 5 gives 8, 7 gives 12, 12 gives 16, 37 gives 40, and 40 or more gives 80.
        /// Convert.ToInt32 rounds halves to even, so with 3 processors a ping of 7 gives 4.5→4 and
        /// a ping of 17 gives 7.5→8.
        /// </summary>
        public static int GetNbUsableThread()
        {
            // Each call performs a server ping and overwrites
            // FunctionsAddin.AverageResponseTimeFromPingPong before the bands are checked.
            FunctionsAddin.AverageResponseTimeFromPingPong = ServerService.GetPing();

            // The bands are checked in ascending order; each upper bound is exclusive, so a ping
            // of exactly 5 falls into the second band.
            if (FunctionsAddin.AverageResponseTimeFromPingPong < 5)
                return MIN_USED_THREAD;

            else if (FunctionsAddin.AverageResponseTimeFromPingPong >= 5 && FunctionsAddin.AverageResponseTimeFromPingPong < 10)
                return Convert.ToInt32(MIN_USED_THREAD * 1.5);

            else if (FunctionsAddin.AverageResponseTimeFromPingPong >= 10 && FunctionsAddin.AverageResponseTimeFromPingPong < 15)
                return MIN_USED_THREAD * 2;

            else if (FunctionsAddin.AverageResponseTimeFromPingPong >= 15 && FunctionsAddin.AverageResponseTimeFromPingPong < 20)
                return Convert.ToInt32(MIN_USED_THREAD * 2.5);

            else if (FunctionsAddin.AverageResponseTimeFromPingPong >= 20 && FunctionsAddin.AverageResponseTimeFromPingPong < 25)
                return MIN_USED_THREAD * 3;

            else if (FunctionsAddin.AverageResponseTimeFromPingPong >= 25 && FunctionsAddin.AverageResponseTimeFromPingPong < 30)
                return Convert.ToInt32(MIN_USED_THREAD * 3.5);

            else if (FunctionsAddin.AverageResponseTimeFromPingPong >= 30 && FunctionsAddin.AverageResponseTimeFromPingPong < 35)
                return MIN_USED_THREAD * 4;

            else if (FunctionsAddin.AverageResponseTimeFromPingPong >= 35 && FunctionsAddin.AverageResponseTimeFromPingPong < 40)
                return MAX_USED_THREAD;

            else if (FunctionsAddin.AverageResponseTimeFromPingPong >= 40)
                return MAX_USED_THREAD*2;

            else
                return MIN_USED_THREAD;
        }
    }
}
