' Runs WPF windows from a polling loop: other code records a window name and parameter with
' InvokeActivateOrOpenWPF or HasOpenWF, and ManageWPF picks the request up on its next pass.
' Requests are dispatched by name. An empty name shows the first registered window,
' "GlobalSettings" reuses one settings window, and "TheLaunchTerminalPopup" shows a fresh popup.
' MapOpenWpfWindows holds the open windows, and CleanWpf removes them.
Imports System.Windows
Imports Lantetix.Excel.Common.View

Public Class ClsWpfThread
    Public Shared MapOpenWpfWindows As New Dictionary(Of String, Window)
    Private Shared Invoke_Activated As Boolean
    Private Shared Invoke_myFormName As String
    Private Shared Invoke_myParameter As String
    Private Shared TheGlobalSettings As GlobalSettings
    Private Shared TheLaunchTerminalPopup As Lantetix.Excel.Common.View.LaunchTerminalMessageBox
    ''' <summary>
    ''' Loops until EndBackBroungTasks becomes True, checking the request flag every 200 ms and
    ''' stamping WD_ClsWpfThread on each pass, including idle ones.
    ''' </summary>
    Public Shared Sub ManageWPF()
        Invoke_Activated = False
        While EndBackBroungTasks = False
            If Invoke_Activated Then
                ' Cleared first, so that a request made while the window opens is kept for the next pass.
                Invoke_Activated = False
                OpenActivateOrOpenWPF(Invoke_myFormName, Invoke_myParameter)
            End If
            WD_ClsWpfThread = Now()
            Sleep(200)
        End While
    End Sub

    Public Shared Function HasOpenWF() As Boolean
        If MapOpenWpfWindows.Count = 0 Then
            Return False
        Else
            ' Brings the open WPF window forward on the WPF thread's next pass (an empty name), unless
            ' a request is already waiting for it.
            If Not Invoke_Activated Then Invoke_myFormName = ""
            Invoke_Activated = True
            Return True
        End If
    End Function

    ''' <summary>
    ''' The name and parameter are set before the flag is raised. If several requests arrive within
    ''' one 200 ms pass, only the last one is acted on.
    ''' </summary>
    Public Shared Sub InvokeActivateOrOpenWPF(ByVal myFormName As String, ByVal myParameter As Object)
        Invoke_myFormName = myFormName
        Invoke_myParameter = myParameter
        Invoke_Activated = True
    End Sub

    Private Shared Sub OpenActivateOrOpenWPF(ByVal myFormName As String, ByVal myParameter As Object)
        If myFormName = "" Then
            If MapOpenWpfWindows.Count <> 0 Then
                Dim aWindow As Window
                aWindow = MapOpenWpfWindows.Values.First()
                aWindow.Show()
            End If
        ElseIf myFormName = "GlobalSettings" Then
            ' Only one GlobalSettings instance is created; later requests reopen it with the new
            ' parameter.
            If IsNothing(TheGlobalSettings) Then
                TheGlobalSettings = New GlobalSettings
                MapOpenWpfWindows("GlobalSettings") = TheGlobalSettings
            End If
            MapOpenWpfWindows("GlobalSettings") = TheGlobalSettings
            StopProgressBar(Nothing)
            TheGlobalSettings.Open(myParameter)
        ElseIf myFormName = "TheLaunchTerminalPopup" Then
            ' An earlier popup is closed first, so at most one is held here.
            If Not (IsNothing(TheLaunchTerminalPopup)) Then
                TheLaunchTerminalPopup.Close()
            End If
            TheLaunchTerminalPopup = New LaunchTerminalMessageBox
            Dim msgR As MessageReport = TheLaunchTerminalPopup.ShowMessage()
            ' Only a Yes answer tells the main form to launch the terminal.
            If msgR = MessageReport.Yes Then
                myMainForm.InfoUserLaunchTerminal()
            End If
        Else

        End If
    End Sub
    ''' <summary>
    ''' Unknown names are ignored; removing the last entry makes HasOpenWF return False.
    ''' </summary>
    Public Shared Sub CleanWpf(ByVal myFormName As String)
        If MapOpenWpfWindows.ContainsKey(myFormName) Then
            MapOpenWpfWindows.Remove(myFormName)
        End If
    End Sub
End Class
