' Turns a quick report's period code into a year, a period letter and a number or offset, records
' what kind of period it is, and sets the matching flags in the period info's table.
' SetReportPeriod first reads the update-mode text through ReadRefreshMode, which can mark a
' precalculated field, pick up currency and scale factor, and supply a dynamic refresh period that
' replaces the stored code. The code is then sorted as current, LAST-relative, forecast year,
' plain year, year with quarter or semester, or time series, and anything else clears isValid.
' GetAbsPeriod renders what the last SetReportPeriod call left behind.
Imports log4net
Imports System.Globalization

Public Class ClsQrPeriod

    Public _NewPeriod As String
    Public PeriodOffset As Integer
    Public isValid As Boolean
    Private IsDymanicPeriod As Boolean
    Private _IsInterim As Boolean
    Private _IsYearly As Boolean
    Private _IsTimeSeries As Boolean
    Private _IsLTMatDate As Boolean
    Private _IsPrecalculedField As Boolean
    Public ReportPeriod As String
    Public CurrYear As Integer
    Public PeriodNumber As Integer
    Public FCurrency As String
    Public FScaleFactor As Double

    Public Sub New()

        Me._IsInterim = False
        Me._IsYearly = False
        Me._IsTimeSeries = False
        Me._IsPrecalculedField = False
        Me._IsLTMatDate = False
        PeriodOffset = 0
        IsDymanicPeriod = False
        isValid = True
        CurrYear = 0
        ' The defaults describe a valid yearly period with no year set; within this class isValid
        ' is set back to False only by the IllegalPeriod label.
        ReportPeriod = "Y"
        PeriodNumber = 0

    End Sub


    Public Function IsInterim()

        return Me._IsInterim

    End Function

    Public Function IsYearly()

        return Me._IsYearly

    End Function

    Public Function IsTS() As Boolean
        Return Me._IsTimeSeries
    End Function

    Public Function IsLTMatDate() As Boolean
        Return Me._IsLTMatDate
    End Function

    Public Function IsPrecalculedField() As Boolean
        Return Me._IsPrecalculedField
    End Function

    Public Sub SetReportPeriod(ByRef myQr As ClsQuickReport, ByRef myPeriodInfo As ClsPeriodInfo)

        Dim R As String
        Dim RRaw As String
        Dim RPer As String
        Dim R_PR As String

        Dim RefreshMode As String

        RefreshMode = myPeriodInfo.UpdateMode
        myPeriodInfo.resetPeriodTable()

        R = myPeriodInfo.InPeriodCode
        ' This call must come before the checks below, because it sets IsDymanicPeriod, _NewPeriod
        ' and _IsPrecalculedField, which they test.
        ReadRefreshMode(RefreshMode)
        myPeriodInfo.IsDymanicPeriod = Me.IsDymanicPeriod

        If Me._IsPrecalculedField Then Exit Sub

        ' "SLAST-Q1" is handled as "LAST-Q1".
        If Left(R, 5) = "SLAST" Then R = Mid(R, 2)

        ' In dynamic mode, a refresh period that starts with FY or LAST replaces the stored code
        ' unless that code is already LAST-relative; any other refresh text leaves R unchanged.
        If IsDymanicPeriod And Left(R, 4) <> "LAST" And _NewPeriod <> "" Then
            If _NewPeriod.StartsWith("FY") Then
                myPeriodInfo.myPeriodTable.ForecastYear = True
                R = _NewPeriod
            ElseIf _NewPeriod.StartsWith("LAST") Then
                myPeriodInfo.myPeriodTable.HistYear = True
                R = _NewPeriod
            End If
        End If

        If R.Equals("CURRENT") Or R.Equals("") Then
            myPeriodInfo.myPeriodTable.Current = True
            Exit Sub
        End If
        If Left(R, 4) = "LAST" Then

            ' The suffix after "LAST-X" is a signed offset, so "LAST-Q-1" gives RPer "-1"; a bare
            ' "LAST" or an empty suffix means offset 0.
            If Len(R) = 4 Then
                Me._IsYearly = True
                Me.ReportPeriod = "Y"
                RPer = "0"
                myPeriodInfo.myPeriodTable.HistYear = True

            ElseIf Left(R, 6) = "LAST-Y" Then
                Me._IsYearly = True
                Me.ReportPeriod = "Y"
                RPer = Mid(R, 7).Replace(vbCr, "")
                myPeriodInfo.myPeriodTable.HistYear = True

            ElseIf Left(R, 6) = "LAST-Q" Then
                Me._IsInterim = True
                Me.ReportPeriod = "Q"
                RPer = Mid(R, 7).Replace(vbCr, "")
                myPeriodInfo.myPeriodTable.HistInterim = True

            ElseIf Left(R, 6) = "LAST-S" Then
                Me._IsInterim = True
                Me.ReportPeriod = "S"
                RPer = Mid(R, 7).Replace(vbCr, "")
                myPeriodInfo.myPeriodTable.HistInterim = True

            ElseIf Left(R, 6) = "LAST-R" Then
                Me._IsInterim = True
                Me.ReportPeriod = "R"
                RPer = Mid(R, 7).Replace(vbCr, "")
                myPeriodInfo.myPeriodTable.HistInterim = True

            Else
                GoTo IllegalPeriod
            End If


            If (RPer = "" Or RPer.Contains(vbCr)) Then RPer = "0"

            ' Resume Next makes a non-numeric offset set Err instead of throwing, and the check
            ' then jumps to IllegalPeriod.
            On Error Resume Next
            PeriodOffset = CInt(RPer)
            If Err.Number <> 0 Then
                GoTo IllegalPeriod
            End If
            On Error GoTo 0

            ' The result is split by position, with the year from characters 1 to 4 and the period
            ' number from character 7, so it must follow the YYYY-Xn layout.
            R_PR = ModInit.ReportAddPeriod(ModInit.GetLastPeriod(Me.ReportPeriod), PeriodOffset)

            CurrYear = Left(R_PR, 4)
            PeriodNumber = Mid(R_PR, 7)

        ElseIf R.StartsWith("FY") Then
            Me._IsYearly = True
            myPeriodInfo.myPeriodTable.ForecastYear = True
            RPer = Mid(R, 3)
            On Error Resume Next
            PeriodOffset = CInt(RPer)
            If Err.Number <> 0 Then
                GoTo IllegalPeriod
            End If
            On Error GoTo 0

            ' Only FY-1 to FY3 are accepted; "FY2" gives CurrYear = GetFY0() + 2 and stores 2 as
            ' YYearOffset.
            If PeriodOffset < - 1 Or PeriodOffset > 3 Then GoTo IllegalPeriod
            CurrYear = ModInit.UserProfile.GetFY0() + PeriodOffset
            myPeriodInfo.YYearOffset = PeriodOffset

        ElseIf IsNumeric(R) Then
            ' A plain year such as "2023" sets both the historical and the forecast year flags.
            CurrYear = CInt(R)
            If CurrYear > 3000 Or CurrYear < 1900 Then
                CurrYear = 0
                GoTo IllegalPeriod
            End If
            Me._IsYearly = True
            Me.ReportPeriod = "Y"
            myPeriodInfo.myPeriodTable.HistYear = True
            myPeriodInfo.myPeriodTable.ForecastYear = True

        ElseIf IsNumeric(Left(R, 4)) And Mid(R, 5, 1) = "-" Then
            ' "2023-Q2" gives CurrYear 2023, ReportPeriod "Q" and PeriodNumber 2; a missing
            ' number, as in "2023-S", defaults to 1.
            CurrYear = CInt(Left(R, 4))
            If CurrYear > 3000 Or CurrYear < 1900 Then
                CurrYear = 0
                GoTo IllegalPeriod
            End If
            Me._IsInterim = True
            Me.ReportPeriod = Mid(R, 6, 1)
            If InStr("QS", Me.ReportPeriod) = 0 Then GoTo IllegalPeriod

            On Error Resume Next
            RRaw = Mid(R, 7)
            If RRaw = "" Then RRaw = "1"
            PeriodNumber = CInt(RRaw)
            myPeriodInfo.myPeriodTable.HistInterim = True
            If Err.Number <> 0 Then
                GoTo IllegalPeriod
            End If

        ElseIf R.Contains("TIME SERIES") Or R.Contains("/") Or (RefreshMode.Contains("/") And Not R.Contains("Current")) Then
            If R.Contains("/") AndAlso ModVirtualFields.isLTM(Split(R, "/")(0)) Then
                Me._IsLTMatDate = True
            Else
                Me._IsTimeSeries = True
            End If
            Exit Sub

        Else
            GoTo IllegalPeriod

        End If


        If myQr.QrOptions Is Nothing Then Exit Sub

        ' The first two dynamic cases set the same options; dynamic mode with no refresh period
        ' sets only the best-pivot options.
        If ((IsDymanicPeriod And R = _NewPeriod)) Then

            If Me._IsYearly Then
                myQr.QrOptions.DlgYGlobalLastYears = True
                myQr.QrOptions.BestYearPivot = True
                myQr.QrOptions.QRBestYearPivot = True
            Else
                myQr.QrOptions.DlgIAsReported = False
                myQr.QrOptions.DlgIBestPivot = True
                myQr.QrOptions.QRBestYearPivot = True
            End If
        ElseIf IsDymanicPeriod And Left(R, 4) <> "LAST" And _NewPeriod <> "" Then
            If Me._IsYearly Then
                myQr.QrOptions.DlgYGlobalLastYears = True
                myQr.QrOptions.BestYearPivot = True
                myQr.QrOptions.QRBestYearPivot = True
            Else
                myQr.QrOptions.DlgIAsReported = False
                myQr.QrOptions.DlgIBestPivot = True
                myQr.QrOptions.QRBestYearPivot = True
            End If
        ElseIf IsDymanicPeriod And _NewPeriod = "" Then
            If Me._IsYearly Then
                myQr.QrOptions.BestYearPivot = True
                myQr.QrOptions.QRBestYearPivot = True
            Else
                myQr.QrOptions.DlgIBestPivot = True
                myQr.QrOptions.QRBestYearPivot = True
            End If

        End If
        Exit Sub

