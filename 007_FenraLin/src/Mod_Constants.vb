' Holds the add-in's shared constants: currency codes, instrument-type labels, server query
' fragments, error texts written into cells, numeric field identifiers, timeseries mode codes,
' option labels, help and status texts, and the key names used for portfolio data. Almost every
' member is a compile-time Const. The exceptions are ENGINE_ROOT_URL, read from the application
' configuration when the module is first used, and the Public fields ListMonth and IgnoreCase.
' Query fragments are relative and end in "=" or "?", so callers put a root URL in front and
' append the value straight after, as Mod_Derecated does with RootUrl + UrlMagicPGListExt &
' UserName.
Imports System.Configuration

Module Mod_Constants
    Public Const PRODUCT_NAME As String = "Lantetix Analytics"
    Public Const APPLICATION_NAME As String = "Lantetix Excel Add-in"
    Public Const EUR As String = "EUR"
    Public Const USD As String = "USD"
    Public Const GBP As String = "GBP"
    Public Const GBX As String = "GBX"
    Public Const JPY As String = "JPY"
    Public Const CHF As String = "CHF"
    ''' <summary>
    ''' Local currency has two spellings per kind (LOCAL/LOC and LOCINF/REF), each with its own
    ''' display label below, so code that checks for local currency has to accept both spellings of
    ''' a pair.
    ''' </summary>
    Public Const LOCAL_CURR As String = "LOCAL"
    Public Const LOCAL_CURR_SYDATIX As String = "LOCINF"
    Public Const LOCAL_CURR_2 As String = "LOC"
    Public Const LOCAL_CURR_SYDATIX_2 As String = "REF"
    Public Const LOCAL_CURR_DISPLAY As String = "Market Price"
    Public Const LOCAL_CURR_SYDATIX_DISPLAY As String = "Reference"

    Public Const TYPE_INDEX_COMPONENTS As String = "Index Components"
    Public Const TYPE_INDEX As String = "Index"
    Public Const TYPE_SECTOR As String = "Sector"
    Public Const TYPE_CURRENCY As String = "Currency"
    Public Const TYPE_COMPANY As String = "Company"

    Public Const UPDATE_LOCAL_EXE As String = "Setup.exe"
    Public Const UPDATE_REMOTE_EXE As String = "JaltarelExcelAddin2.1.exe"

    Public Const ROOT_URL_UPDATE As String = "www.platform.example/add-in/release/"

    Public Const SEARCH_SAMPLE As String = "Enter a Company Name, Code, ISIN or Ticker"
    Public Const SETUP_DOWNLOAD As String = "https://downloads.cloud.example/excel-engine/Setup.exe"

    'Constantes EfInfo change
    Public Const EFCODE_CHANGE_WARNING As String = "WARNING"
    Public Const EFCODE_CHANGE_DATA As String = "DATA"
    Public Const EFCODE_CHANGE_EFCODE As String = "DATAEFCODE"
    Public Const WARNING_MSG As String = "Display new code and remove company data"
    Public Const DATA_MSG As String = "Display previous code and company data"
    Public Const DATAEFCODE_MSG As String = "Display new code and company data"


    ''' <summary>
    ''' Every error text from here to ErrMsgFieldPeriod starts with SEPARATOR "#", except
    ''' ErrMsgFieldNameConv, so a check on the leading "#" does not catch that one.
    ''' </summary>
    Public Const SERVER_NA_VALUE As String = "#NA"
    Public Const SEPARATOR As String = "#"
    Public Const ErrMsgForbidenData As String = "#NA Period NoPerm"
    Public Const ErrMsgForbidenField As String = "#NA Field NoPerm"
    Public Const ErrMsgFieldErr As String = "#NA Field Err"
    Public Const ErrMsgFieldNameErr As String = "#NA Invalid FieldId"
    Public Const ErrMsgFieldNameConv As String = "ERROR CONVERSION SETTINGS"
    Public Const ErrRate As String = "#Err Rate"
    Public Const ErrCurrencyLantetix As String = "#Err Currency"
    Public Const ErrTimeOutLantetix As String = "#Err Timeout"
    Public Const ErrUnknownInstrumentCode As String = "#Err Unkonwn Instrument code!"
    Public Const ErrTS As String = "#Error"
    Public Const ErrMsgFieldTSName As String = "#NA Invalid TS Field"
    Public Const ErrMsgFieldPeriod As String = "#NA Invalid Period"

    ''' <summary>
    ''' Character sets for membership tests; AlphaSet holds only upper-case letters, so a
    ''' case-sensitive lookup rejects "a" to "z" unless the text is upper-cased first.
    ''' </summary>
    Public Const DigitSet As String = "0123456789"
    Public Const AlphaSet As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
    'Constants for pushing company multiple data
    Public Const DISPLAY_FORCE_DEFAULT As Int32 = 0
    Public Const DISPLAY_FORCE_BALOON As Int32 = 1
    Public Const DISPLAY_FORCE_LIST As Int32 = 2
    Public Const DISPLAY_FORCE_LIST_BALOON As Int32 = 3

    'SETTING FOR EXCEL CONSTANTS!! 

    Public ListMonth() As String = {"", "JAN", "FEB", "MAR", "APR", "MAY", "JUN", "JUL", "AUG", "SEP", "OCT", "NOV",
                                    "DEC"}


    ''' <summary>
    ''' Relative query fragments; prefix a root such as ModInit.UserProfile.RootUrl and append the
    ''' argument, for example UrlXLPGExt followed by a command name.
    ''' </summary>
    Public Const UrlSemExt As String = "sembis?cmd="
    Public Const UrlIsConnected As String = "isconnected.jsp?Dummy="
    Public Const UrlXLConnect As String = "xlconnection.jsp?username="
    Public Const UrlXLPGExt As String = "xlpeergroup?cmd="
    Public Const URL_LOGOUT As String = "control/logoutuser?Dummy="

    ''' <summary>
    ''' In the peer-group query, nb=2 matches the two parameters that GetPGConstituants supplies: p0
    ''' for the user name, then an appended "&amp;p1=" for the group name.
    ''' </summary>
    Public Const UrlMagicPGCompExt As String = "magic?id=peergroupwvb2&nb=2&p0="
    Public Const UrlMagicPGListExt As String = "magic?id=peergroupuser2&nb=1&p0="
    Public Const UrlMagicCompNameExt As String = "xlsearch.jsp?searchview=2&searchco="
    Public Const UrlMagicDico As String = "magic?id=geteffulldico2&nb=1&p0=1"
    Public Const UrlMagicSetActivity As String = "logXLactivities.jsp?nb=4&p0="
    Public Const UrlReutersEstimates As String = "getme?company="
    Public Const UrlMagicGetAllMarketIndexes As String = "magic?id=getallindex&nb=1&p0=1"
    Public Const UrlMagicGetAllIndexesWithComponents As String = "magic?id=getallidxwithcomp&nb=1&p0=1"
    Public Const UrlMagicGetAllSectorIndexes As String = "magic?id=getallsectors&nb=1&p0=1"
    Public Const UrlMagicGetAllCurrency As String = "magic?id=getcurrencies&nb=1&p0=1"
    Public Const UrlMagicIndexCompExt As String = "magic?id=getindexconstituant&nb=1&p0="

    ''' <summary>
    ''' URL_CONNECT has the same text as UrlXLConnect, and URL_TIMESERIES the same as UrlSemQuotes,
    ''' but each is a separate constant, so editing one leaves the other unchanged.
    ''' </summary>
    Public Const URL_GET_SID As String = "sembis?cmd=sid"
    Public Const URL_CONNECT As String = "xlconnection.jsp?username="
    Public Const URL_TIMESERIES As String = "sembis?cmd=timeseries&code="
    ''' <summary>
    ''' A protocol placed before DEFAULT_URL_SERVER gives a root that ends in "/", which the
    ''' relative fragments above need because they start without a slash.
    ''' </summary>
    Public Const DEFAULT_URL_SECURE_PROTOCOL As String = "https://"
    Public Const DEFAULT_URL_PROTOCOL As String = "http://"
    Public Const DEFAULT_URL_SERVER As String = "www.platform.example/Eurofin/"

    Public Const UrlSemQuotes As String = "sembis?cmd=timeseries&code="
    'Ef Code constants
    Public Const CLOSEDATE_ As Integer = 1
    Public Const OPENPRICE_ As Integer = 2
    Public Const HIGHPRICE_ As Integer = 3
    Public Const LOWPRICE_ As Integer = 4
    Public Const MARKETCAP_ As Integer = 5
    Public Const CLOSEPRICE_ As Integer = 6
    Public Const TOTVOL_ As Integer = 7
    Public Const ADJFACTOR_ As Integer = 8
    Public Const CURRCONV_ As Integer = 9
    Public Const DIVIDEND_ As Integer = 10
    Public Const SUBSECTION_ As Integer = 11
    Public Const EXPIRATIONDATE_ As Integer = 12
    Public Const UNADJUSTEDTAXCREDIT_ As Integer = 13
    Public Const PAYMENTNUMBER_ As Integer = 14
    Public Const GROSS_ As Integer = 15
    Public Const TAX_ As Integer = 16
    Public Const CURRENCY_ As Integer = 17
    Public Const CURRENCY_EST_ As Integer = 18
    Public Const RATE_EST_ As Integer = 19
    Public Const FYE_FY_ As Integer = 20
    Public Const FY_FY_ As Integer = 21
    Public Const EPS_FY_ As Integer = 22
    Public Const CFPS_FY_ As Integer = 23
    Public Const EPSGrowth_FY_ As Integer = 24
    Public Const PER_FY_ As Integer = 25
    Public Const Dividend_FY_ As Integer = 26
    Public Const DividendYield_FY_ As Integer = 27
    Public Const NetSales_FY_ As Integer = 28
    Public Const EBITDA_FY_ As Integer = 29
    Public Const EBIT_FY_ As Integer = 30
    Public Const NetIncome_FY_ As Integer = 31
    Public Const EPS_NB_FY_ As Integer = 32
    Public Const Dividend_NB_FY_ As Integer = 33
    Public Const CFPS_NB_FY_ As Integer = 34
    Public Const NetSales_NB_FY_ As Integer = 35
    Public Const NetIncome_NB_FY_ As Integer = 36
    Public Const EBIT_NB_FY_ As Integer = 37
    Public Const EBITDA_NB_FY_ As Integer = 38
    Public Const BUY_NB_FY_ As Integer = 39
    Public Const OVERPOUND_NB_FY_ As Integer = 40
    Public Const NEUTRAL_NB_FY_ As Integer = 41
    Public Const UNDERPOUND_NB_FY_ As Integer = 42
    Public Const SELL_NB_FY_ As Integer = 43
    Public Const REVISION_NB_FY_ As Integer = 44
    Public Const STOCK_NB_FY_ As Integer = 45
    Public Const CREDIT_RATING_ As Integer = 46
    Public Const CREDIT_RATING_DATE_ As Integer = 47
    Public Const CREDIT_WATCH_ As Integer = 48
    Public Const CREDIT_WATCH_DATE_ As Integer = 49
    Public Const OUTLOOK_ As Integer = 50
    Public Const OUTLOOK_DATE_ As Integer = 51
    Public Const LTR_ As Integer = 52
    Public Const LTR_DATE_ As Integer = 53
    Public Const STR_ As Integer = 54
    Public Const STR_DATE_ As Integer = 55
    Public Const CURRENCY_TO_USD_RATE_ As Integer = 56

    'TIMESERIES MODES

    Public Const TS_MODE_EFA As String = "EFA"
    Public Const TS_MODE_ESA As String = "ESA"
    Public Const TS_MODE_DSNA As String = "DSNA"
    Public Const TS_MODE_DFA As String = "DFA"
    Public Const TS_MODE_DSA As String = "DSA"
    Public Const TS_MODE_QSNA As String = "QSNA"
    Public Const TS_MODE_QSA As String = "QSA"
    Public Const TS_MODE_QFA As String = "QFA"
    Public Const TS_MODE_MSNA As String = "MSNA"
    Public Const TS_MODE_REFA As String = "REFA"
    Public Const TS_MODE_RESA As String = "RESA"
    Public Const TS_MODE_FXH As String = "FXH"
    Public Const TS_MODE_ETB As String = "ETB"
    Public Const TS_MODE_TSA As String = "TSA"
    Public Const TS_MODE_TFA As String = "TFA"
    Public Const TS_MODE_IFA As String = "IFA"

    'Table values
    Public Const TABLE_HORIZONTAL As Integer = 1
    Public Const TABLE_VERTICAL As Integer = 2

    'Constants for call
    Public Const StrYes As String = "<Yes>"
    Public Const StrNo As String = "<No>"
    Public Const StrNoVertical As String = "<MonoVertical>"
    Public Const StrNoHorizontal As String = "<MonoHorizontal>"
    Public Const MarketIndex As String = "Market Index"
    Public Const SectorIndex As String = "Sector Index"
    Public Const DataTypeComment As String = "Data Type"
    Public Const LastPeriodComment As String = "Last Period"
    Public Const StartPeriodComment As String = "Start Period"
    Public Const EndPeriodComment As String = "End Period"
    Public Const FrequencyComment As String = "Frequency"
    Public Const IntervalComment As String = "End of Period"
    Public Const SortAscendingComment As String = "Sort Ascending"
    Public Const PaddingComment As String = "Padding"
    Public Const GenerateHeaderComment As String = "Generate Header"
    Public Const Base100Comment As String = "Base 100"
    Public Const MultiTableComment As String = "Multi Table"
    Public Const LayoutComment As String = "Layout"
    Public Const CurrencyComment As String = "Currency"
    Public Const GenerateChartComment As String = "Generate Chart"
    Public Const BackPaddingComment As String = "Back Padding Days"
    Public Const ConvertGBX2GBPComment As String = "Convert GBX to GBP"
    Public Const AdjustDividendComment As String = "Adjust Dividend"
    ''' <summary>
    ''' Message text for the case where a command needs a selected cell and none is selected.
    ''' </summary>
    Public Const SelectCell As String = "No cell is selected. Please Select one"
    Public Const ApplicationName As String = "EfFull"
    ''' <summary>
    ''' Int32 default of 6 for the timeseries thread setting.
    ''' </summary>
    Public Const DEFAULT_MAX_TSTHREAD As Int32 = 6

    Public Const SEND_TO_LANTETIX As String = "support@vendor.example"


    'Log Files
    Public Const DEBUG_FILE_NAME As String = "FenraLin.log"

    'Registry for plugin
    Public Const REG_EFFULL_SETTING As String = "Setting"
    Public Const REG_EFFULL_LANTETIX As String = "Lantetix_dll"

    'Mode
    Public Const DEBUG_MOD As String = "Debug"

    ''' <summary>
    ''' Help roots end in "/" so a page or query can be appended directly.
    ''' </summary>
    Public Const ROOT_URL_KB As String = "https://help.vendor.example/analytics-platform/latest/"
    Public Const ROOT_URL_HELP As String = "https://help.vendor.example/excel-add-in/latest/"
    Public Const ROOT_URL_ALL_FUNCTIONS As String = "https://help.vendor.example/excel-add-in/latest/?contentKey=110"

    'Link for Help
    Public Const HELP_RELEASE_NOTES As String = "release-notes"
    ''' <summary>
    ''' Ends in "version-" so a version string appended directly completes the page name.
    ''' </summary>
    Public Const HELP_RELEASE_NOTES_DETAILS As String = "release-notes/version-"
    Public Const HELP_LOGIN As String = "https://help.vendor.example/excel-add-in/latest/?contentKey=102"
    Public Const SERVICE_STATUS_URL As String = "https://status.platform.example/"
    Public Const CONNECTED As String = "Connected"
    Public Const NOT_CONNECTED As String = "Not Connected"
    Public Const LOG_NOTIGY_MSG As String = "Authentication in progress ..."


    Public Const CLplaceHolder As String = "Company Name/EfCode/Isin/Ticker ..."


    ''' <summary>
    ''' Not a Const: the value is read from the "root_url" application setting when the module
    ''' initializes and stays fixed for the process, so a change to the configuration file takes
    ''' effect only after a restart. If the key is missing, AppSettings returns Nothing.
    ''' </summary>
    Public ReadOnly ENGINE_ROOT_URL As String = System.Configuration.ConfigurationManager.AppSettings("root_url")

    ''' <summary>
    ''' Portfolio key names. Several keys come in more than one spelling (underscore and space forms
    ''' marked _2, AVG_PRICE in upper case, "Average price" as a label), so a lookup has to try each
    ''' form it should accept.
    ''' </summary>
    Public Const INF_PTF_INSTRUMENT As String = "instrument"
    Public Const INF_PTF_POSITIONS As String = "positions"
    Public Const INF_PTF_CURRENCY As String = "currency"
    Public Const INF_PTF_IS_PORTFOLIO As String = "is_portfolio"
    Public Const INF_PTF_LIST As String = "list"
    Public Const INF_PTF_POST_METHOD As String = "md_save_user_list_request"
    Public Const INF_PTF_REQUEST_DATA As String = "request_data"
    Public Const INF_PTF_REQUEST_DATA_VALUE As String = "Pass through"
    Public Const INF_PTF_VOLUME As String = "volume"
    Public Const INF_PTF_AVG_PRICE As String = "avg_price"
    Public Const INF_PTF_AVG_PRICE_MAJ As String = "AVG_PRICE"
    Public Const INF_PTF_AVERAGE_PRICE As String = "Average price"
    Public Const INF_PTF_INSTRUMENT_CODE As String = "Instrument code"
    Public Const INF_PTF_TICKER As String = "ticker"
    Public Const INF_PTF_ISIN As String = "isin"
    Public Const INF_PTF_MARKET As String = "market"
    Public Const INF_PTF_FEED As String = "feed"
    Public Const INF_PTF_FEEDNUM As String = "feednu"
    Public Const INF_PTF_FEEDID As String = "feedid"
    Public Const INF_PTF_INSTRUMENT_TYPE As String = "instrument_type"
    Public Const INF_PTF_INSTRUMENT_TYPE_2 As String = "instrument type"
    Public Const INF_PTF_NAME As String = "portfolio_name"
    Public Const INF_PTF_HEADER_CURRENCY As String = "portfolio_currency"
    Public Const INF_PTF_HEADER As String = "header"
    Public Const INF_PTF_ROWS As String = "rows"
    Public Const INF_PTF_CASH As String = "cash"
    Public Const INF_PTF_VALUE As String = "value"
    Public Const INF_PTF_OTHER As String = "other"
    Public Const INF_PTF_ITEM_TYPE As String = "item_type"
    Public Const INF_PTF_ITEM_TYPE_2 As String = "item type"
    Public Const INF_PTF_TYPE As String = "type"
    Public Const INF_PTF_DESCRIPTION As String = "description"

    ''' <summary>
    ''' Invariant-culture, case-insensitive comparison shared across the add-in; as a plain Public
    ''' field it can be reassigned, and the new value then applies to every comparison that passes
    ''' it.
    ''' </summary>
    Public IgnoreCase As StringComparison = StringComparison.InvariantCultureIgnoreCase

    ''' <summary>
    ''' ReadOnly field holding the colour used to mark warnings.
    ''' </summary>
    Public ReadOnly WarningColor As Color = Color.RosyBrown
End Module
