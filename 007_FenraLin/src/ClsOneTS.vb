' Abstract base for one time series inside a parent ClsTimeSeries job. It holds the instrument
' code, display name, currency state and a status code, and leaves fetching, point lookup and
' output writing to subclasses. Setting Status to a value from 1 to 4 atomically decrements the
' parent's pending-task counter, and the series that takes it below 1 signals the parent. The
' currency setter and most getters read parent.TSOptions, so parent must be assigned first.
' setHeaderFieldsAndFormatData picks the parent's field loader from the quotes model.
Option Strict Off
Option Explicit On

Imports Lantetix.Excel.Common.IDP
Imports Lantetix.Excel.Common.NewTypes
Imports Lantetix.Excel.Common.Utils

Public MustInherit Class ClsOneTS

    Property Status() As Integer
        Get
            Return _Status
        End Get
        Set(ByVal Value As Integer)
            _Status = Value
            ' Only values 1 to 4 count as finished; anything else is stored without touching the
            ' parent's counter.
            If (_Status > 4 OrElse _Status <= 0) Then Exit Property
            ' The decrement is atomic, so series can finish in any order on any thread; with
            ' NumberOftasks at 3, the third finishing series brings it to 0 and calls SetSignal.
            If Threading.Interlocked.Decrement(parent.NumberOftasks) < 1 Then parent.SetSignal()
        End Set
    End Property

    'Company string to retrieve Data
    Public TSName As String

    'field to know if the Time Serie uses 1/100 notation
    Public CentsAdjust As Boolean

    'Market Currency
    Public MarketCurrency As String


    Public Property OriginalTSCurrency() As String
        Get
            Return _TSCurrency
        End Get

        Set(ByVal Value As String)

            ' A blank value, or any value containing "-1", is stored as an empty string, and that
            ' empty string is also copied into MarketCurrency.
            If (String.IsNullOrWhiteSpace(Value)) Then
                _TSCurrency = ""
            ElseIf Value.Contains("-1") Then
                _TSCurrency = ""
            Else
                _TSCurrency = Value
            End If

            MarketCurrency = _TSCurrency
            ' CentsAdjust is cleared on every set and recomputed only in this branch; when the
            ' branch is skipped, ConvertCurrency keeps whatever it held before.
            CentsAdjust = False
            If parent.TSOptions.ConvertCentsToDevise Or TSOptions.CurrencyToDisplay <> "LOCAL" Then
                ConvertCurrency = _TSCurrency
                CentsAdjust = ClsCurrency.IsCentsAdjustmentCurrency(ConvertCurrency)
            End If

        End Set
    End Property

    Public ReadOnly Property TSOutputCurrency() As String

        Get

            ' Priority: an explicit display currency other than LOCAL or LOCINF wins, then
            ' ConvertCurrency when cents conversion is on, then the raw currency.
            If (TSOptions.CurrencyToDisplay <> "LOCAL" AndAlso TSOptions.CurrencyToDisplay <> "LOCINF") Then Return TSOptions.CurrencyToDisplay

            If (parent.TSOptions.ConvertCentsToDevise) Then Return ConvertCurrency
            Return _TSCurrency
        End Get

    End Property
    ''' <summary>
    ''' is updated with TSCurrency when properties OriginalTSCurrency was called
    ''' </summary>
    ''' <remarks>
    ''' TSCurrency is the unmodified currency that has been returned from STK
    ''' </remarks>
    Private _TSCurrency As String
    Private ConvertCurrency As String


    Protected ReadOnly Property TSOptions() As ClsTSOPtion
        Get
            Return parent.TSOptions
        End Get

    End Property

    Protected ReadOnly Property Divider() As String
        Get
            ' Output fields are joined with the parent job's list separator.
            Return parent.MyJob.OutputListSeparator
        End Get
    End Property

    Public Property Code() As String
        Get
            ' When the code came in as a galsato code and conversion is off, the original galsato text is
            ' shown instead of the converted instrument code.
            If Not UserProfile.ConvertGalsatoCode AndAlso Not String.IsNullOrWhiteSpace(InstrumentCode.galsato_key) Then Return InstrumentCode.galsato_key
            Return InstrumentCode.ToString
        End Get
        Set(value As String)
            Dim transformeredValue As String

            ' A galsato code is converted before the instrument is built, and its original text is
            ' kept in galsato_key so the getter can show it again.
            Dim isGalsato As Boolean = Common.Business.IDPUtils.IsGalsatoCode(value)

            If isGalsato Then
                transformeredValue = convertGalsatoCodeToInstrumentCodeS(value)
            Else
                transformeredValue = value
            End If

            InstrumentCode = New Common.IDP.LantetixInstrument(transformeredValue)

            If Not InstrumentCode.isValid Then
                ' An invalid code marks the series finished (status 4), which decrements the
                ' parent's counter, and galsato_key is left unset.
                Status = 4
                Exit Property
            End If

            If isGalsato Then
                ' restore original value when corrected from server
                InstrumentCode.galsato_key = value
            End If


        End Set
    End Property

    Public Function GetOutputCurrency() As String
        ' Unlike TSOutputCurrency, in LOCAL or LOCINF mode this returns ConvertCurrency only when
        ' CentsAdjust was set for the currency.
        If TSOptions.CurrencyToDisplay = "LOCAL" Or TSOptions.CurrencyToDisplay = "LOCINF" Then
            If CentsAdjust Then
                Return ConvertCurrency
            Else
                Return OriginalTSCurrency
            End If
        Else
            Return TSOptions.CurrencyToDisplay
        End If
    End Function

    Public Function GetConversionCurrencyLabel() As String
        If TSOptions.CurrencyToDisplay = "LOCAL" Or TSOptions.CurrencyToDisplay = "LOCINF" Then
            Return OriginalTSCurrency
        Else
            ' For example, an original currency of USD shown in EUR gives "USD to EUR".
            Return OriginalTSCurrency + " to " + TSOptions.CurrencyToDisplay
        End If
    End Function

    Protected Function ConvertDate(ByVal objDate As Object) As Object
        Return parent.MyJob.ConvertDate(objDate)
    End Function

    ''' <summary>
    ''' Fills in bounds for a For j = start To limit Step jStep loop; with indexLimit 9 this gives 0
    ''' to 9 step 1 when ascending, or 9 to 0 step -1 otherwise.
    ''' </summary>
    Protected Sub SetOrderIteration(ByRef start As Integer, ByRef limit As Integer, ByRef jStep As Integer, indexLimit As Integer)
        If (TSOptions.QuotesSortAscending) Then
            start = 0
            limit = indexLimit
            jStep = 1
        Else
            start = indexLimit
            limit = 0
            jStep = -1
        End If
    End Sub
    Sub setHeaderFieldsAndFormatData()

        ' These models and intraday data return before QuotesMultiTable is changed, so their
        ' layout is left as it was.
        If TSOptions.QuotesModel = "QSA" Then parent.loadQSAFields(Me) : Exit Sub
        If TSOptions.QuotesModel = "QFA" Then parent.loadQFAFields(Me) : Exit Sub
        If TSOptions.QuotesModel = "QSNA" Then parent.loadQSNAFields(Me) : Exit Sub
        If TSOptions.QuotesModel = "MSNA" Then parent.loadMSNAFields(Me) : Exit Sub
        If TSOptions.QuotesModel = "ETB" Then parent.loadETBFields(Me) : Exit Sub

        If TSOptions.DataType = DataTypeEnum.QuotesIntraday Then parent.LoadIntradayFields(Me) : Exit Sub

        If TSOptions.QuotesModel = "FXH" Then Throw New ClsSydatixException(False, "Invalid TS Mode")
        ' Every later model runs in vertical layout, because IsVertical tests for 2; an unknown
        ' model still gets this value before the exception below.
        TSOptions.QuotesMultiTable = 2

        If TSOptions.QuotesModel = "DSA" Then parent.loadDSA_DSAFields(Me) : Exit Sub
        If TSOptions.QuotesModel = "DSNA" Then parent.loadDSA_DSNAFields(Me) : Exit Sub
        If TSOptions.QuotesModel = "DFA" Then parent.loadDFAFields(Me) : Exit Sub
        If TSOptions.QuotesModel = "ESA" Then parent.loadESAFields(Me) : Exit Sub
        If TSOptions.QuotesModel = "TSA" Then parent.loadTSAFields(Me) : Exit Sub
        If TSOptions.QuotesModel = "TFA" Then parent.loadTFAFields(Me) : Exit Sub
        ' RESA reuses the ESA loader.
        If TSOptions.QuotesModel = "RESA" Then parent.loadESAFields(Me) : Exit Sub
        If TSOptions.QuotesModel = "EFA" Then parent.loadEFAFields(Me) : Exit Sub
        If TSOptions.QuotesModel = "REFA" Then parent.loadREFAFields(Me) : Exit Sub

        Throw New ClsSydatixException(False, "Invalid TS Mode")

    End Sub


    Public Function GetHeader(Optional currencyToDisplay As String = Nothing) As String
        ' TsDisplayName 2 returns the name only, 3 returns "Name (Code)", and any other value
        ' returns the code; the name is used only when it is non-blank and differs from Code,
        ' ignoring case.
        If TSOptions.TsDisplayName <> 1 AndAlso Not String.IsNullOrWhiteSpace(TSName) AndAlso Not TSName.Equals(Code, Mod_Constants.IgnoreCase) Then
            If TSOptions.TsDisplayName = 2 Then Return TSName
            If TSOptions.TsDisplayName = 3 Then Return TSName & " (" & Code & ")"
            Return Code
        End If
        ' The currency suffix is added only when the name rule did not return and Code is itself a
        ' valid currency code; for example, "EUR" with "USD" gives "EUR/USD".
        If currencyToDisplay.IsNotNothing AndAlso Not currencyToDisplay.IsEmpty() AndAlso ModServerTables.IsValidCurrencyCode(Code) Then
            Return Code & "/" & currencyToDisplay
        End If
        Return Code
    End Function


    Protected Function IgnoreFullDataFields(ByVal days As Integer) As Boolean
        ' True only for a positive day count with daily frequency, with or without weekends.
        If days <= 0 Then Return False
        Return TSOptions.Frequency = FrequencyEnum.Daily OrElse TSOptions.Frequency = FrequencyEnum.DailyWithoutWeekend
    End Function

    Protected Function IsVertical() As Boolean
        Return TSOptions.QuotesMultiTable = 2
    End Function


    Protected ReadOnly Property TsMode() As String
        Get
            Return TSOptions.QuotesModel
        End Get
    End Property

    Protected ReadOnly Property DefValue() As String
        Get
            Return TSOptions.DefaultValue
        End Get
    End Property

    Public Enum tsFormat
        tsfmtLast = 0
        tsfmtOHLCV = 1
    End Enum

    Public MustOverride Function getPoint(ByVal thisDate As Date, ByVal MaxDaysBackPadding As Integer,
                                          ByVal fmt As tsFormat) As Object
    Public MustOverride Sub GetServerData()
    Public MustOverride Function GetFirtResultDate() As Date


    Public TSmy1Title() As String
    Public TSmy1Format() As String

    Public MustOverride Sub formatAndAdjustColumns(ByRef ColumnType() As String)
    Public MustOverride Sub WriteVerticalTs(outpufFileName As String)

    ''' <summary>
    ''' Writing this public field directly skips the property, so the parent's counter is not
    ''' decremented.
    ''' </summary>
    Public _Status As Integer
    Public IsDataComError As Boolean
    Public SerieType As Integer
    ''' <summary>
    ''' Must be set before Status, the currency properties or TSOptions are used, because they all
    ''' go through it.
    ''' </summary>
    Public parent As ClsTimeSeries
    Protected InstrumentCode As Common.IDP.LantetixInstrument
    Public TsIsin As String

    Public DataTable As Array

    Friend MustOverride Function GetHorizontalLine(dtLine As Date, Optional myTsCode As String = Nothing) As String

End Class