' Only isValid is cleared here, and any flags or table entries set before the jump stay in place.
IllegalPeriod:
        isValid = False
    End Sub

    Private Sub ReadRefreshMode(ByVal RefreshMode As String)
        Dim RMLen As Integer
        Dim s As String

        ' A "#" skips the currency, scale-factor and dynamic parsing altogether.
        If RefreshMode.Contains("#") Then
            Me._IsPrecalculedField = True
            _NewPeriod = ""
            Me.IsDymanicPeriod = False
            Exit Sub
        End If

        If RefreshMode.Contains("CURRENCY:") Then
            Try
                RMLen = InStr(1, RefreshMode, "CURRENCY:")
                Me.FCurrency = "LOCAL"
                ' A bracketed value such as "<USD>" is cut to "USD"; only the five listed codes
                ' are kept, and anything else leaves "LOCAL".
                s = Mid(RefreshMode, RMLen + 9)
                If (Err.Number = 0 And Len(s) >= 3) Then
                    If s.Contains("<") And s.Contains(">") Then
                        s = Mid(s, 2, 3)
                    End If
                    If Left(s, 3) = "USD" Or Left(s, 3) = "EUR" Or Left(s, 3) = "GBP" _
                                    Or Left(s, 3) = "JPY" Or Left(s, 3) = "CHF" Then
                        Me.FCurrency = Trim(Left(s, 3))
                    End If
                End If
            Catch ex As Exception
            End Try
        End If

        If RefreshMode.Contains("SCALE FACTOR:") Then
            Try
                RMLen = InStr(1, RefreshMode, "SCALE FACTOR:")
                Me.FScaleFactor = 1
                ' The value runs up to the next line feed and is parsed with the invariant
                ' culture, so "0.001" reads the same under any locale; a non-numeric value leaves
                ' 1.
                s = Mid(RefreshMode, RMLen + 13)
                If (Err.Number = 0) Then
                    RMLen = InStr(s, vbLf)
                    If (RMLen > 0) Then
                        s = Left(s, RMLen - 1)
                    End If
                    If (ModInit.EfIsNumeric(s)) Then
                        Me.FScaleFactor = Convert.ToDouble(s, CultureInfo.InvariantCulture)
                    End If
                End If
            Catch ex As Exception
            End Try
        End If

        Me.IsDymanicPeriod = False
        ' An empty mode exits before _NewPeriod is cleared, so any value from an earlier call is
        ' kept.
        If RefreshMode = "" Then Exit Sub

        _NewPeriod = ""
        Me.IsDymanicPeriod = False

        If (RefreshMode.Contains("DYNAMIC")) Then
            Me.IsDymanicPeriod = True
        End If

        RMLen = InStr(1, RefreshMode, "REFRESH PERIOD:")
        If RMLen > 0 Then
            ' "REFRESH PERIOD: FY1" followed by a line feed gives "FY1".
            _NewPeriod = Trim(Mid(RefreshMode, RMLen + 15))
            RMLen = InStr(1, _NewPeriod, vbLf)
            If RMLen > 0 Then _NewPeriod = Left(_NewPeriod, RMLen - 1)
        End If

        _NewPeriod = Trim(_NewPeriod)

        If Left(_NewPeriod, 4) <> "LAST" And Me.IsDymanicPeriod Then

        End If

    End Sub

    Public Function GetAbsPeriod() As String

        GetAbsPeriod = ""
        If isValid Then
            ' The year is padded to four digits and interim periods add the letter and number, as
            ' in "2023-Q2"; an invalid period gives "".
            GetAbsPeriod = Format(Me.CurrYear, "0000")

            If Me._IsInterim Then
                GetAbsPeriod = GetAbsPeriod & "-" & Me.ReportPeriod & Me.PeriodNumber
            End If
        End If

    End Function

End Class
