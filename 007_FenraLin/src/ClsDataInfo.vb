''' <summary>
''' What a Quick Report load has received, filled by ModLoad.LoadDataBlock for the requested fields:
''' the latest reported year of each company, overall and per source, and the latest interim
''' report. The "best year" of a LAST-Y period is read from it.
''' </summary>
Public Class ClsDataInfo

    Private Shared ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger("ClsDataInfo")

    ' Latest historic year by company code, and by company code & "_" & source.
    Private CompanyBestYear As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
    Private SourceBestYear As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
    Private MaxInterimReport As New ClsPeriodReport

    ''' <summary>
    ''' Records a year received for a company. Only historic years count (IsYearDependent 1 and
    ''' the yearly time series 4); estimates and the -1 of current values are left out.
    ''' </summary>
    Public Sub SetSourceYear(ByRef myQR As ClsQuickReport, ByVal myYear As Integer, ByVal EfCode As String, ByVal Source As String, ByVal IsYearDependent As Integer)
        If myYear <= 1900 Or myYear >= 3000 Then Exit Sub
        If IsYearDependent <> 1 And IsYearDependent <> 4 Then Exit Sub

        KeepMax(CompanyBestYear, EfCode, myYear)
        KeepMax(SourceBestYear, EfCode & "_" & SourceKey(Source), myYear)
    End Sub

    ''' <summary>
    ''' Records an interim report received, in the server's form YYYYMMMx, and keeps the latest.
    ''' </summary>
    Public Sub SetInterimReport(ByVal Report As String, ByVal EfCode As String)
        Dim myReport As New ClsPeriodReport
        myReport.InitServerPeriod(Report)
        If myReport.Year <= 1900 Then Exit Sub
        If MaxInterimReport.Year = 0 OrElse MaxInterimReport.compareReportTo(myReport) = -1 Then
            MaxInterimReport = myReport
        End If
    End Sub

    ''' <summary>
    ''' The latest interim report received; its Year is 0 when none was.
    ''' </summary>
    Public Function HasInterimMaxReport() As ClsPeriodReport
        Return MaxInterimReport
    End Function

    ''' <summary>
    ''' The year most companies of the report have as their latest historic year (the later one on
    ''' a tie). Without any year received it is the last year.
    ''' </summary>
    Public Function GetGlobalBestYear() As Integer
        Dim counts As New Dictionary(Of Integer, Integer)
        For Each y As Integer In CompanyBestYear.Values
            If counts.ContainsKey(y) Then counts(y) += 1 Else counts.Add(y, 1)
        Next
        If counts.Count = 0 Then Return Today.Year - 1

        Dim best As Integer = 0
        For Each kv In counts
            If best = 0 OrElse kv.Value > counts(best) OrElse (kv.Value = counts(best) And kv.Key > best) Then best = kv.Key
        Next
        Return best
    End Function

    ''' <summary>
    ''' The latest historic year of one company for one source (a provider or currency source code
    ''' such as WVB, REU, MorningStar, S&amp;P or Lantetix Analytics). "HIS", "Default" or an empty
    ''' source, and a source with no year, give the company's latest year of any source; a company
    ''' with no year gives the global best year.
    ''' </summary>
    Public Function GetSourceBestYear(ByVal Source As String, ByVal EfCode As String) As Integer
        Dim key As String = SourceKey(Source)
        If key <> "" AndAlso SourceBestYear.ContainsKey(EfCode & "_" & key) Then
            Return SourceBestYear(EfCode & "_" & key)
        End If
        If CompanyBestYear.ContainsKey(EfCode) Then Return CompanyBestYear(EfCode)
        Log.Debug("GetSourceBestYear: no year for " & EfCode & " / " & Source)
        Return GetGlobalBestYear()
    End Function

    ''' <summary>
    ''' One key per provider, whether it is named by the dictionary (IN, REUTERS, FACTSET...), by the
    ''' Last-Y pivot list (Lantetix Analytics, MorningStar...) or by a currency source code (REU,
    ''' FAC...). FactSet data is labelled MorningStar, so both share a key.
    ''' </summary>
    Private Function SourceKey(ByVal Source As String) As String
        Dim s As String = UCase(Trim(If(Source, "")))
        If s = "" Or s = "HIS" Or s.StartsWith("DEFAULT") Then Return ""
        If s = "IN" Or s = "ANA" Or s = "LANTETIX ANALYTICS" Or s = "JALTAREL" Then Return "IN"
        If s.StartsWith("REU") Or s = "RES" Then Return "REU"
        If s = "FACTSET" Or s = "FAC" Or s = "MORNINGSTAR" Or s = "MST" Then Return "MST"
        Return s
    End Function

    Private Shared Sub KeepMax(ByVal table As Dictionary(Of String, Integer), ByVal key As String, ByVal myYear As Integer)
        If Not table.ContainsKey(key) OrElse table(key) < myYear Then table(key) = myYear
    End Sub

End Class
