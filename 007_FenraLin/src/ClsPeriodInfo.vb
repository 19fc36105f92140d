' Resolves one report field's period, currency and scale factor from its raw period code and
' update-mode text, and flags periods the user may not see. The parameterized constructor
' upper-cases both inputs and then calls ReadPeriodInfo. ReadPeriodInfo asks ClsQrPeriod to parse
' the period and copies its currency, scale factor and period kind into these public fields.
' CheckYearPermitted then works on the OutPeriodCode and PeriodCode that ReadPeriodInfo leaves
' behind. Time-series periods go through getTSPeriod, which turns a relative update mode into a
' short date, and side effects land on the report's QrOptions: query year limits, interim periods
' and whether a currency table is needed.
Imports log4net
Imports Lantetix.Excel.Common

Public Class ClsPeriodInfo

    Private Shared ReadOnly Log As ILog = _
     LogManager.GetLogger("ClsPeriodInfo")

    ''' <summary>
    ''' Raw period code as received; for precalculated fields ReadPeriodInfo overwrites it with a
    ''' /forecast#month#annual key.
    ''' </summary>
    Public InPeriodCode As String
    Public PeriodCode As String
    ''' <summary>
    ''' Resolved period written by ReadPeriodInfo: an absolute period, a short date for time series,
    ''' or Current for precalculated fields.
    ''' </summary>
    Public OutPeriodCode As String
    Public UpdateMode As String
    Public IsDymanicPeriod As Boolean

    Public FieldCurrency As String
    Public FieldScaleFactor As Double

    Public YPeriodMode As Integer
    Public YYearSelected As Integer
    Public YYearOffset As Integer
    Public myPeriodTable As PeriodTable

    ''' <summary>
    ''' 0 when usable, -1 when ClsQrPeriod reports the period invalid, -2 when CheckYearPermitted
    ''' rejects the year.
    ''' </summary>
    Public PeriodStatus As Integer

	Public Sub New()
		' The default constructor leaves the codes unset and the factor at a neutral 1;
		' ReadPeriodInfo is not run.
		FieldScaleFactor = 1
		FieldCurrency = ""
		IsDymanicPeriod = False
		PeriodStatus = 0
	End Sub
	''' <summary>
	''' Order matters: CheckYearPermitted reads OutPeriodCode and PeriodCode as ReadPeriodInfo
	''' leaves them. Both inputs are trimmed and upper-cased, and the case-sensitive token checks
	''' further down depend on that.
	''' </summary>
	Public Sub New(ByRef myQR As ClsQuickReport, InParma1 As String, InParma2 As String)
		InPeriodCode = UCase(Trim$(InParma1))
		PeriodCode = UCase(Trim$(InParma1))
		UpdateMode = UCase(Trim$(InParma2))
		Call ReadPeriodInfo(myQR)
		Call CheckYearPermitted()
	End Sub

    Public Sub resetPeriodTable()
        myPeriodTable.Current = False
        myPeriodTable.HistYear = False
        myPeriodTable.HistInterim = False
        myPeriodTable.ForecastYear = False
    End Sub

    ''' <summary>
    ''' Returns 1 when the dictionary entry opts out of the global factor; otherwise returns the
    ''' field's own factor, falling back to the report's global factor.
    ''' </summary>
    Function getFieldScaleFactor(ByRef myQR As ClsQuickReport, ByRef DicoEntry As ClsDicoItem) As Double
        If DicoEntry.isQRGlobScaleFactApplicable = 0 Then Return 1
        ' Nothing compared with a Double means 0, so a factor of 0 counts as unset; the fallback
        ' is stored in FieldScaleFactor and reused by later calls.
        If FieldScaleFactor = Nothing Then
            If myQR.QrOptions IsNot Nothing Then
                FieldScaleFactor = myQR.QrOptions.QRGlobalScaleFactor
            End If
        End If

        Return FieldScaleFactor

    End Function

    Public Sub ReadPeriodInfo(ByRef myQR As ClsQuickReport)
		Dim oPeriod As New ClsQrPeriod
		Dim InPeriod2 As String

		OutPeriodCode = ""
		' Keeps the code as it was before SetReportPeriod, so a time series with no update mode
		' can fall back to it.
		InPeriod2 = PeriodCode
		' The rest of this method reads oPeriod's currency, scale factor, validity and kind flags
		' after this call.
		oPeriod.SetReportPeriod(myQR, Me)

		FieldCurrency = UCase(Trim$(oPeriod.FCurrency))

		' Any currency other than LOCAL and the five listed codes, an empty one included, is
		' replaced by the report's display currency; without QrOptions it stays as parsed.
		If FieldCurrency <> "LOCAL" AndAlso Not (FieldCurrency = "EUR" _
		 Or FieldCurrency = "USD" _
		 Or FieldCurrency = "GBP" _
		 Or FieldCurrency = "JPY" _
		 Or FieldCurrency = "CHF") Then
			If myQR.QrOptions IsNot Nothing Then FieldCurrency = myQR.QrOptions.CurrencyToDisplay
		End If


		' Any explicit currency other than LOCAL needs conversion rates, so the report is told to
		' load its currency table.
		If FieldCurrency <> "" AndAlso FieldCurrency <> "LOCAL" Then
			If myQR.QrOptions IsNot Nothing Then myQR.QrOptions.NeedCurrTable = True
		End If

		FieldScaleFactor = oPeriod.FScaleFactor

		' An invalid period stops resolution here: OutPeriodCode stays empty and PeriodStatus
		' becomes -1.
		If oPeriod.isValid = False Then
			PeriodStatus = -1
		Else

            If oPeriod.IsYearly Then
                If myQR.QrOptions IsNot Nothing Then
                    ' For a dynamic yearly period, limits are first set from today's year plus the
                    ' offset parsed from UpdateMode, then set again from the parsed current year
                    ' below.
                    If IsDymanicPeriod Then
                        YPeriodMode = 11                                    'in this mode  YYearOffset will be used to calculate YCurrYear
                        YYearOffset = OffsetFromPeriod(UpdateMode) 'extract offeset from dynamic period field ( ie "last+2" )
                        myQR.QrOptions.SetQueryYearLimits(DateTime.Today.Year + YYearOffset, 0)
                    End If
                    myQR.QrOptions.SetQueryYearLimits(oPeriod.CurrYear, Math.Abs(oPeriod.PeriodOffset))
                End If
            End If

            If oPeriod.IsTS Then
                ' Time series take the raw currency, without upper-casing or the allow-list
                ' substitution above.
                FieldCurrency = Trim(oPeriod.FCurrency)
                'in LCD scenario UpdateMode contains Current:Cys-1y
                If Not String.IsNullOrEmpty(UpdateMode) Then
                    ' With UpdateMode set, both codes become the date getTSPeriod derives from it;
                    ' otherwise they revert to the code held before SetReportPeriod.
                    OutPeriodCode = getTSPeriod(UpdateMode)
                    PeriodCode = getTSPeriod(UpdateMode)
                Else
                    OutPeriodCode = InPeriod2
                    PeriodCode = InPeriod2
                End If

                FieldScaleFactor = oPeriod.FScaleFactor

            ElseIf oPeriod.IsPrecalculedField Then

                ' -1 marks a component that no token supplied, so it stays visible in the final
                ' key.
                Dim forecastYear As String = "-1"
                Dim MonthPeriod As String = "-1"
                Dim annualorIM As String = "-1"
                OutPeriodCode = "Current"

                ' Each colon-separated token may set one or more components, and later tokens
                ' overwrite earlier ones. Matching is case-sensitive and relies on the
                ' upper-casing done by the constructor.
                Dim periods() As String = Split(UpdateMode, ":")
                For Each per As String In periods
                    If Not per.Contains("#") Then

                        If per.Contains("NTM") Then
                            forecastYear = "N"
                        ElseIf per.Contains("FY0") Then
                            forecastYear = "0"
                        ElseIf per.Contains("FY1") Then
                            forecastYear = "1"
                        ElseIf per.Contains("FY2") Then
                            forecastYear = "2"
                        End If

                        If per.Contains("CURRENT") Then
                            MonthPeriod = "C"
                        ElseIf per.Contains("1-MONTH") Then
                            MonthPeriod = "1"
                        ElseIf per.Contains("3-MONTH") Then
                            MonthPeriod = "3"
                        ElseIf per.Contains("6-MONTH") Then
                            MonthPeriod = "6"
                        ElseIf per.Contains("12-MONTH") Then
                            MonthPeriod = "12"
                        End If

                        If per.Contains("ANNUAL") Then
                            annualorIM = "A"
                        ElseIf per.Contains("INTERIM") Then
                            annualorIM = "I"
                        End If
                    Else
                        ' A token containing # ends the method before InPeriodCode is rebuilt,
                        ' leaving it unchanged while OutPeriodCode is already Current.
                        Exit Sub
                    End If
                Next
                ' Example: FY1:3-MONTH:ANNUAL gives /1#3#A; NTM alone gives /N#-1#-1.
                InPeriodCode = "/" & forecastYear & "#" & MonthPeriod & "#" & annualorIM

            Else

                If Left$(oPeriod._NewPeriod, 6) = "LAST-R" Then 'and actualy this is basic base function for dyn. interim in linear mode ( if annual mode, _NewPeriod start by 4-digit year, computed by ClsQrPeriod.ComputeDate )
                    OutPeriodCode = oPeriod._NewPeriod
                Else
                    OutPeriodCode = oPeriod.GetAbsPeriod
                End If

                ' Interim periods are registered with the report so its query includes them.
                If oPeriod.IsInterim Then
                    If myQR.QrOptions IsNot Nothing Then
                        myQR.QrOptions.AddInterim2query(OutPeriodCode)
                    End If
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies only to advisor and investor-plus profiles: a resolved year more than seven years
    ''' before the current year sets PeriodStatus to -2.
    ''' </summary>
    Public Sub CheckYearPermitted()
        Dim now0 = Now.Year
        Dim minYear As Integer = now0 - 1

        ' Time series, precalculated and date-based codes, recognized by # or / or the Time Series
        ' label, are never year-checked.
        If UpdateMode.Contains("#") Or UpdateMode.Contains("/") Or PeriodCode.Contains("Time Series") Or PeriodCode.Contains("#") Or PeriodCode.Contains("/") Then Exit Sub

        If UserProfile.IsAdvisor Or UserProfile.IsInvestorPlus Then

            Dim myYear As Integer = YYearSelected
            ' Without a selected year, the year is parsed from OutPeriodCode, first as a whole
            ' number, then as the part before the first hyphen; relative codes Current, NTM and
            ' LAST-R are skipped. If both parses fail, myYear stays 0 and so falls below the
            ' limit.
            If myYear = Nothing And (UCase(PeriodCode) <> "CURRENT" And UCase(PeriodCode) <> "NTM" And UCase(PeriodCode).Contains("LAST-R") = False) Then
                Try
                    myYear = OutPeriodCode
                Catch ex As Exception
                    Try
                        myYear = Split(OutPeriodCode, "-")(0)
                    Catch ex2 As Exception
                    End Try
                End Try
            End If

            If OutPeriodCode <> "NTM" Then
                If UCase(PeriodCode) <> "CURRENT" And UCase(PeriodCode) <> "NTM" And UCase(PeriodCode).Contains("LAST-R") = False Then
                    ' With current year Y, minYear is Y-1, so any year below Y-7 is rejected; Y-7
                    ' itself passes.
                    If myYear < minYear - 6 Then
                        PeriodStatus = -2
                    End If
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Turns an update mode such as CYS-1Y into a short-date string: first a base date from its
    ''' keyword, then an optional offset after the hyphen. The local OutPeriodCode hides the field,
    ''' so nothing here changes the instance.
    ''' </summary>
    Private Function getTSPeriod(ByRef UpdateMode As String) As String

        Dim valToReturn As String
        Dim OutPeriodCode As String = ""
        Dim updFreqBase As Date

        Dim tsBase As String = ""
        Dim tsModeNum As String = ""

        If UCase(UpdateMode).Contains("CYS") Then
            ' CYS, CMS, CWS and TODAY pick the start of the year, month, week or day, and the
            ' first keyword found wins in this order. Weekdays start on Monday, since Weekday with
            ' argument 2 numbers Monday as 1.
            updFreqBase = DateSerial(Year(Now), 1, 1)
        ElseIf UCase(UpdateMode).Contains("CMS") Then
            updFreqBase = DateSerial(Year(Now), Month(Now), 1)
        ElseIf UCase(UpdateMode).Contains("CWS") Then
            updFreqBase = Today.AddDays(1 - Weekday(Now, 2))
        ElseIf UCase(UpdateMode).Contains("TODAY") Then
            updFreqBase = DateSerial(Year(Now), Month(Now), DateAndTime.Day(Now))
        ElseIf UCase(UpdateMode).Contains("LCD") Then
            OutPeriodCode = "Time Series"
        ElseIf UCase(UpdateMode).Contains("LFYE") Then
            OutPeriodCode = "Time Series"
        ElseIf (Not UCase(UpdateMode).Equals("")) Then

            ' Otherwise the text between the first / and the next hyphen is read as an ISO date; a
            ' failure yields Current.
            Try
                If (UpdateMode.Contains("/")) Then
                    Dim datepart As String = UpdateMode.Split(New Char() {"/"})(1)
                    If (datepart.Contains("-")) Then
                        datepart = datepart.Split(New Char() {"-"})(0)
                    End If
                    updFreqBase = ConvertIsoDateToDmy(datepart)
                End If
            Catch ex As Exception
                OutPeriodCode = "Current"
            End Try

        Else 'empty
            OutPeriodCode = "Time Series"
        End If

        ' Example: CYS-1Y takes the text after the first hyphen, 1Y, drops its last character to
        ' get 1, and subtracts one year from January 1 of this year. The suffix is checked in the
        ' order Y, M, Q, S, W, D, with S counting six months per unit.
        If (OutPeriodCode.Equals("")) Then
            If (UCase(UpdateMode).Contains("-")) Then
                tsModeNum = UpdateMode.Split(New Char() {"-"})(1)
                tsBase = tsModeNum.Substring(0, (tsModeNum.Length - 1))
                Dim tsBaseNum As Integer = Integer.Parse(tsBase)
                If (tsModeNum.Contains("Y")) Then
                    OutPeriodCode = DateAdd(DateInterval.Year, tsBaseNum * -1, updFreqBase)
                ElseIf (tsModeNum.Contains("M")) Then
                    OutPeriodCode = DateAdd(DateInterval.Month, tsBaseNum * -1, updFreqBase)
                ElseIf (tsModeNum.Contains("Q")) Then
                    OutPeriodCode = DateAdd(DateInterval.Quarter, tsBaseNum * -1, updFreqBase)
                ElseIf (tsModeNum.Contains("S")) Then
                    OutPeriodCode = DateAdd(DateInterval.Month, tsBaseNum * -1 * 6, updFreqBase)
                ElseIf (tsModeNum.Contains("W")) Then
                    OutPeriodCode = DateAdd(DateInterval.WeekOfYear, tsBaseNum * -1, updFreqBase)
                ElseIf (tsModeNum.Contains("D")) Then
                    OutPeriodCode = DateAdd(DateInterval.DayOfYear, tsBaseNum * -1, updFreqBase)
                End If
            Else
                OutPeriodCode = FormatDateTime(updFreqBase, DateFormat.ShortDate)
            End If
        End If

        ' The DateAdd result is held as text, so it is parsed again and formatted; labels such as
        ' Time Series or Current fail that parse and are returned as they are after a warning is
        ' logged.
        Try
            valToReturn = FormatDateTime(CDate(OutPeriodCode), DateFormat.ShortDate)
        Catch ex As Exception
            Log.Warn(String.Format("getTSPeriod - Error trying to Format '{0}' in ShortDate", OutPeriodCode), ex)
            valToReturn = OutPeriodCode
        End Try

        Return valToReturn
    End Function


End Class
