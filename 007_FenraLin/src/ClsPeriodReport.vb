''' <summary>
''' Holds one reporting period as a year, an end month from 1 to 12 and a period letter, read from a
''' server string such as "2023JUNQ" or a user code such as "2023-Q2", and turns it back into user
''' codes. A period is stored by its last month, so quarter 2 and semester 1 both give MonthNum 6,
''' and only the letter tells them apart. compareReportTo orders periods, FillPeriodCol uses it to
''' step from a start code to an end code, and isInPeriodStr checks whether this period's month lies
''' inside another code's dates.
''' </summary>
Public Class ClsPeriodReport
    Public Year As Integer          '4-digit Integer value
    Public lastMonth As String      'Capital 3 letters
    Public MonthNum As Integer      'Month number from 1 to 12
    Public Period_SQ As String      'can be "QS" (Q for Quarter, S for Semester,Y for Yearly)

    Public Sub InitServerPeriod(ByVal Report As String)
        'the report is set by the server in the format YYYYMMM for the current last period
        Dim i As Integer
        Report = UCase(Report)
        ' Input shorter than eight characters leaves every field as it was; "2023JUNQ" gives Year
        ' 2023, lastMonth "JUN" and Period_SQ "Q".
        If Report = "" Or Len(Report) < 8 Then
            Exit Sub
        End If
        Year = Left(Report, 4)
        lastMonth = Mid(Report, 5, 3)
        Period_SQ = Mid(Report, 8)
        ' When lastMonth matches no ListMonth entry, all four fields are cleared below.
        For i = 1 To 12
            If ListMonth(i) = lastMonth Then
                MonthNum = i
                Exit Sub
            End If
        Next
        'some error
        Year = 0
        lastMonth = ""
        MonthNum = 0
        Period_SQ = ""
    End Sub
    Public Sub InitUserPeriod(ByVal Report As String)
        'the report is set by the user in the format YYYY-QX
        ' where YYYY is the year ; Q is either Q (Quarter) or S (semester) and X is the period number, 
        'starting with 1
        Dim QS_num As Integer
        'init Period to Empty
        Year = 0
        lastMonth = ""
        MonthNum = 0
        Period_SQ = ""
        If Report = "" Or Len(Report) < 6 Then
            Exit Sub
        End If
        Try
            Report = UCase(Report)
            Year = Left(Report, 4)
            Period_SQ = Mid(Report, 6, 1)
            ' "2023-Q2" gives MonthNum 2*3 = 6 and "2023-S2" gives 12; a non-numeric number or
            ' another letter falls into the Catch and clears the period.
            QS_num = Mid(Report, 7)
            If Period_SQ = "S" Then
                MonthNum = QS_num * 6
            ElseIf Period_SQ = "Q" Then
                MonthNum = QS_num * 3
            Else
                Throw New ClsSydatixException(False, "Invalid Period Code")
            End If
        Catch e As Exception
            Year = 0
            lastMonth = ""
            MonthNum = 0
            Period_SQ = ""
        End Try
    End Sub
    Public Function GetUserPeriod() As String
        Dim QS_num As Integer
        GetUserPeriod = ""
        ' Rounds the month up to its period, so MonthNum 5 with "Q" gives Int(7/3) = 2 and
        ' "2023-Q2"; other letters give seven spaces, the width of a code.
        If Period_SQ = "Q" Then
            QS_num = Int((MonthNum + 2) / 3)
        ElseIf Period_SQ = "S" Then
            QS_num = Int((MonthNum + 5) / 6)
        Else
            GetUserPeriod = "       "
            Exit Function
        End If
        Try
            GetUserPeriod = Format(Year, "0000") + "-" + Period_SQ & QS_num
        Catch ex As Exception
            GetUserPeriod = "       "
        End Try

    End Function
    Friend Function FillPeriodCol(ByVal ReportStart As String, ByVal ReportEnd As String) As Collection
        Dim ReportSt As New ClsPeriodReport
        Dim ReportSt1 As New ClsPeriodReport
        Dim StepM As Integer

        FillPeriodCol = New Collection
        ReportSt.InitUserPeriod(ReportStart)
        ReportSt1.InitUserPeriod(ReportEnd)
        If ReportSt.Period_SQ = "Q" Then StepM = 3
        If ReportSt.Period_SQ = "S" Then StepM = 6
        ' An empty collection comes back when the start letter is neither Q nor S or the end code
        ' did not parse.
        If StepM = 0 Or ReportSt1.Year = 0 Then Exit Function
        ' "2023-Q3" to "2024-Q1": months 9 and 12 add Q3 and Q4, 15 wraps to month 3 of 2024 and
        ' adds Q1, then month 6 compares above the end.
        Do While ReportSt.compareReportTo(ReportSt1) <= 0
            FillPeriodCol.Add(ReportSt.GetUserPeriod)
            ReportSt.MonthNum = ReportSt.MonthNum + StepM
            If ReportSt.MonthNum > 12 Then
                ReportSt.MonthNum = ReportSt.MonthNum - 12
                ReportSt.Year = ReportSt.Year + 1
            End If
        Loop
    End Function
    Public Function GetReportingPeriod(ByVal mode As String) As String
        Dim PerNumStr As String
        GetReportingPeriod = ""
        If Year = 0 Then Exit Function 'initialisation not called
        If mode = "Q" Then
            ' Taking off half a month keeps a last month inside its period: month 3 gives
            ' Fix(0.83)+1 = 1, month 4 gives 2.
            PerNumStr = Fix((MonthNum - 0.5) / 3) + 1
        ElseIf mode = "S" Then
            PerNumStr = Fix((MonthNum - 0.5) / 6) + 1
        Else
            Exit Function
        End If
        GetReportingPeriod = Year & "-" & mode & PerNumStr
    End Function
    Public Sub copyIn(ByVal PeriodR As Object)
        If Not TypeOf PeriodR Is ClsPeriodReport Then
            PeriodR = New ClsPeriodReport
        End If
        PeriodR.Year = Year
        PeriodR.lastMonth = lastMonth
        PeriodR.Period_SQ = Period_SQ
        PeriodR.MonthNum = MonthNum
    End Sub
    Public Function compareReportTo(ByVal rep2 As ClsPeriodReport) As Integer
        Dim rep1VPeriod, rep2VPeriod As Integer
        ' Every branch overwrites -2. Ties on year and month go by length, Q before S before Y,
        ' and any other letter counts as 0.
        compareReportTo = -2
        If Me.Year < rep2.Year Then
            compareReportTo = -1
        ElseIf Me.Year > rep2.Year Then
            compareReportTo = 1
        ElseIf Me.MonthNum < rep2.MonthNum Then
            compareReportTo = -1
        ElseIf Me.MonthNum > rep2.MonthNum Then
            compareReportTo = 1
        Else
            If Me.Period_SQ = "Q" Then rep1VPeriod = 3
            If Me.Period_SQ = "S" Then rep1VPeriod = 6
            If Me.Period_SQ = "Y" Then rep1VPeriod = 12
            If rep2.Period_SQ = "Q" Then rep2VPeriod = 3
            If rep2.Period_SQ = "S" Then rep2VPeriod = 6
            If rep2.Period_SQ = "Y" Then rep2VPeriod = 12
            If rep1VPeriod < rep2VPeriod Then
                compareReportTo = -1
            ElseIf rep1VPeriod > rep2VPeriod Then
                compareReportTo = 1
            Else
                compareReportTo = 0
            End If
        End If
    End Function
    Public Function isInPeriodStr(ByVal sPeriod As String) As Boolean
        Dim PStart, PEnd As Date
        Dim mydate As Date

        isInPeriodStr = False

        GetPeriodBound(sPeriod, PStart, PEnd)
        ' Day 28 exists in every month; Year 2023, MonthNum 5 tests 28 May, which lies within
        ' "2023-Q2".
        mydate = DateSerial(Year, MonthNum, 28)
        If mydate >= PStart And mydate <= PEnd Then isInPeriodStr = True
    End Function

    ''' <summary>
    ''' First and last day of a user period: "2023-Q2" gives 1 Apr to 30 Jun 2023, "2023-S2" 1 Jul
    ''' to 31 Dec, and a year alone ("2023", or any other letter) the whole year. A code that does
    ''' not parse gives an empty range (start after end).
    ''' </summary>
    Private Sub GetPeriodBound(ByVal sPeriod As String, ByRef PStart As Date, ByRef PEnd As Date)
        PStart = Date.MaxValue
        PEnd = Date.MinValue
        Try
            sPeriod = UCase(Trim(sPeriod))
            Dim PYear As Integer = CInt(Left(sPeriod, 4))
            Dim NbMonths As Integer = 12
            Dim PNum As Integer = 1
            If Mid(sPeriod, 6, 1) = "Q" Then
                NbMonths = 3
                PNum = CInt(Mid(sPeriod, 7))
            ElseIf Mid(sPeriod, 6, 1) = "S" Then
                NbMonths = 6
                PNum = CInt(Mid(sPeriod, 7))
            End If
            ' Rejects years outside 1901 to 2999 and numbers past December, such as "2023-Q5" (5*3
            ' = 15), which leaves the empty range set above.
            If PYear <= 1900 Or PYear >= 3000 Or PNum < 1 Or PNum * NbMonths > 12 Then Exit Sub
            PStart = DateSerial(PYear, (PNum - 1) * NbMonths + 1, 1)
            ' 1 Apr plus 3 months is 1 Jul, and one day less gives 30 Jun.
            PEnd = PStart.AddMonths(NbMonths).AddDays(-1)
        Catch ex As Exception
            PStart = Date.MaxValue
            PEnd = Date.MinValue
        End Try
    End Sub
End Class
