' Wraps user32 window calls: one routine activates Excel's window from its Application handle, and
' GetActiveApp names the process that owns the current foreground window. Both catch every error
' and write it to the log, and GetActiveApp then returns an empty string.
Imports log4net

Module ModActiveApp

    Private ReadOnly Log As ILog = LogManager.GetLogger("ModActiveApp")
    Public Sub BringExcelWindowToFront(ByVal xlApp As Microsoft.Office.Interop.Excel.Application)
        Try
            ' Excel exposes Hwnd as an integer, so it is wrapped in an IntPtr to fit the
            ' SetForegroundWindow declaration; the Boolean result is not checked.
            Dim lHwnd As IntPtr = New IntPtr(xlApp.Hwnd)
            SetForegroundWindow(lHwnd)
        Catch ex As Exception
            Log.Error("BringExcelWindowToFront", ex)
        End Try

    End Sub


    Delegate Function EnumWindowsProc(ByVal hwnd As IntPtr, ByVal lParam As Integer) As Integer

    Public Declare Function GetForegroundWindow Lib "user32" () As IntPtr

    Public Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As IntPtr) As Boolean

    Public Declare Function GetWindowTextLength Lib "user32.dll" Alias "GetWindowTextLengthA" (ByVal hwnd As IntPtr) As Integer

    Public Declare Function GetWindowText Lib "user32.dll" Alias "GetWindowTextA" (ByVal hwnd As IntPtr, ByVal lpString As String, ByVal cch As Integer) As Integer

    Private Declare Auto Function GetWindowThreadProcessId Lib "user32.dll" (ByVal hWnd As IntPtr, ByRef ProcessID As Integer) As Integer

    Public Function GetActiveApp() As String

        Dim hwnd As IntPtr

        Dim WinTitle As String

        Dim ProcessID As Long

        ' An empty string is both the starting result and what the catch returns when any step
        ' fails.
        GetActiveApp = ""

        Try

            hwnd = GetForegroundWindow
            Dim winLen As Integer
            winLen = GetWindowTextLength(hwnd)
            ' The buffer is one character longer than the title to leave room for the terminating
            ' null.
            WinTitle = Space(winLen + 1)
            GetWindowText(hwnd, WinTitle, Len(WinTitle))
            WinTitle = Left(WinTitle, Len(WinTitle))
            Dim proc As System.Diagnostics.Process
            Dim ProcessName As String
            ' The owner's process id comes back through the ByRef argument and is then resolved to
            ' the process name, without extension, which is the result.
            GetWindowThreadProcessId(hwnd, ProcessID)
            proc = Process.GetProcessById(ProcessID)
            ProcessName = proc.ProcessName

            GetActiveApp = ProcessName

        Catch e As Exception

            Log.Debug(e)
            GetActiveApp = ""

        End Try

    End Function
End Module
