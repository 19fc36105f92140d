' Gathers shared helpers for the application: clearing or resetting the collection of ClsSID
' items, shutting down an external IDP manager process, showing a configurable modal message box,
' logging, and parsing dates and numbers. Most of the module converts between dates and period
' labels of the form "YYYY-Qn", "YYYY-Sn" or "YYYY-Yn". GetNearPeriod and GetLastPeriod produce
' those labels, ReportAddPeriod shifts them, and GetEndPeriodDate turns one into a day count. All
' three count months as year * 12 plus a zero-based month, then divide by the period length of 3,
' 6 or 12 months.
Imports System.Runtime.InteropServices
Imports Lantetix.Excel.Common
Imports Lantetix.Excel.Common.Utils

Module ModInit

#Region " Declaration "

    ''' <summary>
    ''' A 1-based Collection whose items are read back as ClsSID. ResetAllSID either empties it or
    ''' resets each item.
    ''' </summary>
    Public _AllSID As Collection

    Private ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger("ModInit")

    Public Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)

    Public myMainForm As FormMain

#End Region

#Region " Class Property "

    ''' <summary>
    ''' Forwards to the shared ClsUserProfile.UserProfile, so every caller sees the same instance.
    ''' </summary>
    Public ReadOnly Property UserProfile As ClsUserProfile
        Get
            Return ClsUserProfile.UserProfile
        End Get
    End Property

#End Region

#Region " Methods "

    Public Sub ResetAllSID(ByVal CloseServerId As Boolean)

        If IsNothing(_AllSID) Then Exit Sub

        ' Walks from the last index down, because Remove renumbers the items after the removed one
        ' and a forward loop would skip items. An error on one item is logged and the loop goes on
        ' with the next.
        For lCount As Integer = _AllSID.Count() To 1 Step -1
            Try
                Dim mySID As ClsSID = CType(_AllSID.Item(lCount), ClsSID)

                If CloseServerId Then
                    mySID = Nothing
                    _AllSID.Remove(lCount)
                Else
                    mySID.ResetSID()
                End If

            Catch ex As Exception
                Log.Error("ResetAllSID", ex)
            End Try
        Next

    End Sub

    Public Sub StopSocketServer()
        Try
            Log.Info("Engine - StopSocketServer - start")

            Call SocketClient.killIDPManager()

            ' Blocks the caller, checking once a second, until no process with this name remains.
            Do While Business.ProcessInfo.GetProcessCount("Lantetix.Excel.Manager.IDP.exe") <> 0
                Threading.Thread.Sleep(1000)
            Loop
            Log.Info("Engine - StopSocketServer - end")

        Catch ex As Exception
            Log.Error("StopSocketServer", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the default instance of FormMsgBox, which keeps its state between calls, so each call
    ''' sets every button's visibility again. YesNo shows Yes and No in place of OK. The form's
    ''' DialogResult is returned as an Integer.
    ''' </summary>
    Function EfMsgBox(ByVal msg As String, Optional ByVal Style As MsgBoxStyle = MsgBoxStyle.OkOnly, _
                   Optional ByVal showHelp As Boolean = True, Optional ByVal showSendReport As Boolean = False, Optional ByVal showEmailLantetix As Boolean = False, _
                   Optional ByVal showErrorLog As Boolean = False, Optional ByVal showReportLog As Boolean = False) As Integer

        FormMsgBox.Label1.Text = msg

        Dim ISYesNo As Boolean = (Style = MsgBoxStyle.YesNo)
        FormMsgBox.cmdOK.Visible = Not ISYesNo
        FormMsgBox.cmdYes.Visible = ISYesNo
        FormMsgBox.CmdNo.Visible = ISYesNo
        FormMsgBox.cmdHelpCenter.Visible = showHelp
        FormMsgBox.cmdSendDebug.Visible = showSendReport
        FormMsgBox.cmdOpenLog.Visible = showErrorLog
        FormMsgBox.cmdLogFolder.Visible = showReportLog
        FormMsgBox.linkLantetixSupportMail.Visible = False

        If showEmailLantetix Then
            FormMsgBox.linkLantetixSupportMail.Visible = True
            FormMsgBox.cmdOK.Text = "&Close"
            FormMsgBox.cmdOK.Location = New Point(FormMsgBox.Width - FormMsgBox.cmdOK.Width - 20, FormMsgBox.cmdOK.Location.Y)
        End If

        FormMsgBox.ShowDialog()

        Return FormMsgBox.DialogResult

    End Function

    Public Sub PrintDebug(ByVal txt As String, Optional Force As Boolean = False)
        If Force Then
            ' Force logs the text at Error level instead of Info.
            Log.Error(txt)
        Else
            Log.Info(txt)
        End If
    End Sub

    ''' <summary>
    ''' A Date is returned as is. A string is first tried with CDate, then read as "DD-MON-YY" or
    ''' "DD-MON-YYYY". For example, "05-MAR-23" takes "MAR" from position 4 and "23" from position 8
    ''' and gives year 2023. Blank, unparsable or other input returns the default Date.
    ''' </summary>
    Function ConvertToDateSerial(ByVal v As Object) As Date
        Try
            Select Case TypeName(v)
                Case "Date"
                    Return CDate(v)
                Case "String"
                    Try
                        If String.IsNullOrWhiteSpace(v) Then Return Nothing
                        Return CDate(v)
                    Catch ex As Exception
                        Log.Error(ex.Message, ex)
                    End Try

                    v = UCase(v)
                    Dim lMonth As Integer = 0
                    If Not Len(v) = 9 And Not Len(v) = 11 Then Return Nothing
                    ' Setting lCount to 12 ends the loop after the first ListMonth entry that
                    ' matches.
                    For lCount As Integer = 1 To 12
                        If ListMonth(lCount) = Mid(v, 4, 3) Then
                            lMonth = lCount
                            lCount = 12
                        End If
                    Next

                    If lMonth = 0 Then Return Nothing

                    Dim lYear As Integer

                    If Mid(v, 8, 1) = "-" Then
                        lYear = Mid(v, 9)
                    Else
                        lYear = Mid(v, 8)
                    End If
                    Dim lyears As Object
                    ' Two-digit years below 50 become 20xx, for example 23 gives 2023, and other
                    ' two-digit years become 19xx, for example 75 gives 1975. Four-digit years
                    ' above 1900 are kept.
                    If lYear < 50 Then
                        lyears = 2000 + lYear
                    ElseIf lYear > 1900 Then
                        lyears = lYear
                    Else
                        lyears = 1900 + lYear
                    End If

                    Return DateSerial(lyears, lMonth, Mid(v, 1, 2))

                Case Else
            End Select

        Catch ex As Exception
            Log.Error(ex.Message, ex)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Checks the characters and, through ByRef, rewrites dig so that either "," or "." becomes the
    ''' decimal separator of ciClone. For example, "1,5" becomes "1", the separator, then "5". dig
    ''' is rewritten even when the text has no digit and False is returned.
    ''' </summary>
    Function EfIsNumeric(ByRef dig As String) As Boolean
        Dim lCount As Integer
        Dim Res As String = ""
        Dim HasE As Boolean = False
        Dim HasDec As Boolean = False
        Dim HasDigit As Boolean = False

        If dig = "" Then Return False
        For lCount = 1 To Len(dig)
            Select Case Mid(dig, lCount, 1)
                Case "-", "+"
                    ' A sign may only lead the text or its exponent.
                    If lCount > 1 AndAlso UCase(Mid(dig, lCount - 1, 1)) <> "E" Then Return False
                    Res = Res & Mid(dig, lCount, 1)
                Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"
                    Res = Res & Mid(dig, lCount, 1)
                    HasDigit = True
                Case "E", "e"
                    If HasE Then Return False
                    HasE = True
                    Res = Res & Mid(dig, lCount, 1)
                Case ",", "."
                    If HasDec Then Return False
                    HasDec = True
                    Dim lChar = ciClone.NumberFormat.NumberDecimalSeparator
                    Res = Res & lChar
                Case Else
                    Return False
            End Select
        Next
        dig = Res
        If HasDigit = False Then Return False
        Return True

    End Function

    Function GetLastPeriod(ByVal Period As String) As String
        ' Goes 60 days back from today and labels that day's period. Any period letter other than
        ' Q or S is treated as Y.
        Dim LastDay As Date = Date.Today.AddDays(-60)
        Period = UCase(Period)
        If Period = "Q" Then
            Return GetNearPeriod(LastDay, Period)
        ElseIf Period = "S" Then
            Return GetNearPeriod(LastDay, Period)
        ElseIf Period = "Y" Then
            Return GetNearPeriod(LastDay, Period)
        Else
            Return GetNearPeriod(LastDay, "Y")
        End If

    End Function

    Function GetNearPeriod(ByVal MyDate As Object, Optional ByVal mode As String = "Q") As String
        Dim nMonth As Integer
        Dim nBloc As Integer

        ' An Integer argument, or a date outside 1900 to 3000, is replaced by the current time.
        If TypeOf MyDate Is Integer Then
            MyDate = Date.Now
        ElseIf MyDate < #1/1/1900# Or MyDate > #1/1/3000# Then
            MyDate = Date.Now
        End If
        mode = UCase(mode)
        Dim Nb As Integer
        If mode = "S" Then
            mode = "S"
            Nb = 6
        ElseIf mode = "Y" Then
            mode = "Y"
            Nb = 12
        Else
            mode = "Q"
            Nb = 3
        End If
        ' Counts months from year zero. For year 2023, month 5: nMonth is 24280, 24280 Mod 12 is
        ' 4, Int(4 / 3) + 1 is 2, and the result is "2023-Q2". In mode Y the block is always 1.
        nMonth = (Year(MyDate) * 12) + Month(MyDate) - 1
        nBloc = Int((nMonth Mod 12) / Nb) + 1
        GetNearPeriod = Format(Int(nMonth / 12), "0000") & "-" & mode & nBloc
    End Function

    ''' <summary>
    ''' On an error, or a year outside 1901 to 2999, the function exits and returns 0. A
    ''' four-character report such as "2023" counts as one whole year, so Nbperiod is 24288, which
    ''' is the start of 2024.
    ''' </summary>
    Function GetEndPeriodDate(ByVal Report As String) As Integer
        On Error GoTo L0
        Dim NbTmp As Integer
        Dim Nbperiod As Integer
        Dim Tmp As Integer
        Dim TMode As String

        Dim Year As Integer = Left(Report, 4)
        If Year <= 1900 Or Year >= 3000 Then Exit Function
        TMode = UCase(Mid(Report, 6, 1))
        If TMode = "Q" Then
            Tmp = 3
        ElseIf TMode = "S" Then
            Tmp = 6
        Else
            Tmp = 12
        End If
        If TMode = "" Then TMode = "Y"
        If Len(Report) = 4 Then
            NbTmp = 1
        Else
            NbTmp = Mid(Report, 7)
        End If
        Nbperiod = Year * 12 + (NbTmp - 1) * Tmp + Tmp

        ' Counts days from DateSerial(1, 1, 1) (which VB reads as 1 Jan 2001) to the first day after
        ' the period, minus one, so later periods give larger numbers. For "2023-Q2", Nbperiod is
        ' 24282, which gives DateSerial(2023, 7, 1).
        Return DateDiff(DateInterval.Day, DateSerial(1, 1, 1), DateSerial(Int(Nbperiod / 12), Nbperiod Mod 12 + 1, 1)) - 1

L0:
        Exit Function
    End Function

    ''' <summary>
    ''' Moves a period label by Nbperiod periods of its own kind. For "2023-Q4" plus 1, Nb is 24288,
    ''' which gives "2024-Q1". For "2023-Q1" minus 1, Nb is 24273, which gives "2022-Q4".
    ''' </summary>
    Function ReportAddPeriod(ByVal Report As String, ByVal Nbperiod As Integer) As String
        On Error GoTo L0
        Dim Nb As Integer
        Dim NbTmp As Integer
        Dim Tmp As Integer
        Dim TMode As String

        Dim Year As Integer = Left(Report, 4)
        If Year <= 1900 Or Year >= 3000 Then GoTo L0

        TMode = UCase(Mid(Report, 6, 1))
        If TMode = "Q" Then
            Tmp = 3
        ElseIf TMode = "S" Then
            Tmp = 6
        Else
            Tmp = 12
        End If
        If TMode = "" Then TMode = "Y"
        If Len(Report) = 4 Then
            NbTmp = 1
        Else
            NbTmp = Mid(Report, 7)
        End If
        Nb = Year * 12 + (NbTmp - 1) * Tmp + Nbperiod * Tmp
        NbTmp = Int((Nb Mod 12) / Tmp) + 1
        Return Format(Int(Nb / 12), "0000") & "-" & TMode & NbTmp
' This label is reached only through GoTo, on an error or an out-of-range year, and then the
' result is five spaces.
L0:
        ReportAddPeriod = "     "
    End Function

#End Region

End Module
