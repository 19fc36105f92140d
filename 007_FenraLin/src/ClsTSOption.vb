' Holds the settings of one time-series request (data model, frequency, date window, display and
' layout flags) and converts them to and from a keyed option text. SetGeneralOption parses that
' text into the fields, checks the model against a fixed set of codes and derives the start date
' through CalculateMinDate. GetOptionString writes the fields back using the same keys, and
' OutputWrite puts a job header plus that text into the job's output file. Four display settings
' persist between sessions as JSON through SaveOptions and RecoverLastOptions. Setting QuotesModel
' derives DataType, and the frequency setters keep the enum and its one-letter code in step, so
' callers should assign through the properties rather than the backing fields.
Imports System.IO
Imports System.Text
Imports Lantetix.Excel.Common.Business
Imports Newtonsoft.Json

Public Class ClsTSOPtion
    ''' <summary>
    ''' Name of the JSON file in the settings folder; SaveOptions writes it and RecoverLastOptions
    ''' reads it.
    ''' </summary>
    Private Const OptionsFileName As String = "TSOptions.json"
    ''' <summary>
    ''' Backing field for QuotesModel. It is stored trimmed but not upper-cased, so the exact-match
    ''' checks elsewhere see the case the caller supplied.
    ''' </summary>
    Private StrModel As String

    Public QuotesLast As Boolean
    Public QuotesAll As Boolean
    ''' <summary>
    ''' Holds either a Date or raw text such as "today" or "yesterday". MaxDate resolves either form
    ''' on each read, and GetOptionString writes a Date in ISO form and text as it stands.
    ''' </summary>
    Public QuotesMaxDate As Object

    ''' <summary>
    ''' Unit of a relative window: D, W, M or Y, or A for the whole history. SetGeneralOption sets
    ''' it from the last character of the Last Period value.
    ''' </summary>
    Public QuotesLastPeriod As String

    ''' <summary>
    ''' Number of QuotesLastPeriod units in the window. It falls back to 1 when the numeric prefix
    ''' cannot be converted.
    ''' </summary>
    Public QuotesLastPeriodN As Integer
    Public QuotesSortAscending As Boolean
    Public QuotesPadding As Boolean
    Public QuotesGenChart As Boolean
    Public QuotesGenHeader As Boolean
    Public QuotesBase100 As Boolean

    ''' <summary>
    ''' Value 1 means a horizontal layout and 2 a vertical one. GetOptionString writes Multi Table
    ''' and Layout entries only for these two values.
    ''' </summary>
    Public QuotesMultiTable As Integer
    Public DefaultValue As String
    ''' <summary>
    ''' Cannot go below zero after SetGeneralOption, which raises negative input to 0.
    ''' </summary>
    Public MaxDaysBackPadding As Integer

    Public ConvertCentsToDevise As Boolean
    Public TsDisplay As Integer
    Public TSListActivated As Boolean
    Public TSListPeerGroup As String
    Public TSListIndex As String
    Private _CurrencyToDisplay As String

    Public TsDisplayName As Integer
    Public IsEndOfPeriod As Boolean

    Private _MinDate As Date

    Friend IntradayRange As ModEnumHelper.RangeIntradayEnum
    Friend IntradayInterval As ModEnumHelper.IntervalIntradayEnum
    ''' <summary>
    ''' Derived from the model code by SetDataType each time QuotesModel is set.
    ''' </summary>
    Friend DataType As ModEnumHelper.DataTypeEnum

    Public LastIntraday As Boolean

    Public isDividendAdj As Boolean

    ''' <summary>
    ''' The one-letter code (D, E, W, M, Q, Y) that matches _Frenquency. Each of the two frequency
    ''' setters updates both fields.
    ''' </summary>
    Private frequencyValue As String
    Private _Frenquency As ModEnumHelper.FrequencyEnum

    Private Shared ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger("ClsTSOPtion")

    ''' <summary>
    ''' Model codes SetGeneralOption accepts. The default HashSet comparer is case-sensitive, so
    ''' "qsa" is rejected while "QSA" is accepted.
    ''' </summary>
    Private Shared ReadOnly TSModeHashSet As HashSet(Of String) = New HashSet(Of String)(New String() {"EFA", "ESA", "DSNA",
                                        "DFA", "DSA", "QSNA",
                                        "QSA", "QFA", "MSNA", "REFA", "RESA",
                                        "FXH", "ETB", "TSA", "TFA", "IFA"})

    Public Sub New()
        StrModel = ""
        QuotesLast = True
        QuotesAll = False
        QuotesMaxDate = Nothing
        QuotesMinDate = Date.MinValue
        QuotesLastPeriod = ""
        QuotesLastPeriodN = 0
        ' This assignment goes through the Frequency setter, which sets QuotesPadding to True for
        ' Daily. The False assigned on the line below must come after it to keep padding off by
        ' default.
        Frequency = ModEnumHelper.FrequencyEnum.Daily
        QuotesSortAscending = False
        QuotesPadding = False
        QuotesGenChart = False
        QuotesGenHeader = False
        QuotesBase100 = False
        QuotesMultiTable = 1
        DefaultValue = "#NA"
        MaxDaysBackPadding = 10
        ConvertCentsToDevise = True
        TsDisplay = 1
        TsDisplayName = 2
        TSListActivated = False
        TSListPeerGroup = ""
        TSListIndex = ""
        IsEndOfPeriod = True
        _CurrencyToDisplay = "LOCAL"
        IntradayRange = ModEnumHelper.RangeIntradayEnum.Today
        IntradayInterval = ModEnumHelper.IntervalIntradayEnum.OneHour
        isDividendAdj = False
        LastIntraday = False
    End Sub

    Public Property QuotesModel As String
        Get
            Return StrModel
        End Get
        Set(value As String)
            ' Trims the value, then derives DataType from it. An empty or blank model leaves
            ' DataType as it was.
            StrModel = value.Trim
            SetDataType()
        End Set
    End Property

    Public Property QuotesFreq As String
        Get
            Return frequencyValue
        End Get
        Set(value As String)
            frequencyValue = value

            ' "E" selects daily data that includes weekends. "D" and any unknown letter select
            ' daily data without weekends. Unknown text is still stored as it came in: "X" stays
            ' in frequencyValue while the enum becomes DailyWithoutWeekend. This setter does not
            ' change QuotesPadding.
            Select Case frequencyValue
                Case "W"
                    _Frenquency = ModEnumHelper.FrequencyEnum.Weekly
                Case "E"
                    _Frenquency = ModEnumHelper.FrequencyEnum.Daily
                Case "M"
                    _Frenquency = ModEnumHelper.FrequencyEnum.Monthly
                Case "Q"
                    _Frenquency = ModEnumHelper.FrequencyEnum.Quarterly
                Case "Y"
                    _Frenquency = ModEnumHelper.FrequencyEnum.Annually
                Case "D"
                    _Frenquency = ModEnumHelper.FrequencyEnum.DailyWithoutWeekend
                Case Else
                    _Frenquency = ModEnumHelper.FrequencyEnum.DailyWithoutWeekend
            End Select
        End Set
    End Property

    Friend Property Frequency As ModEnumHelper.FrequencyEnum
        Get
            Return _Frenquency
        End Get
        Set(value As ModEnumHelper.FrequencyEnum)
            ' Assigning the enum rewrites the letter code. Choosing Daily also turns QuotesPadding
            ' on. An enum value not listed here leaves frequencyValue unchanged.
            _Frenquency = value
            ' si on a D, il n affiche pas le weekend, si on a E, il affiche le weekend mais met la valeur du vendredi pour samedi et dimanche

            Select Case _Frenquency
                Case ModEnumHelper.FrequencyEnum.DailyWithoutWeekend
                    frequencyValue = "D" 'il n affiche pas le weekend, et met la derniere valeur, ex vendredi sur samedi et dimanche
                Case ModEnumHelper.FrequencyEnum.Daily
                    frequencyValue = "E"
                    QuotesPadding = True 'necessities by IF-164430
                Case ModEnumHelper.FrequencyEnum.Weekly
                    frequencyValue = "W"
                Case ModEnumHelper.FrequencyEnum.Monthly
                    frequencyValue = "M"
                Case ModEnumHelper.FrequencyEnum.Quarterly
                    frequencyValue = "Q"
                Case ModEnumHelper.FrequencyEnum.Annually
                    frequencyValue = "Y"
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Recomputed on every read from QuotesMaxDate. With "today" the result carries the current
    ''' time of day, not midnight.
    ''' </summary>
    Public ReadOnly Property MaxDate As Date
        Get
            MaxDate = ConvertTodate(CStr(QuotesMaxDate))
        End Get
    End Property

    Public Property QuotesMinDate As Date
        Get
            Return _MinDate
        End Get
        Set(value As Date)
            ' Drops the time part so that later date comparisons work on whole days.
            _MinDate = value.Date
        End Set
    End Property

    Public Property CurrencyToDisplay As String
        Get
            Return _CurrencyToDisplay
        End Get
        Set(value As String)
            ' Upper-cases the value, then accepts LOCAL, LOCINF or a code that ModServerTables
            ' validates. Anything else falls back to LOCAL instead of raising an error.
            value = UCase(value)
            If "LOCAL".Equals(value) OrElse "LOCINF".Equals(value) OrElse ModServerTables.IsValidCurrencyCode(value) Then
                _CurrencyToDisplay = value
            Else
                _CurrencyToDisplay = "LOCAL"
            End If
        End Set
    End Property

    ''' <summary>
    ''' Persists only the currency, sort order, default value and display-name mode. The file is
    ''' overwritten, not appended to, and any failure is only logged.
    ''' </summary>
    Public Sub SaveOptions()
        Try
            Dim optionToSave As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
            optionToSave("CurrencyToDisplay") = CurrencyToDisplay
            optionToSave("QuotesSortAscending") = QuotesSortAscending
            optionToSave("DefaultValue") = DefaultValue
            optionToSave("TsDisplayName") = TsDisplayName
            Dim aJson = JsonConvert.SerializeObject(optionToSave)
            Dim myFilePath As String = Path.Combine(AppFolder.getFolder(AppFolder.folderTags.settings), OptionsFileName)
            My.Computer.FileSystem.WriteAllText(myFilePath, aJson, False)
        Catch ex As Exception
            Log.Warn("It was not possible to save options", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing when the file is absent. A missing key or a bad value throws inside the Try.
    ''' The fields assigned before that point keep their new values, and the rest keep their current
    ''' ones. The currency goes through its property and is validated again.
    ''' </summary>
    Public Sub RecoverLastOptions()
        Try
            Dim myFilePath As String = Path.Combine(AppFolder.getFolder(AppFolder.folderTags.settings), OptionsFileName)
            If Not My.Computer.FileSystem.FileExists(myFilePath) Then Exit Sub

            Dim aJson As String = My.Computer.FileSystem.ReadAllText(myFilePath)
            Dim savedOptions As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(aJson)
            CurrencyToDisplay = CType(savedOptions("CurrencyToDisplay"), String)
            QuotesSortAscending = CType(savedOptions("QuotesSortAscending"), Boolean)
            DefaultValue = CType(savedOptions("DefaultValue"), String)
            TsDisplayName = CType(savedOptions("TsDisplayName"), Integer)
        Catch ex As Exception
            Log.Warn("It was not possible to recover my saved options", ex)
        End Try
    End Sub

    ''' <summary>
    ''' "ETB" is tested before the first-letter rule because its leading E would otherwise map to
    ''' estimates. The first letter is upper-cased, so "qsa" still gives QuotesDaily, but the ETB
    ''' test itself is case-sensitive.
    ''' </summary>
    Private Sub SetDataType()
        If String.IsNullOrWhiteSpace(StrModel) Then Exit Sub

        If "ETB".Equals(StrModel) Then
            DataType = ModEnumHelper.DataTypeEnum.ETA
        Else

            Dim vChar As String = StrModel.Chars(0).ToString.ToUpper

            If "Q".Equals(vChar) Then
                DataType = ModEnumHelper.DataTypeEnum.QuotesDaily
            ElseIf "M".Equals(vChar) Then
                DataType = ModEnumHelper.DataTypeEnum.MarketCapitalisation
            ElseIf "D".Equals(vChar) Then
                DataType = ModEnumHelper.DataTypeEnum.Dividend
            ElseIf "E".Equals(vChar) Then
                DataType = ModEnumHelper.DataTypeEnum.EstimatesSNP
            ElseIf "T".Equals(vChar) Then
                DataType = ModEnumHelper.DataTypeEnum.TargetPrice
            ElseIf "I".Equals(vChar) Then
                DataType = ModEnumHelper.DataTypeEnum.QuotesIntraday
            Else
                DataType = ModEnumHelper.DataTypeEnum.None
            End If
        End If
    End Sub

    ''' <summary>
    ''' True only for the exact upper-case codes QSA, QFA and QSNA. QuotesModel is trimmed but not
    ''' upper-cased, so "qsa" returns False.
    ''' </summary>
    Public ReadOnly Property IsQuoteRequest As Boolean
        Get
            If "QSA".Equals(QuotesModel) OrElse "QFA".Equals(QuotesModel) OrElse "QSNA".Equals(QuotesModel) Then
                IsQuoteRequest = True
            Else
                IsQuoteRequest = False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Keywords are matched without regard to case. "today" returns the current moment and
    ''' "yesterday" returns midnight of the previous day. Other text is converted with the current
    ''' culture's date rules, and a parsed year before 1900 is replaced by yesterday.
    ''' </summary>
    Private Function ConvertTodate(input As String) As Date
        ConvertTodate = Date.Today
        If input.ToLower.Equals("today") Then
            ConvertTodate = Date.Now
        ElseIf input.ToLower.Equals("yesterday") Then
            ConvertTodate = Date.Today.AddDays(-1)
        ElseIf input.ToLower.Equals("cys") Then
            ' Gives the day before 1 January of this year, which is the last day of the previous
            ' year.
            ConvertTodate = DateSerial(Date.Today.Year, 1, 1)
            ConvertTodate = ConvertTodate.AddDays(-1)
        ElseIf input.ToLower.Equals("cms") Then
            ' The first of the current month minus one day is the last day of the previous month.
            ConvertTodate = DateSerial(Date.Today.Year, Date.Today.Month, 1)
            ConvertTodate = ConvertTodate.AddDays(-1)
        ElseIf input.ToLower.Equals("cws") Then
            ' The search starts from yesterday. On a Friday the result is the Friday of the
            ' previous week, and on a Saturday it is the day before.
            ConvertTodate = GetLastFriday(Date.Today.AddDays(-1))
        Else
            ConvertTodate = CType(input, Date)
            If ConvertTodate.Year < 1900 Then
                ConvertTodate = Date.Today.AddDays(-1)
            End If
        End If

    End Function

    ' Retourne la date du dernier vendredi d'une semaine
    Private Function GetLastFriday(myDay As Date) As Date
        ' Steps back one day at a time. At most six steps are needed, and a date that is already a
        ' Friday is returned unchanged.
        While myDay.DayOfWeek <> DayOfWeek.Friday
            myDay = myDay.AddDays(-1)
        End While
        Return myDay
    End Function


    ''' <summary>
    ''' Reads every option from the keyed text. The model must be parsed first because it decides
    ''' the non-adjusted clamp. Frequency and End of Period must be set before CalculateMinDate
    ''' runs, because GetLastDatePoint uses both.
    ''' </summary>
    Public Sub SetGeneralOption(OptionString As String)
        Dim strTemp As String
        Dim nbrFound As Integer
        Dim boolTemp As Boolean

        ' Resets these values so that settings from an earlier call do not carry over when keys
        ' are absent.
        DefaultValue = "#NA"
        QuotesMultiTable = 1 'Vertical et #NA par default.
        MaxDaysBackPadding = 10

        'Type des donnees.
        strTemp = getCommentString(OptionString, "Data Type", True)

        ' Throws for any code outside TSModeHashSet, so nothing after this point runs for an
        ' unknown model.
        If Not TSModeHashSet.Contains(strTemp) Then Throw New ClsSydatixException(False, "Invalid TS request.")
        ' FXH is accepted and then stored as QSA.
        If "FXH".Equals(strTemp) Then strTemp = "QSA"
        QuotesModel = strTemp

        strTemp = getCommentString(OptionString, "Frequency", False)
        Try
            ' If the description lookup throws, the fallback below accepts the six known words.
            ' Any other word becomes "Daily", and its first letter is used as the code.
            Frequency = GetFrequencyFromComment(strTemp)
        Catch ex As Exception
            Log.Warn("Could not retrive Frequency from Comment", ex)
            strTemp = strTemp.ToUpper
            If Not (strTemp = "DAILY" _
                OrElse strTemp = "WEEKLY" _
                OrElse strTemp = "MONTHLY" _
                OrElse strTemp = "QUARTERLY" _
                OrElse strTemp = "ANNUAL" _
                OrElse strTemp = "DAILY_WE") Then strTemp = "Daily"

            If strTemp = "DAILY_WE" Then
                QuotesFreq = "E"
            Else
                QuotesFreq = Left(strTemp, 1)
                ' ANNUAL gives "A", which the QuotesFreq setter first maps to DailyWithoutWeekend.
                ' Assigning "Y" then corrects the value to Annually.
                If QuotesFreq = "A" Then QuotesFreq = "Y"
            End If
        End Try

        Try
            strTemp = getCommentString(OptionString, "End of Period", False)
            ' Boolean.TryParse writes False when the text does not parse, so a missing or bad
            ' value ends as False. The True default applies only if reading the comment throws.
            Boolean.TryParse(strTemp, IsEndOfPeriod)
        Catch ex As Exception
            IsEndOfPeriod = True
            Log.Warn("Is was not possible to recover End of Period", ex)
        End Try

        Try
            strTemp = getCommentString(OptionString, "Adjust Dividend", False)
            ' An unparsable value leaves isDividendAdj False through TryParse.
            Boolean.TryParse(strTemp, isDividendAdj)
        Catch ex As Exception
            isDividendAdj = False
            Log.Warn("Is was not possible to recover Adjust Dividend", ex)
        End Try

        Try
            strTemp = getCommentString(OptionString, "IntradayRange", True)
            ' Enum.Parse accepts either a member name or a number, and GetOptionString writes
            ' numbers. A failure on either key resets both intraday settings to their defaults.
            IntradayRange = CType([Enum].Parse(GetType(ModEnumHelper.RangeIntradayEnum), strTemp), ModEnumHelper.RangeIntradayEnum)

            strTemp = getCommentString(OptionString, "IntradayInterval", True)
            IntradayInterval = CType([Enum].Parse(GetType(ModEnumHelper.IntervalIntradayEnum), strTemp), ModEnumHelper.IntervalIntradayEnum)

        Catch ex As Exception
            Log.Warn("Could not retrive Intraday options from comment", ex)
            IntradayRange = ModEnumHelper.RangeIntradayEnum.Today
            IntradayInterval = ModEnumHelper.IntervalIntradayEnum.OneHour
        End Try

        boolTemp = False
        ' boolTemp marks non-adjusted models. CalculateMinDate then raises their start to no
        ' earlier than 2001.
        If "MSNA".Equals(QuotesModel) OrElse "QSNA".Equals(QuotesModel) OrElse "DNA".Equals(QuotesModel) OrElse "DSNA".Equals(QuotesModel) Then
            boolTemp = True
        End If

        'Periode.
        nbrFound = InStr(OptionString, "Last Period")
        ' InStr is 1-based and returns 0 when the key is absent. A relative window therefore takes
        ' precedence over Start Period and End Period.
        If nbrFound > 0 Then
            QuotesLast = True
            ' The end of a relative window is fixed as a Date for yesterday, not as the keyword
            ' text.
            QuotesMaxDate = Today.AddDays(-1)
            strTemp = UCase(getCommentString(OptionString, "Last Period", True))
            ' The last character is the unit. "3M" gives unit M with a count of 3. "ALL" ends in
            ' L, which is not a unit, so the whole history is requested.
            Dim strTemp2 As String = UCase(Mid(strTemp, Len(strTemp)))
            If strTemp2 <> "D" And strTemp2 <> "W" And strTemp2 <> "M" And strTemp2 <> "Y" Then
                QuotesLastPeriod = "A"
                QuotesLast = False
                QuotesAll = True
            Else
                QuotesLastPeriod = UCase(strTemp2)
                ' Everything before the unit is the count. "M" alone leaves an empty prefix, CInt
                ' fails, and the count becomes 1.
                strTemp2 = Left(strTemp, Len(strTemp) - 1)
                Try
                    QuotesLastPeriodN = CInt(strTemp2)
                Catch ex As Exception
                    Log.Warn(ex.Message, ex)
                    QuotesLastPeriodN = 1
                End Try
            End If
            ' manual is False, so the start date is computed back from the end date using the unit
            ' and the count.
            Call CalculateMinDate(boolTemp, False)
        Else
            QuotesLast = False

            strTemp = getCommentString(OptionString, "End Period", True)
            Try
                ' The keywords are kept as text so that MaxDate resolves them again at each read.
                ' LastIntraday is set only for "today".
                If strTemp.ToString.ToLower.Equals("today") Or strTemp.ToString.ToLower.Equals("yesterday") Then
                    QuotesMaxDate = strTemp
                    LastIntraday = QuotesMaxDate.ToString.ToLower.Equals("today")
                Else
                    ' The value is read as yyyyMMdd first. If that fails, it is read as dd?MM?yyyy
                    ' from fixed positions, and any separator character is ignored.
                    QuotesMaxDate = DateSerial(CInt(Left(strTemp, 4)), CInt(Mid(strTemp, 5, 2)), CInt(Mid(strTemp, 7, 2)))
                End If
            Catch ex As Exception
                Log.Warn("End Period: " & strTemp, ex)
                Try
                    QuotesMaxDate = DateSerial(CInt(Right(strTemp, 4)), CInt(Mid(strTemp, 4, 2)), CInt(Left(strTemp, 2)))
                Catch exx As Exception
                    Log.Warn("End Period", exx)
                    ' Anything else is kept as raw text and later resolved by ConvertTodate, which
                    ' also knows cys, cms and cws.
                    QuotesMaxDate = strTemp
                End Try
            End Try

            ' Only the yyyyMMdd form is read here. When parsing fails, QuotesMinDate becomes
            ' Nothing, which for a Date is Date.MinValue, and CalculateMinDate is skipped.
            strTemp = getCommentString(OptionString, "Start Period", True)
            Try
                QuotesMinDate = DateSerial(CInt(Left(strTemp, 4)), CInt(Mid(strTemp, 5, 2)), CInt(Mid(strTemp, 7, 2)))
                ' manual is True, so the parsed start is kept unless it falls on or before the
                ' last data point, in which case alignment and clamping apply.
                Call CalculateMinDate(boolTemp, True)
            Catch ex As Exception
                Log.Warn("Start Period: " & strTemp, ex)
                QuotesMinDate = Nothing
            End Try
        End If

        'Default Value.
        DefaultValue = getCommentString(OptionString, "Default Value", False)

        'Sort Ascending.
        QuotesSortAscending = ModCommon.GetCommentBoolean(OptionString, "Sort Ascending", False)

        'Padding.
        QuotesPadding = GetCommentBoolean(OptionString, "Padding", False)

        'Generate Chart.
        QuotesGenChart = ModCommon.GetCommentBoolean(OptionString, "Generate Chart", False)

        'Generate Header.
        QuotesGenHeader = ModCommon.GetCommentBoolean(OptionString, "Generate Header", True)

        'Value Base 100.
        QuotesBase100 = ModCommon.GetCommentBoolean(OptionString, "Base 100", False)

        'Convert GBX --> GBP.
        ConvertCentsToDevise = ModCommon.GetCommentBoolean(OptionString, "Convert GBX to GBP", False)

        'Display TS Values
        getCommentInterger(OptionString, "Ts Display", TsDisplay)

        'Display TS Values
        getCommentInterger(OptionString, "Ts Display Name", TsDisplayName)

        'Currency to Display
        CurrencyToDisplay = getCommentString(OptionString, "Currency", True)

        'Multi-Table.
        strTemp = getCommentString(OptionString, "Multi Table", True)
        ' YES leaves the current value, the horizontal forms give 1 and the vertical forms give 2.
        ' Any other text leaves the value unchanged. Layout is read next and overrides this result
        ' when present.
        If strTemp = "YES" Then
            'Dans CExcelTS, il multi table ne change plus QuotesMultiTable
            QuotesMultiTable = QuotesMultiTable
        ElseIf strTemp = "<No>" OrElse strTemp = "NOHORIZONTAL" OrElse strTemp = "MONOHORIZONTAL" OrElse strTemp = "HORIZONTAL" Then
            QuotesMultiTable = 1
        ElseIf strTemp = "NOVERTICAL" OrElse strTemp = "MONOVERTICAL" OrElse strTemp = "VERTICAL" Then
            QuotesMultiTable = 2
        End If

        'Layout
        strTemp = getCommentString(OptionString, "Layout", True)
        ' Layout is applied after Multi Table, so a Layout entry decides the final value whenever
        ' both keys are present.
        If strTemp = "YES" Then
            'Dans CExcelTS, le layout ne change plus QuotesMultiTable
            QuotesMultiTable = QuotesMultiTable
        ElseIf strTemp = "<No>" OrElse strTemp = "HORIZONTAL" Then
            QuotesMultiTable = 1
        ElseIf strTemp = "VERTICAL" Then
            QuotesMultiTable = 2
        End If

        'Back Padding Days.
        getCommentInterger(OptionString, "Back Padding Days", MaxDaysBackPadding)

        ' Negative back-padding is raised to 0, so later code never gets a negative day count.
        If MaxDaysBackPadding < 0 Then MaxDaysBackPadding = 0
    End Sub

    ''' <summary>
    ''' Writes the same keys that SetGeneralOption reads, so the output can be parsed again. A
    ''' relative window is written as count plus unit, for example 3 and "M" become "3M". The whole
    ''' history is written as "A", which parses back to the whole history because A is not a unit.
    ''' </summary>
    Public Function GetOptionString() As String
        Dim lString As New StringBuilder

        ' A fixed title line comes before the keyed entries.
        lString.Append("Lantetix Analytics Time Series" & vbCrLf)
        'Datatype.
        lString.Append("Data Type" & GetStringDataType())
        'Periode.
        If QuotesLast Then
            lString.Append(SetCommentString("Last Period", QuotesLastPeriodN & QuotesLastPeriod))
        Else
            If QuotesAll Then
                lString.Append(SetCommentString("Last Period", QuotesLastPeriod))
            Else
                lString.Append(SetCommentString("Start Period", FromDate2ISO(QuotesMinDate)))
                ' QuotesMaxDate may hold keyword text instead of a Date, and that text is written
                ' as it stands.
                If TypeOf QuotesMaxDate Is Date Then
                    lString.Append(SetCommentString("End Period", FromDate2ISO(QuotesMaxDate)))
                Else
                    lString.Append(SetCommentString("End Period", CStr(QuotesMaxDate)))
                End If
            End If
        End If
        lString.Append(SetCommentString("Ts Display", CStr(TsDisplay)))
        lString.Append(SetCommentString("Ts Display Name", CStr(TsDisplayName)))

        lString.Append(SetCommentString("Frequency", GetFrequencyToComment()))
        lString.Append(SetCommentString("End of Period", CStr(IsEndOfPeriod)))
        lString.Append(SetCommentString("Adjust Dividend", CStr(isDividendAdj)))
        ' Enums are written as numbers, and Enum.Parse in SetGeneralOption accepts numbers on the
        ' way back.
        lString.Append(SetCommentString("IntradayRange", CStr(CInt(IntradayRange))))
        lString.Append(SetCommentString("IntradayInterval", CStr(CInt(IntradayInterval))))
        lString.Append(SetCommentString("Sort Ascending", SetCommentBoolean(QuotesSortAscending)))
        lString.Append(SetCommentString("Padding", SetCommentBoolean(QuotesPadding)))
        lString.Append(SetCommentString("Generate Chart", SetCommentBoolean(QuotesGenChart)))
        lString.Append(SetCommentString("Generate Header", SetCommentBoolean(QuotesGenHeader)))
        lString.Append(SetCommentString("Base 100", SetCommentBoolean(QuotesBase100)))
        ' The backing field is written directly because the property setter has already validated
        ' it.
        lString.Append(SetCommentString("Currency", _CurrencyToDisplay))
        lString.Append(SetCommentString("Back Padding Days", CStr(MaxDaysBackPadding)))

        lString.Append(SetCommentString("Convert GBX to GBP", SetCommentBoolean(ConvertCentsToDevise)))

        lString.Append(SetCommentString("Default Value", DefaultValue))

        ' Values other than 1 and 2 write no layout entries, so parsing the text again returns to
        ' the default of 1.
        Select Case QuotesMultiTable
            Case 1
                lString.Append("Multi Table:<MonoHorizontal>" & vbCrLf & "Layout:<Horizontal>" & vbCrLf)
            Case 2
                lString.Append("Multi Table:<MonoVertical>" & vbCrLf & "Layout:<Vertical>" & vbCrLf)
        End Select

        Return (lString.ToString)

    End Function

    ''' <summary>
    ''' Reverses GetFrequencyFromComment. The weekend-including Daily enum is written as "Daily_WE"
    ''' and DailyWithoutWeekend as "Daily". Every other value uses its enum description.
    ''' </summary>
    Private Function GetFrequencyToComment() As String
        If Frequency = ModEnumHelper.FrequencyEnum.Daily Then
            Return "Daily_WE"
        ElseIf Frequency = ModEnumHelper.FrequencyEnum.DailyWithoutWeekend Then
            Return "Daily"
        Else
            Return ModEnumHelper.GetEnumDescription(Frequency)
        End If
    End Function

    Private Function GetFrequencyFromComment(str As String) As ModEnumHelper.FrequencyEnum

        ' The two daily words are checked before the description lookup because their text does
        ' not follow the enum descriptions.
        If "Daily_WE".Equals(str, IgnoreCase) Then
            Return ModEnumHelper.FrequencyEnum.Daily
        ElseIf "Daily".Equals(str, IgnoreCase) Then
            Return ModEnumHelper.FrequencyEnum.DailyWithoutWeekend
        Else
            Return ModEnumHelper.GetEnumFromDescription(Of ModEnumHelper.FrequencyEnum)(str)
        End If

    End Function

    ''' <summary>
    ''' Returns ":&lt;code&gt; label" plus a line break for the Data Type entry. The comparison uses
    ''' the upper-cased model, and an unrecognised code gets the QSA label.
    ''' </summary>
    Friend Function GetStringDataType() As String
        'Option des donnees.
        If UCase(QuotesModel) = "MSNA" Then
            GetStringDataType = ":<MSNA> Basic Market Capitalisation data Non Adjusted" & vbCrLf
        ElseIf UCase(QuotesModel) = "QFA" Then
            GetStringDataType = ":<QFA> Full Quotes data Adjusted" & vbCrLf
        ElseIf UCase(QuotesModel) = "ETB" Then
            GetStringDataType = ":<ETB> ETB" & vbCrLf
        ElseIf UCase(QuotesModel) = "TSA" Then
            GetStringDataType = ":<TSA> Target Price Basic Adjusted" & vbCrLf
        ElseIf UCase(QuotesModel) = "TFA" Then
            GetStringDataType = ":<TFA> Target Price Full Adjusted" & vbCrLf
        ElseIf UCase(QuotesModel) = "QSA" Then
            GetStringDataType = ":<QSA> Basic Quotes data Adjusted" & vbCrLf
        ElseIf UCase(QuotesModel) = "QSNA" Then
            GetStringDataType = ":<QSNA> Basic Quotes data Non Adjusted" & vbCrLf
        ElseIf UCase(QuotesModel) = "DSA" Then
            GetStringDataType = ":<DSA> Basic Dividend data Adjusted" & vbCrLf
        ElseIf UCase(QuotesModel) = "DFA" Then
            GetStringDataType = ":<DFA> Full Dividend data Adjusted" & vbCrLf
        ElseIf UCase(QuotesModel) = "DSNA" Then
            GetStringDataType = ":<DSNA> Basic Dividend data Non Adjusted" & vbCrLf
        ElseIf UCase(QuotesModel) = "ESA" Then
            GetStringDataType = ":<ESA> Basic S&P Estimates data Adjusted" & vbCrLf
        ElseIf UCase(QuotesModel) = "EFA" Then
            GetStringDataType = ":<EFA> Full S&P Estimates data Adjusted" & vbCrLf
        ElseIf UCase(QuotesModel) = "RESA" Then
            GetStringDataType = ":<RESA> Basic S&P Estimates data Adjusted" & vbCrLf
        ElseIf UCase(QuotesModel) = "REFA" Then
            GetStringDataType = ":<REFA> Full S&P Estimates data Adjusted" & vbCrLf
        ElseIf UCase(QuotesModel) = "FXH" Then
            GetStringDataType = ":<FXH> Currency Rate (to USD)" & vbCrLf
        ElseIf UCase(QuotesModel) = "IFA" Then
            GetStringDataType = ":<IFA> Quotes Intraday Full Adjusted" & vbCrLf
        Else
            GetStringDataType = ":<QSA> Basic Quotes data Adjusted" & vbCrLf
        End If
    End Function

    ''' <summary>
    ''' D counts days inclusively, so 5D ends at MaxDate and starts four days before it. W uses
    ''' seven times N days, M and Y use calendar months and years, and A starts in 1900. A start
    ''' later than the last data point is kept as it is. Otherwise QFA starts are aligned to period
    ''' boundaries and non-adjusted starts are raised to 2001.
    ''' </summary>
    Public Sub CalculateMinDate(isNonAdjusted As Boolean, Optional manual As Boolean = False)
        Dim tempMinDate As Date
        Dim datMax As Date

        datMax = MaxDate
        If manual Then
            tempMinDate = QuotesMinDate
        Else
            ' If no unit matches, for example an empty QuotesLastPeriod, tempMinDate keeps the
            ' default Date value.
            If QuotesLastPeriod = "D" Then
                tempMinDate = datMax.AddDays(-1 * QuotesLastPeriodN + 1)
            ElseIf QuotesLastPeriod = "W" Then
                tempMinDate = datMax.AddDays(-1 * QuotesLastPeriodN * 7)
            ElseIf QuotesLastPeriod = "M" Then
                tempMinDate = datMax.AddMonths(-1 * QuotesLastPeriodN)
            ElseIf QuotesLastPeriod = "Y" Then
                tempMinDate = datMax.AddYears(-1 * QuotesLastPeriodN)
            ElseIf QuotesLastPeriod = "A" Then
                tempMinDate = New Date(1900, 1, 1)
            End If
        End If

        Dim dtLastPoint As Date = GetLastDatePoint()

        ' A start after the last data point is stored as it is, with no alignment or 2001 clamp.
        If tempMinDate > dtLastPoint Then
            QuotesMinDate = tempMinDate
        Else
            ' Alignment applies only to QFA and only for weekly and longer frequencies. Daily
            ' frequencies are never aligned.
            If "QFA".Equals(QuotesModel) Then
                Select Case _Frenquency
                    Case ModEnumHelper.FrequencyEnum.Weekly
                        ' ici getlastpoint = il faut que ce soit un vendredi sinon c est TSdatefinal
                        tempMinDate = GetWeeklyMinDate(tempMinDate, dtLastPoint.DayOfWeek)
                    Case ModEnumHelper.FrequencyEnum.Monthly
                        tempMinDate = GetMonthlyMinDate(tempMinDate, dtLastPoint)
                    Case ModEnumHelper.FrequencyEnum.Quarterly
                        tempMinDate = GetQuarterlyMinDate(tempMinDate, dtLastPoint)
                    Case ModEnumHelper.FrequencyEnum.Annually
                        tempMinDate = GetAnnuallyMinDate(tempMinDate, dtLastPoint)
                End Select
            End If

            If isNonAdjusted AndAlso Year(tempMinDate) < 2001 Then
                tempMinDate = New Date(2001, 1, 1)
            End If
            QuotesMinDate = tempMinDate
        End If

    End Sub

    ''' <summary>
    ''' With end-of-period on, the search begins at 1 January after the last point's year and steps
    ''' back whole quarters until it is not after minDate. For example, a mid-May minDate gives the
    ''' first of April. Without end-of-period, the stepping starts from the day after the last
    ''' point.
    ''' </summary>
    Private Function GetQuarterlyMinDate(ByVal minDate As DateTime, dtLastPoint As Date) As Date
        Dim lastQuarter As Date
        If IsEndOfPeriod Then
            lastQuarter = New Date(dtLastPoint.Year + 1, 1, 1)
        Else
            lastQuarter = dtLastPoint.AddDays(1)
        End If

        Do While minDate < lastQuarter
            lastQuarter = lastQuarter.AddMonths(-3)
        Loop

        Return lastQuarter
    End Function

    ''' <summary>
    ''' Steps back one month at a time from the first of the last point's month, or from the day
    ''' after it. The result is the first step that is not after minDate.
    ''' </summary>
    Private Function GetMonthlyMinDate(ByVal minDate As DateTime, dtLastPoint As Date) As Date
        Dim lastMonth As Date
        If IsEndOfPeriod Then
            lastMonth = New Date(dtLastPoint.Year, dtLastPoint.Month, 1)
        Else
            lastMonth = dtLastPoint.AddDays(1)
        End If

        Do While minDate < lastMonth
            lastMonth = lastMonth.AddMonths(-1)
        Loop

        Return lastMonth
    End Function

    ''' <summary>
    ''' Same stepping as the monthly case but by whole years, starting from 1 January of the last
    ''' point's year.
    ''' </summary>
    Private Function GetAnnuallyMinDate(ByVal minDate As DateTime, dtLastPoint As Date) As Date
        Dim year As Date
        If IsEndOfPeriod Then
            year = New Date(dtLastPoint.Year, 1, 1)
        Else
            year = dtLastPoint.AddDays(1)
        End If

        Do While minDate < year
            year = year.AddYears(-1)
        Loop

        Return year
    End Function

    ''' <summary>
    ''' The target weekday is Saturday, the day after a Friday last point, or else the day after the
    ''' last point's weekday. Mod 7 wraps Saturday (6) round to Sunday (0). minDate moves back at
    ''' most six days to reach it.
    ''' </summary>
    Private Function GetWeeklyMinDate(ByVal minDate As DateTime, lastDayWeek As DayOfWeek) As Date
        If IsEndOfPeriod Then
            lastDayWeek = DayOfWeek.Saturday
        Else
            lastDayWeek = CType((lastDayWeek + 1) Mod 7, DayOfWeek)
        End If


        While minDate.DayOfWeek <> lastDayWeek
            minDate = minDate.AddDays(-1)
        End While

        Return minDate
    End Function

    Private Function GetLastDatePoint() As Date

        ' This local hides the property, so MaxDate is read only once and keywords such as "today"
        ' are resolved a single time.
        Dim MaxDate As Date = Me.MaxDate

        If IsEndOfPeriod Then
            Select Case _Frenquency

                Case ModEnumHelper.FrequencyEnum.DailyWithoutWeekend, ModEnumHelper.FrequencyEnum.Daily
                    Return MaxDate
                Case ModEnumHelper.FrequencyEnum.Weekly

                    Return GetLastFriday(MaxDate)
                Case ModEnumHelper.FrequencyEnum.Monthly
                    ' The end of MaxDate's month is later than MaxDate unless MaxDate falls on
                    ' that last day at midnight. In that case it counts, and otherwise the
                    ' previous month's end is used.
                    Dim tmppLastDatePoint As Date = GetEndOfMonth(MaxDate)
                    If tmppLastDatePoint > MaxDate Then
                        tmppLastDatePoint = GetEndOfMonth(tmppLastDatePoint.AddMonths(-1))
                    End If
                    Return tmppLastDatePoint

                Case ModEnumHelper.FrequencyEnum.Quarterly
                    Dim tmppLastDatePoint As Date = MaxDate
                    ' Moves back to the nearest of March, June, September or December. If that
                    ' quarter's end is later than MaxDate, the previous quarter's end is used.
                    ' AddMonths may land on the 30th, but GetEndOfMonth restores the 31st.
                    Do While tmppLastDatePoint.Month Mod 3 <> 0
                        tmppLastDatePoint = tmppLastDatePoint.AddMonths(-1)
                    Loop
                    tmppLastDatePoint = GetEndOfMonth(tmppLastDatePoint)
                    If tmppLastDatePoint > MaxDate Then
                        tmppLastDatePoint = GetEndOfMonth(tmppLastDatePoint.AddMonths(-3))
                    End If

                    Return tmppLastDatePoint
                Case ModEnumHelper.FrequencyEnum.Annually
                    ' Anything but 31 December gives the 31 December of the year before. MaxDate
                    ' that is already a 31 December reaches the final Return unchanged.
                    If MaxDate.Day <> 31 OrElse MaxDate.Month <> 12 Then
                        Return New Date(MaxDate.Year - 1, 12, 31)
                    End If
            End Select
        End If

        ' With end-of-period off, or for a frequency not listed, the last data point is simply
        ' MaxDate.
        Return MaxDate

    End Function

    Private Function GetEndOfMonth(dtRef As Date) As Date
        ' DaysInMonth handles leap years. The result is midnight of the month's last day, so any
        ' time of day is dropped.
        Dim lastDay As Integer = DateTime.DaysInMonth(dtRef.Year, dtRef.Month)
        Return New Date(dtRef.Year, dtRef.Month, lastDay)
    End Function

    ''' <summary>
    ''' Returns False when the job has no output file or no key can be built. Otherwise it
    ''' overwrites the file with a job header and the option text, calls TriggerExcel, and returns
    ''' True. Any exception is logged and gives False.
    ''' </summary>
    Public Function OutputWrite(ByRef myJob As ClsJob) As Boolean
        Dim OutputKey As String
        Dim myStr As String

        OutputKey = setSeparator(myJob.File, myJob.Sheet)

        If myJob.Outputfile = "" Or IsNothing(OutputKey) Then
            OutputWrite = False
            Exit Function
        End If
        Try
            ' The list alternates key names and their values, starting with type set to ET.
            myStr = addElement(OutputKey, New List(Of String) From {"type", "ET", "path", myJob.Path, "file", myJob.File, "sheet", myJob.Sheet, "cell", myJob.Cell, "typeRequest", myJob.typeRequest}, False)
            myStr = myStr & vbCrLf & GetOptionString() & vbCrLf
            My.Computer.FileSystem.WriteAllText(myJob.Outputfile, myStr, False)

            Call TriggerExcel(myJob, "")
            Log.Info("CSV File generated [" & myJob.Outputfile & "] " & vbNewLine & vbTab)
            Return True
        Catch ex As Exception
            Log.Error("OutputWrite", ex)
            Return False
        End Try
    End Function

End Class
