' Gathers the module-wide helpers of the tray application: it places WinForms and WPF windows over
' the Excel window that owns a job, works out fiscal estimation years from dates or relative
' codes, and reads or writes registry keys for add-in loading, browser extension settings, partner
' modes, the uninstall icon and a URL protocol. It also reports the installed and latest package
' versions, builds a system-info string, and opens or truncates log files. The read-only path
' fields are computed once, when the module is first touched, and they are initialised in
' declaration order. Several routines read or change the shared user profile held by ModInit. The
' registry helpers log their failures rather than throw, so a caller sees a False, an empty string
' or a fallback setting instead of an exception.
Imports System.Threading
Imports Microsoft.Win32
Imports Squirrel
Imports Lantetix.Excel.Common.View
Imports Lantetix.Excel.Common
Imports System.IO
Imports Lantetix.Excel.Common.Utils
Imports Lantetix.Excel.Common.Model
Imports Lantetix.Excel.Common.Business
Imports System.Windows
Module ModSettings
    ''' <summary>
    ''' Win32 call that fills the screen rectangle of a window handle and returns False on failure;
    ''' OnOpenWindows and OnOpenWindowsWPF then fall back to the primary screen's working area.
    ''' </summary>
    Public Declare Ansi Function GetWindowRect Lib "user32.dll" (ByVal hWnd As IntPtr,
            ByRef lpRect As RECT_STRUCT) As Boolean

    ''' <summary>
    ''' Mirrors the Win32 RECT layout that GetWindowRect writes into, so the field order left, top,
    ''' right, bottom must not change or the coordinates arrive swapped.
    ''' </summary>
    Public Structure RECT_STRUCT
        Public left As Integer
        Public top As Integer
        Public right As Integer
        Public bottom As Integer
    End Structure

    ''' <summary>
    ''' Must stay declared above the path fields below, because module fields initialise in textual
    ''' order and GetConfigStringValue logs through this logger while ENVIRONMENT_CONFIG is being
    ''' built.
    ''' </summary>
    Private ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger("ModSettings")

    ''' <summary>
    ''' Read once from the app settings; getLatestVersion compares it with "Debug", ignoring case,
    ''' to skip scanning the install folders.
    ''' </summary>
    Public ReadOnly ENVIRONMENT_CONFIG As String = GetConfigStringValue("Environment")
    Public ReadOnly ENGINE_LOG_PATH As String = GetEngineLogPath()
    ''' <summary>
    ''' Holds the JSON file that OpenUploadPortfolioErrorFile opens; the helper returns Object,
    ''' which is converted to String here.
    ''' </summary>
    Public ReadOnly UPLOAD_PF_PATH As String = GetUploadPortfolioErrorsPath()
    ''' <summary>
    ''' Cache for FunctionsLogPath, filled on first read.
    ''' </summary>
    Private _functionsLofPath As String
    Public ReadOnly Property FunctionsLogPath As String
        Get
            ' Computes the path lazily the first time the cache is empty and reuses it afterwards,
            ' so the Logs folder is resolved only on demand.
            If (_functionsLofPath.IsEmpty()) Then
                _functionsLofPath = GetFunctionsModuleLogPath()
            End If
            Return _functionsLofPath
        End Get
    End Property

    Private Function GetEngineLogPath() As String
        ' The engine log sits in the Logs folder and is named after the executable without its
        ' extension, plus ".log".
        Return Path.Combine(AppFolder.getFolder(AppFolder.folderTags.Logs), Constant.removeExe("FenraLin.exe") & ".log")
    End Function


    Private Function GetUploadPortfolioErrorsPath() As Object
        Return Path.Combine(AppFolder.getFolder(AppFolder.folderTags.UploadError), "uploadPortfolio_Errors.json")
    End Function
    Private Function GetFunctionsModuleLogPath() As String
        Dim logPath As String = Path.Combine(AppFolder.getFolder(AppFolder.folderTags.Logs), "Lantetix.Excel.Functions.dll.log")
        Return logPath
    End Function
    ''' <summary>
    ''' Clears the caller's reference on every path: the parameter is ByRef and the Finally sets it
    ''' to Nothing, even after a failure that has only been logged.
    ''' </summary>
    Public Sub RCO(ByRef obj As Object)
        Try
            If IsNothing(obj) Then
                Exit Sub
            End If
            Dim i As Integer = 0
            ' ReleaseComObject returns the remaining reference count of the runtime wrapper, so
            ' looping until it reaches 0 drops every reference the process holds on that COM
            ' object, not just one.
            Do
                i = System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
            Loop While i > 0
        Catch e As Exception
            Log.Warn("RCO", e)
        Finally
            obj = Nothing
        End Try
    End Sub

    Private lockTerminalActif As New Object()
    Public IESkypeAddinAsBeenDisabled As Boolean = False



    ''' <summary>
    ''' Sets InternetStatus from the machine's network: -1 (offline) makes JobExecute refuse every
    ''' job but SHOWLOGIN and CLOSEXLA, and the tray icon shows it.
    ''' </summary>
    Public Sub RefreshInternetStatus()
        Dim tmpVal As Boolean
        tmpVal = My.Computer.Network.IsAvailable
        Mod_WebQuery.InternetStatus = If(tmpVal, Mod_WebQuery.INTERNET_ON, Mod_WebQuery.INTERNET_OFF)
        RefreshNotifyIconStatus()
    End Sub

#Region "OnSize_ ?"

    ''' <summary>
    ''' While a form is active it is pinned above other windows and the circular progress bar is
    ''' stopped; OnDeactivateForm undoes the pinning.
    ''' </summary>
    Public Sub OnActivateForm(ByRef MyForm As Form)

        MyForm.TopMost = True
        ModCircleBar.StopProgressBar(Nothing)
    End Sub

    Public Sub OnDeactivateForm(ByRef MyForm As Form)

        MyForm.TopMost = False
    End Sub
    ''' <summary>
    ''' Closing any form routes through the job's OutputCancel with an empty text and False.
    ''' </summary>
    Public Sub OnClosingForm(ByRef myForm As Form, ByRef myJob As ClsJob, ByRef e As System.ComponentModel.CancelEventArgs)
        myJob.OutputCancel("", False)
    End Sub

    ''' <summary>
    ''' Shows a WinForms form positioned relative to the job's Excel window. If the job or its
    ''' handle is missing, or GetWindowRect fails, the primary screen's working area is used
    ''' instead.
    ''' </summary>
    Public Sub OnOpenWindows(ByVal myForm As Form, ByRef myJob As ClsJob, Optional CloseProgressBar As Boolean = True)
        myForm.BringToFront()
        ' TopMost is switched on here to bring the form above Excel and switched off again at the
        ' end, so the form surfaces without staying pinned over other applications.
        myForm.TopLevel = True
        myForm.TopMost = True
        myForm.ShowInTaskbar = True
        If CloseProgressBar Then
            ModCircleBar.StopProgressBar(Nothing)
        End If

        Dim ScreenRectangle As RECT_STRUCT
        Try
            'take Excel HWND
            If IsNothing(myJob) OrElse IsNothing(myJob.hWnd) Then
                ScreenRectangle = GetRectanglePrimaryScreen()
            Else
                ' The stored handle is converted to Long before wrapping it in an IntPtr, which
                ' keeps 64-bit handle values intact.
                Dim myHandle As New IntPtr(CLng(myJob.hWnd))
                Dim ret = GetWindowRect(myHandle, ScreenRectangle)
                If Not ret Then
                    ScreenRectangle = GetRectanglePrimaryScreen()
                End If
            End If
            ' Manual start position is required, otherwise WinForms would ignore the Top and Left
            ' values set below.
            myForm.StartPosition = FormStartPosition.Manual

            ' The name tests run in this order, so a name that contains both "Wizard" and
            ' "FormIndex" takes the wizard branch. Each special form is centred vertically and
            ' pushed right by a fixed offset. For example, with the rectangle top at 0, bottom at
            ' 1000 and a form 600 high, a wizard gets Top = 0 + (1000-600)/2 + 15 = 215 and Left =
            ' rect.left + 15.
            If myForm.Name.Contains("Wizard") Then
                myForm.Top = ScreenRectangle.top + ((ScreenRectangle.bottom - ScreenRectangle.top) - myForm.Height) / 2 + 15
                myForm.Left = ScreenRectangle.left + 15
            ElseIf myForm.Name.Contains("DataParameter") Then
                myForm.Top = ScreenRectangle.top + ((ScreenRectangle.bottom - ScreenRectangle.top) - myForm.Height) / 2
                myForm.Left = ScreenRectangle.left + 100

            ElseIf myForm.Name.Contains("FormIndex") Then
                myForm.Top = ScreenRectangle.top + ((ScreenRectangle.bottom - ScreenRectangle.top) - myForm.Height) / 2
                myForm.Left = ScreenRectangle.left + 300
            ElseIf (ScreenRectangle.bottom - ScreenRectangle.top) > myForm.Height Then
                myForm.Top = ScreenRectangle.top + ((ScreenRectangle.bottom - ScreenRectangle.top) - myForm.Height) / 2
                myForm.Left = ScreenRectangle.left + ((ScreenRectangle.right - ScreenRectangle.left) - myForm.Width) / 2

            Else
                myForm.Top = ScreenRectangle.top
                myForm.Left = ScreenRectangle.left + ((ScreenRectangle.right - ScreenRectangle.left) - myForm.Width) / 2

            End If

            Dim resolutionScreen As Utils.ScreenResolution = WpfScreen.GetScreenResolution()
            ' A form taller than the screen resolution is shrunk to 40 pixels less than that
            ' height and moved to the window's top. Otherwise it is only nudged down so it never
            ' starts above the window.
            If (IsNotNothing(resolutionScreen) AndAlso (resolutionScreen.Height < myForm.Height)) Then
                myForm.Height = resolutionScreen.Height - 40
                myForm.Top = ScreenRectangle.top
            ElseIf myForm.Top < ScreenRectangle.top Then
                myForm.Top = ScreenRectangle.top
            End If
        Catch e As Exception
            Log.Warn("OnOpenWindows(" & myForm.Name & ")", e)
            ' If anything above throws, the form falls back to WinForms screen centring, and the
            ' code after the Try still shows it.
            myForm.StartPosition = FormStartPosition.CenterScreen
        End Try
        myForm.TopMost = False
        myForm.Visible = True
    End Sub

    ''' <summary>
    ''' WPF counterpart of OnOpenWindows. It always centres over the reference rectangle and then
    ''' clamps the window so its bottom and right edges stay within the screen resolution.
    ''' </summary>
    Public Sub OnOpenWindowsWPF(ByVal myWindows As Window, ByRef myJob As ClsJob)
        'take Excel HWND
        Dim ScreenRectangle As RECT_STRUCT
        Try
            If IsNothing(myJob) OrElse IsNothing(myJob.hWnd) Then
                ScreenRectangle = GetRectanglePrimaryScreen()
            Else
                Dim myHandle As New IntPtr(CLng(myJob.hWnd))
                Dim ret = GetWindowRect(myHandle, ScreenRectangle)
                If Not ret Then
                    ScreenRectangle = GetRectanglePrimaryScreen()
                End If
            End If

            myWindows.WindowStartupLocation = WindowStartupLocation.Manual
            If (ScreenRectangle.bottom - ScreenRectangle.top) > myWindows.Height Then
                ' Centre computed as the midpoint of the rectangle minus half the window. For
                ' example, left 100, right 1300 and width 800 give Left = (100+1300-800)/2 = 300.
                myWindows.Top = (ScreenRectangle.top + ScreenRectangle.bottom - myWindows.Height) / 2
                myWindows.Left = (ScreenRectangle.left + ScreenRectangle.right - myWindows.Width) / 2
            Else
                myWindows.Top = ScreenRectangle.top
                myWindows.Left = ScreenRectangle.left
            End If
            Dim resolutionScreen As Utils.ScreenResolution = WpfScreen.GetScreenResolution()

            If (IsNotNothing(resolutionScreen) AndAlso resolutionScreen.Height < myWindows.Height) Then
                ' MinHeight is lowered together with Height; otherwise a larger MinHeight set on
                ' the window would keep it taller than the screen.
                myWindows.MinHeight = resolutionScreen.Height - 40
                myWindows.Height = resolutionScreen.Height - 40
                myWindows.Top = 0
            ElseIf myWindows.Top < 0 Then
                myWindows.Top = 0
            ElseIf myWindows.Top + myWindows.Height > resolutionScreen.Height Then
                myWindows.Top = resolutionScreen.Height - myWindows.Height
            End If

            ' Pulls the window left when its right edge would pass the screen width, e.g. Left
            ' 1500 with width 800 on a 1920-wide screen becomes 1120.
            If myWindows.Left + myWindows.Width > resolutionScreen.Width Then
                myWindows.Left = resolutionScreen.Width - myWindows.Width
            End If
        Catch e As Exception
            Log.Warn("OnOpenWindows(" & myWindows.Name & ")", e)
            myWindows.WindowStartupLocation = WindowStartupLocation.CenterScreen
        End Try

        ' These run even after a failed placement, so the window is always activated, made topmost
        ' and made visible.
        myWindows.Activate()
        myWindows.Topmost = True
        myWindows.Focus()
        myWindows.Visibility = Visibility.Visible

    End Sub


    ''' <summary>
    ''' Uses the working area, which excludes the taskbar, so the centred windows are not placed
    ''' under it.
    ''' </summary>
    Private Function GetRectanglePrimaryScreen() As RECT_STRUCT
        'other method
        Dim r = Screen.PrimaryScreen.WorkingArea
        Return New RECT_STRUCT With {
            .left = r.Left,
            .top = r.Top,
            .bottom = r.Bottom,
            .right = r.Right
        }
    End Function


#End Region

    ''' <summary>
    ''' Provided a date text or a relative date code (CWS, CMS, CYS, TODAY), returns the estimation year to be used
    ''' </summary>
    ''' <param name="EstDate">Date text or relative date code. </param>
    ''' <returns>The base estimation year, or the year FY years after it</returns>
    ''' 
    Public Function TSEstimates(ByVal EstDate As Object, ByVal FY As Integer)
        ' Year starts as the first four characters and is then reassigned, as a String or as an
        ' Integer year, depending on the branch taken.
        Dim Backend As Integer
        Dim Year As Object
        Dim P As Integer
        Dim SplitRight As String
        Dim TempDate As DateTime

        Try
            Year = Mid(CStr(EstDate), 1, 4)

        Catch
            Year = 0
        End Try

        If TypeOf Year Is String Then
            ' The code is the part before the first "-". The last character picks the unit, and P
            ' is the text between "-" and that last character. For example, "CMS-3M" gives code
            ' "CMS", unit "M" and P = 3, so the date moves back three months from today. A bare
            ' code ending in "S", such as "CWS", skips P and uses today.
            Year = Split(CStr(EstDate), "-")(0)
            SplitRight = Right(CStr(EstDate), 1)
            If SplitRight <> "S" Then
                Try
                    ' If the text has no second segment or its number is not numeric, P falls back
                    ' to 0, which leaves the date at today for the relative codes.
                    P = Mid(Split(CStr(EstDate), "-")(1), 1, Len(Split(CStr(EstDate), "-")(1)) - 1)
                Catch
                    P = 0
                End Try
            End If

            If Year.contains("CWS") Then
                If SplitRight.Contains("W") Then
                    EstDate = DateAdd(DateInterval.WeekOfYear, -P, Today)
                    Year = DateAndTime.Year(CDate(EstDate))
                Else
                    EstDate = Today
                    Year = DateAndTime.Year(CDate(EstDate))
                End If

            ElseIf Year.contains("CMS") Then
                If SplitRight.Contains("M") Then
                    EstDate = DateAdd(DateInterval.Month, -P, Today)
                    Year = DateAndTime.Year(CDate(EstDate))
                ElseIf SplitRight.Contains("Q") Then
                    EstDate = DateAdd(DateInterval.Quarter, -P, Today)
                    Year = DateAndTime.Year(CDate(EstDate))
                Else
                    EstDate = Today
                    Year = DateAndTime.Year(CDate(EstDate))
                End If

            ElseIf Year.contains("CYS") Then
                If SplitRight.Contains("Y") Then
                    EstDate = DateAdd(DateInterval.Year, -P, Today)
                    Year = DateAndTime.Year(CDate(EstDate))
                Else
                    EstDate = Today
                    Year = DateAndTime.Year(CDate(EstDate))
                End If
            ElseIf Year.contains("TODAY") Or Year.contains("Today") Then
                If SplitRight.Contains("D") Then
                    EstDate = DateAdd(DateInterval.DayOfYear, -P, Today)
                    Year = DateAndTime.Year(CDate(EstDate))
                Else
                    EstDate = Today
                    Year = DateAndTime.Year(CDate(EstDate))
                End If
            Else
                Try
                    ' Any other text is treated as a date. If conversion fails, the function
                    ' returns 0 instead of a year, so callers must handle 0.
                    EstDate = ModCommon.ConvertIsoDateToDmy(EstDate)
                    Year = DateAndTime.Year(CDate(EstDate))
                Catch
                    TSEstimates = 0
                    Exit Function
                End Try
            End If
        End If

        ' The cutoff is the first Saturday on or after 1 July of the resolved year. Dates after it
        ' belong to that year's estimation base, and dates on or before it belong to the previous
        ' year's.
        TempDate = New DateTime(CInt(Year), 7, 1)
        While TempDate.DayOfWeek <> DayOfWeek.Saturday
            TempDate = DateAdd(DateInterval.Day, 1, TempDate)
        End While

        If EstDate > TempDate Then
            Backend = CInt(Year)
        Else
            ' For example, a date in March of year N is before the cutoff, so Backend = N-1, and
            ' FY = 2 then returns N+1.
            Backend = CInt(Year - 1)
        End If

        Dim Front01 As Integer = Backend + 1
        Dim Front02 As Integer = Backend + 2
        Dim Front03 As Integer = Backend + 3

        ' FY 1 to 3 return the base year plus 1 to 3; any other FY, including 0 or negatives,
        ' returns the base year itself.
        If FY = 1 Then
            TSEstimates = Front01
        ElseIf FY = 2 Then
            TSEstimates = Front02
        ElseIf FY = 3 Then
            TSEstimates = Front03
        Else
            TSEstimates = Backend
        End If
    End Function

    ''' <summary>
    ''' Same cutoff rule as TSEstimates, but always applied to today. For example, on any day in
    ''' August after the first Saturday of July the base is the current year, and FY = 1 gives the
    ''' next year.
    ''' </summary>
    Public Function YearEstimates(Optional ByRef FY As Integer = 0)
        Dim YearBackend As Integer
        Dim YearFrontOne As Integer
        Dim YearFrontTwo As Integer
        Dim YearFrontThree As Integer
        Dim Ints As DateTime

        Ints = New DateTime(Now.Year, 7, 1)
        While Ints.DayOfWeek <> DayOfWeek.Saturday
            Ints = DateAdd(DateInterval.Day, 1, Ints)
        End While

        If Today > Ints Then
            YearBackend = Now.Year
        Else
            YearBackend = (Now.Year - 1)
        End If

        YearFrontOne = YearBackend + 1
        YearFrontTwo = YearBackend + 2
        YearFrontThree = YearBackend + 3

        If FY = 1 Then
            YearEstimates = YearFrontOne
        ElseIf FY = 2 Then
            YearEstimates = YearFrontTwo
        ElseIf FY = 3 Then
            YearEstimates = YearFrontThree
        Else
            YearEstimates = YearBackend
        End If
    End Function

    Public Sub SoundAlert()
        ' Beeps only when the user profile has not turned sound alerts off.
        If ModInit.UserProfile.DisableSoundAlert = False Then
            Beep()
        End If
    End Sub

    Public Sub DisableIESkypeAddin()
        ' Acts only for connection mode 1, and only when the browser extension's key exists under
        ' the local machine hive.
        If ModInit.UserProfile.ConnectionMode = 1 Then

            Dim RegistryPath As String = "SOFTWARE\Microsoft\Internet Explorer\Extensions\{898EA8C8-E7FF-479B-8935-AEC46303B9E5}"
            Dim key1 = My.Computer.Registry.LocalMachine.OpenSubKey(RegistryPath)
            If IsNothing(key1) = False Then

                Dim myValueNames As String() = key1.GetValueNames()
                If IsNothing(myValueNames) = False Then
                    DisableAddinSkype()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' For each of the two extension GUIDs, the per-user Settings key gets Flags = 1 and Version =
    ''' "*". A missing key is created through WriteInRegistry; a key that already has Flags = 1 is
    ''' left as is.
    ''' </summary>
    Public Sub DisableAddinSkype()
        Dim RegistryPath1 As String = "Software\Microsoft\Windows\CurrentVersion\Ext\Settings\{898EA8C8-E7FF-479B-8935-AEC46303B9E5}"
        Dim RegistryPath2 As String = "Software\Microsoft\Windows\CurrentVersion\Ext\Settings\{AE805869-2E5C-4ED4-8F7B-F1F7851A4497}"
        Dim key1 As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath1)
        Dim key2 As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath2)


        If Not IsNothing(key1) Then
            If Not IsNothing(key1.GetValue("Flags")) Then
                ' OpenSubKey without the writable argument opens the key read-only, so SetValue
                ' raises UnauthorizedAccessException. The catch then rewrites the values through
                ' WriteInRegistry, which opens the key with write access.
                If key1.GetValue("Flags") <> 1 Then
                    Try
                        key1.SetValue("Flags", 1)
                        key1.SetValue("Version", "*")

                    Catch e As UnauthorizedAccessException
                        Log.Error("DisableAddinSkype", e)
                        WriteInRegistry(RegistryPath1, key1)

                    End Try

                End If
            End If

            ' The flag is raised only when the key already existed, not when WriteInRegistry had
            ' to create it.
            IESkypeAddinAsBeenDisabled = True
        Else
            WriteInRegistry(RegistryPath1, key1)
        End If

        If Not IsNothing(key2) Then
            If Not IsNothing(key2.GetValue("Flags")) Then
                If key2.GetValue("Flags") <> 1 Then
                    Try

                        key2.SetValue("Flags", 1)
                        key2.SetValue("Version", "*")
                    Catch e As UnauthorizedAccessException
                        Log.Error("DisableAddinSkype", e)
                        WriteInRegistry(RegistryPath2, key2)

                    End Try
                End If
            End If

            IESkypeAddinAsBeenDisabled = True
        Else
            WriteInRegistry(RegistryPath2, key2)
        End If

    End Sub

    ''' <summary>
    ''' CreateSubKey opens the key writable, or creates it if absent. The ByRef key receives that
    ''' new handle, replacing the caller's read-only or Nothing reference. Failures are only logged.
    ''' </summary>
    Public Sub WriteInRegistry(ByRef name As String, ByRef key As Microsoft.Win32.RegistryKey)
        Try
            key = My.Computer.Registry.CurrentUser.CreateSubKey(name)
            key.SetValue("Flags", 1)
            key.SetValue("Version", "*")
        Catch e As Exception
            Log.Error("WriteInRegistry", e)
        End Try
    End Sub

    ''' <summary>
    ''' Deleting both per-user Settings keys removes the values written by DisableAddinSkype.
    ''' </summary>
    Public Sub EnableIESkypeAddin()
        Dim RegistryPath1 As String = "Software\Microsoft\Windows\CurrentVersion\Ext\Settings\{898EA8C8-E7FF-479B-8935-AEC46303B9E5}"
        Dim RegistryPath2 As String = "Software\Microsoft\Windows\CurrentVersion\Ext\Settings\{AE805869-2E5C-4ED4-8F7B-F1F7851A4497}"

        Try
            My.Computer.Registry.CurrentUser.DeleteSubKey(RegistryPath1)
            My.Computer.Registry.CurrentUser.DeleteSubKey(RegistryPath2)
        Catch e As Exception
            Log.Error("EnableIESkypeAddin", e)
        End Try
    End Sub

    ''' <summary>
    ''' First Install must be based on  IPT Registry  key 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetIsLantetixPartner()
        ' Records the partner setting from the terminal detection. A detected terminal also
        ' enables auto-login both in the stored settings and in the live user profile, and any
        ' exception records "NO".
        Try
            If IsTerminalLantetixInstalled() Then
                Log.Debug("SetIsLantetixPartner : FirstInstall -> Mode Lantetix")
                RegEfFull.SetSettingValue("EfPartner", "Lantetix")
                RegEfFull.SetSettingValue("EfSettingsAutoL", "YES")
                ModInit.UserProfile.AutoLogin = True
            Else
                RegEfFull.SetSettingValue("EfPartner", "NO")
            End If

        Catch e As Exception
            Log.Error("RegisterAsLantetixPartner", e)
            RegEfFull.SetSettingValue("EfPartner", "NO")
        End Try
    End Sub

    ''' <summary>
    ''' First Install must be based on  IPT Registry  key 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetIsIMPartner()
        Try
            ' IM mode needs both a detected terminal and the RTD server mode flag; anything else,
            ' including an exception, stores "NO".
            If IsTerminalLantetixInstalled() AndAlso IsIPTisOnRTDServerMode() Then
                Log.Debug("SetIsIMPartner : FirstInstall -> Mode IM")
                RegEfFull.SetSettingValue("EfPartnerIM", "YES")
                ModInit.UserProfile.AutoLogin = True
            Else
                RegEfFull.SetSettingValue("EfPartnerIM", "NO")
            End If

        Catch e As Exception
            Log.Error("SetIsIMPartner", e)
            RegEfFull.SetSettingValue("EfPartnerIM", "NO")
        End Try
    End Sub

    Public Sub RegisterIconForUninstall()
        Log.Debug("RegisterIconForUninstall")
        Try
            ' The uninstall entry is keyed by the assembly name and is only updated when it
            ' already exists; nothing is created here.
            Dim RegistryPath As String = "Software\Microsoft\Windows\CurrentVersion\Uninstall\" & My.Application.Info.AssemblyName
            Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(RegistryPath, True)

            If IsNothing(key) = False Then
                ' The icon is taken from app.ico one folder above the RTD module folder, and
                ' GetFullPath resolves the ".." into an absolute path.
                Dim icoPath As String = System.IO.Path.GetFullPath(Path.Combine(AppFolder.getFolder(AppFolder.folderTags.RtdModule), "..\app.ico"))
                key.SetValue("DisplayIcon", icoPath)
                Log.Info("Ico Path included in the registry: " & icoPath)
            End If
        Catch e As Exception
            Log.Warn("RegisterIconForUninstall", e)
        End Try
    End Sub


    ''' <summary>
    ''' Checks whether the terminal is running or installed
    ''' </summary>
    ''' <remarks></remarks>
    Public Function IsTerminalLantetixInstalled() As Boolean
        'IPT
        Try
            ' Returns True on the first of five checks that succeeds, in this order: the terminal
            ' process running, the server installed, a per-user uninstall entry, the CLSID under
            ' the local machine hive, then the same CLSID under the current user. Exceptions count
            ' as not installed.
            If RegEfFull.isIPTRunning() Then
                Return True
            End If

            If RegEfFull.isServerInstalled() Then
                Return True
            End If

            Dim Ontrade As String = "Software\Microsoft\Windows\CurrentVersion\Uninstall\Ontrade"
            Dim CLSID_Ontrade As String = "SOFTWARE\Classes\CLSID\{53387750-7A95-4F5E-B1CC-0B65BB58430E}" 'View on iExplorer  = ontrade.browserhelperobject.ces

            Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(Ontrade)
            Dim keyInstall = Not IsNothing(key)
            If keyInstall = True Then
                key.Close()
                Return keyInstall
            End If

            key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(CLSID_Ontrade)
            keyInstall = Not IsNothing(key)
            If keyInstall = True Then
                key.Close()
                Return keyInstall
            End If

            key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(CLSID_Ontrade)
            keyInstall = Not IsNothing(key)
            If keyInstall = True Then
                key.Close()
                Return keyInstall
            End If
        Catch e As Exception
            Log.Warn("IsTerminalLantetixInstalled", e)
        End Try


        Return False
    End Function

    Public Function IsIPTisOnRTDServerMode() As Boolean
        Try
            Dim RegistryValue As String = "SOFTWARE\Lantetix\ontrade\Startup"
            Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(RegistryValue)
            Dim keyExists As Boolean = Not IsNothing(key)
            If keyExists Then
                ' Only a value stored as the string "1" counts. A numeric registry value is boxed
                ' as an Integer and compares unequal to the string, giving False.
                Dim iptOnRTDserverMode = key.GetValue("RTDServerMode")
                If Not iptOnRTDserverMode Is Nothing Then
                    If iptOnRTDserverMode.Equals("1") Then
                        key.Close()
                        Return True
                    Else
                        key.Close()
                        Return False
                    End If
                End If
            End If
        Catch e As Exception
            Log.Warn("IsIPTisOnRTDServerMode", e)
        End Try

        Return False
    End Function

    Public Function IsXlaRegistred() As Boolean
        Try
            ' Excel keeps auto-loaded add-ins in the OPEN, OPEN1 and similar values under Options
            ' for its version. Each value is stripped of quotes and compared, ignoring case, with
            ' the add-in's full path.
            Dim RegistryValue As String = "Software\Microsoft\Office\" & Utils.ExcelWrapper.GetExcelVersion() & "\Excel\Options"
            Dim key As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey(RegistryValue)
            If IsNothing(key) Then Return False
            Dim myValueNames As String() = key.GetValueNames()
            For Each valueName As String In myValueNames
                Try
                    If valueName.StartsWith("open", Mod_Constants.IgnoreCase) Then
                        Dim value As String = key.GetValue(valueName).ToString.Replace("""", "")
                        If (ModXlPush.EFFULL_FULLPATH.Equals(value, Mod_Constants.IgnoreCase)) Then
                            Return True
                        End If
                    End If
                Catch e As Exception
                    ' A value that cannot be read is logged and skipped, so one bad entry does not
                    ' stop the search.
                    Log.Warn("It was not possible to verify the value: " & valueName, e)
                End Try
            Next
        Catch e As Exception
            Log.Error("IsXlaRegistred", e)
        End Try

        Return False
    End Function

    Public Sub RemoveXLAStart()
        Dim RegistryValue As String = "Software\Microsoft\Office\" & Utils.ExcelWrapper.GetExcelVersion() & "\Excel\Options"
        ' Opened writable because matching OPEN values are deleted. A missing Options key leaves
        ' nothing to remove.
        Dim key As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey(RegistryValue, True)
        If IsNothing(key) Then Exit Sub
        Try
            Dim myValueNames As String() = key.GetValueNames()
            For Each valueName As String In myValueNames
                Try
                    If valueName.StartsWith("open", Mod_Constants.IgnoreCase) Then
                        Dim value As String = key.GetValue(valueName).ToString.Replace("""", "")
                        ' Removes every OPEN value whose unquoted text contains the add-in file
                        ' name after its first character, as a full path does, whatever folder it
                        ' points to.
                        If (value.IndexOf("EfFull.xla", Mod_Constants.IgnoreCase) > 0) Then
                            key.DeleteValue(valueName)
                        End If
                    End If
                Catch e As Exception
                    Log.Warn("It was not possible to verify the value: " & valueName, e)
                End Try
            Next
        Catch e As Exception
            Log.Error("AddXLAStart", e)
        Finally
            key.Close()
            key = Nothing
        End Try
    End Sub

    Public Sub CleanRegistry()
        Dim vbsFullPath As String
        Try
            vbsFullPath = Path.Combine(AppFolder.getFolder(AppFolder.folderTags.Batch), "Clean_XL_Registry.vbs")
            If File.Exists(vbsFullPath) Then
                ' Process.Start returns without waiting for the script, so the log line below only
                ' records that it was launched.
                Process.Start(vbsFullPath)
                Log.Info("Registry is clean")
            End If
        Catch e As Exception
            Log.Error("CleanRegistry: " & vbsFullPath, e)

        End Try
    End Sub

    ''' <summary>
    ''' Registers a per-user URL protocol under Software\Classes. The key holds an empty "URL
    ''' Protocol" value and a description, a default icon taken from the handler exe, and a
    ''' shell\open\command that passes the clicked URL as "%1". It returns True only if every write
    ''' succeeded.
    ''' </summary>
    Public Function registerProtocolHandler() As Boolean
        Dim PROTOCOL_NAME As String = "lantetixXL"
        Dim PROTOCOL_PATH As String = "SOFTWARE\Classes"
        Dim sURLProtocolPath As String = Path.Combine(AppFolder.getFolder(AppFolder.folderTags.RtdModule), "Lantetix.Excel.URL.Protocol.exe")
        Dim Success As Boolean = False
        Dim RegistrySubKey As Microsoft.Win32.RegistryKey = Nothing
        Dim rKey As RegistryKey = Registry.CurrentUser
        Try
            RegistrySubKey = rKey.OpenSubKey(PROTOCOL_PATH, True)

            RegistrySubKey = RegistrySubKey.CreateSubKey(PROTOCOL_NAME, RegistryKeyPermissionCheck.ReadWriteSubTree)
            RegistrySubKey.SetValue("URL Protocol", "")
            RegistrySubKey.SetValue("", "URL:LantetixXL protocol")
            RegistrySubKey = RegistrySubKey.CreateSubKey("Defaulticon", RegistryKeyPermissionCheck.ReadWriteSubTree)
            RegistrySubKey.SetValue("", sURLProtocolPath & ",1")

            ' The protocol key is reopened here because RegistrySubKey now points at the icon
            ' subkey, and the shell branch must hang off the protocol key itself.
            RegistrySubKey = rKey.OpenSubKey(PROTOCOL_PATH & "\" & PROTOCOL_NAME, True)
            RegistrySubKey = RegistrySubKey.CreateSubKey("shell", RegistryKeyPermissionCheck.ReadWriteSubTree)
            RegistrySubKey = RegistrySubKey.CreateSubKey("open", RegistryKeyPermissionCheck.ReadWriteSubTree)
            RegistrySubKey = RegistrySubKey.CreateSubKey("command", RegistryKeyPermissionCheck.ReadWriteSubTree)
            RegistrySubKey.SetValue("", """" & sURLProtocolPath & """ ""%1""")
            Success = True

        Catch e As Exception
            Log.Error("registerProtocolHandler", e)
        Finally
            RegistrySubKey.Close()
        End Try
        Return Success
    End Function

    Public Sub checkDotNetVersionInstall()
        ' Reads the 32-bit registry view explicitly, so the same key is found whatever the process
        ' bitness.
        Using ndpKey As RegistryKey = _
    RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32). _
      OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full\")
            If Not ndpKey Is Nothing AndAlso Not ndpKey.GetValue("Release") Is Nothing Then
                ' A Release value below 378389, or no value at all, launches the bundled installer
                ' from the working directory and then exits the application.
                If CInt(ndpKey.GetValue("Release")) < 378389 Then
                    Process.Start("dotNet4.8.exe")
                    System.Windows.Forms.Application.Exit()
                End If
            Else
                Process.Start("dotNet4.8.exe")
                System.Windows.Forms.Application.Exit()
            End If
        End Using
    End Sub
#Region "new Update"
    ''' <summary>
    ''' Writes the version setting only when it is missing or differs, avoiding a registry write on
    ''' every start.
    ''' </summary>
    Public Sub SaveCurrentVersion()
        Dim currentVersion As String = getPackageVersion()
        Dim savedVersion As String = RegEfFull.GetSettingValue("EfCurrentVersion")

        If savedVersion Is Nothing OrElse savedVersion <> currentVersion Then
            RegEfFull.SetSettingValue("EfCurrentVersion", currentVersion)
        End If
    End Sub

    Public Function getPackageVersion() As String
        ' "9.9.99" is returned in Dev mode and also whenever reading the version fails.
        Dim ver As String = "9.9.99"
        Try
            Select Case AppFolder.ContextExeMode
                Case AppFolder.ExeMode.Dev
                    ver = "9.9.99"
                Case AppFolder.ExeMode.Beta
                    ver = GetConfigStringValue("ServerVersion")
                Case AppFolder.ExeMode.Release
                    ' In Release mode Squirrel's UpdateManager reports the version of the package
                    ' currently installed.
                    Dim updateMng = New Squirrel.UpdateManager("", Nothing, Nothing, Nothing)
                    ver = updateMng.CurrentlyInstalledVersion(Nothing).ToString()
            End Select
        Catch e As Exception
            Log.Error("CurrentlyInstalledVersion", e)
        End Try

        Return ver
    End Function

    Public Function getLatestVersion() As String
        Dim sub_folder As String = String.Empty
        ' Squirrel installs each version in an "app-<version>" folder next to the others, one
        ' level above the RTD module folder, so the siblings of that folder are scanned.
        Dim path_app As String = Path.GetFullPath(Path.Combine(AppFolder.getFolder(AppFolder.folderTags.RtdModule), "../"))
        Dim listadoVersiones = New List(Of Version)
        If ("Debug".Equals(ENVIRONMENT_CONFIG, Mod_Constants.IgnoreCase)) Then
            Dim currentVersion As String = getPackageVersion()
            Return currentVersion
        Else
            For Each folder In Directory.GetDirectories(path_app)
                sub_folder = (New DirectoryInfo(folder)).Name
                If (sub_folder.Contains("app-")) Then
                    Dim splitVersion = sub_folder.Split(System.Convert.ToChar("-"))
                    ' Versions are parsed before sorting so the comparison is numeric. For
                    ' example, app-1.2.10 sorts after app-1.2.9, whereas string order would pick
                    ' 1.2.9 as latest.
                    Dim appVersion As New Version(splitVersion(1))
                    listadoVersiones.Add(appVersion)
                End If
            Next

            listadoVersiones.Sort()
            Return listadoVersiones.Last().ToString()
        End If
    End Function

    Public Sub UpdateLoadAddIn()
        ' With Excel running, the add-in is loaded through the live instance; otherwise the
        ' setting is applied to the add-in registration directly.
        If ProcessInfo.IsAlreadyRunning("excel") Then
            UpdateLoadAddInExcel()
        Else
            UpdateLoadAddInKeyRegistry()
        End If
    End Sub

    Public Sub UpdateLoadAddInKeyRegistry()
        ' Acts only on a pending change. The change flag is cleared after the add or reset
        ' succeeds, so a failed attempt is retried on the next call.
        If ModInit.UserProfile.LoadAddInHasChanged Then
            Try
                If ModInit.UserProfile.LoadAddIn Then
                    Utils.ExcelWrapper.AddEffulFromExcelAddin()
                Else
                    Utils.ExcelWrapper.resetEffulFromExcelAddin()
                End If
                ModInit.UserProfile.LoadAddInHasChanged = False
            Catch e As Exception
                Log.Error("UpdateLoadAddInKeyRegistry", e)
            End Try
        End If

    End Sub

    Private Sub UpdateLoadAddInExcel()
        Dim xlapp As Microsoft.Office.Interop.Excel.Application = Utils.ExcelWrapper.OpenExcel(False)
        Try
            ' Only loads the add-in and never unloads it. The workbook is opened first, because
            ' its addToAddins macro can only run once it is loaded.
            If (IsNothing(xlapp) = False) AndAlso ModInit.UserProfile.LoadAddIn Then
                If Not ExcelWrapper.CheckIfXlaLoaded(xlapp) Then
                    xlapp.Workbooks.Open(ModXlPush.EFFULL_FULLPATH)
                    xlapp.Run("EfFull.xla!addToAddins")
                End If
            End If
        Catch e As Exception
            Log.Debug("UpdateLoadAddInExcel", e)
        Finally
            ' The Excel COM reference is released in every case, so the process does not keep a
            ' handle on Excel.
            Utils.ExcelWrapper.ExcelRCO(xlapp)
        End Try
    End Sub

    Friend Sub ClearLogFile()

        Try

            If IO.File.Exists(ENGINE_LOG_PATH) Then
                ' Truncating to empty text keeps the file, so the loggers can keep writing to the
                ' same path.
                IO.File.WriteAllText(ENGINE_LOG_PATH, "")
            End If

            If IO.File.Exists(FunctionsLogPath) Then
                IO.File.WriteAllText(FunctionsLogPath, "")
            End If
            Log.Info("File was cleaned")
            ModNotifyIco.ShowNotifyMessage("The log files have been cleaned!", 3000)

        Catch e As Exception
            Log.Error("ClearLogFile", e)
        End Try
    End Sub

    Public Function GetConfigStringValue(key As String) As String
        Dim value As String = String.Empty
        Try
            ' Any failure, such as a missing key, is logged and returns an empty string, which the
            ' module's startup fields rely on instead of an exception.
            value = Program.AppSettings.GetValue(key, GetType(String))
        Catch e As Exception
            Log.Warn("GetConfigStringValue: " & key, e)
        End Try
        Return value
    End Function

    Public Sub OpenLogFiles()
        If IO.File.Exists(ENGINE_LOG_PATH) Then
            ' Process.Start on a file path opens it with the application associated with its
            ' extension.
            Process.Start(ENGINE_LOG_PATH)
        End If

        If IO.File.Exists(FunctionsLogPath) Then
            Process.Start(FunctionsLogPath)
        End If
    End Sub

    Public Sub OpenUploadPortfolioErrorFile()
        If IO.File.Exists(UPLOAD_PF_PATH) Then
            Process.Start(UPLOAD_PF_PATH)
        End If
    End Sub

#End Region

#Region "Notification LantetixIPT"

    Public Sub Lantetix_IPT_Notification()

        ' The notification runs on its own STA thread, as UI and COM work require. It is started
        ' and not joined, so this call returns at once.
        Dim myThreadDelegate As New ThreadStart(Sub()
                                                    Lantetix.Excel.Common.Business.RegEfFull.notificationMessageIPT()
                                                End Sub)


        Dim myThread As New Thread(myThreadDelegate)
        myThread.Name = "notificationMessageIPT"

        myThread.SetApartmentState(ApartmentState.STA)
        myThread.Start()
    End Sub

#End Region

    Public Function SystemInfo() As String
        Dim excelVerToSend As String

        'Add Internet explorer Version
        Dim sApplicationName As String
        Try
            ' Only the major part of the browser version is kept. For example, "11.0.9600.x"
            ' becomes "11"; any failure gives an empty string.
            sApplicationName = New Version(My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Internet Explorer").GetValue("Version")).Major.ToString()
        Catch
            sApplicationName = ""
        End Try

        'OS
        Dim OsVersion As String
        Try
            ' Hyphens in the OS and culture names become spaces, because "-" separates the fields
            ' of the string built below.
            OsVersion = Replace(My.Computer.Info.OSVersion, "-", " ")
        Catch
            OsVersion = ""
        End Try
        'Lang
        Dim Osnameregional As String
        Try
            Osnameregional = Replace(System.Globalization.CultureInfo.CurrentCulture.EnglishName, "-", " ")
        Catch
            Osnameregional = ""
        End Try


        Try
            ' Produces
            ' "Excel:<ver>-Os:<os>-Lang:<culture>-Addin:<package>-Ie:<major>-CnxMode:<mode>-PMode:<flag>";
            ' an exception while building it returns an empty string.
            excelVerToSend = "Excel:" & Utils.ExcelWrapper.GetExcelVersion() & "-Os:" & OsVersion & "-Lang:" & Osnameregional & "-Addin:" & getPackageVersion() & "-Ie:" & sApplicationName & "-CnxMode:" & ModInit.UserProfile.ConnectionMode & "-PMode:" & ModInit.UserProfile.ConnectionUseIeMedium
            Log.Debug("SystemInfo " & excelVerToSend)
            Return excelVerToSend
        Catch e As Exception
            Log.Error("SystemInfo", e)
            Return String.Empty
        End Try
    End Function

    Public Sub KillExcelInstances()
        Dim res As MessageReport

        If ProcessInfo.IsAlreadyRunning("excel") Then
            ' Excel is killed only after the user confirms with OK, since unsaved workbooks are
            ' lost.
            res = FormMain.InvoqueIfMessageBox(My.Resources.LBL_IMPORTANT & vbCrLf & My.Resources.LBL_ExcelUnsaved_Data_Will_Be_lost & vbCrLf & My.Resources.LBL_killMessage, 1, "", Nothing, False)
            If res = MessageReport.MB_OK Then
                Utils.ExcelWrapper.KillExcelInstance(True)
                ' The stored Excel window handles belong to the killed processes, so the list is
                ' emptied to keep them from being reused.
                ModWB.HWDList.Clear()

            End If

        End If
    End Sub

    Public Sub PromptReleaseNotes(ByRef addinVersion As String)
        ' Beta packages never open the release notes. For others, the page name is built from the
        ' version with dots turned into hyphens, e.g. 3.2.1 becomes version-3-2-1.
        If Not Program.IsBetaPackage Then
            Dim versionURL As String = IO.Path.Combine("https://helpcenter.example/excel-add-in/latest/", "release-notes/version-" & addinVersion.Replace(".", "-"))
            Process.Start(versionURL)
        End If
    End Sub

    Sub SortUpDown_listView(ByVal Up As Boolean, ByVal myList As ListView)
        ' Moves the single selected item one place by removing it and reinserting it. The first
        ' item cannot move up and the last cannot move down, and with several items selected
        ' nothing happens.
        If myList.SelectedItems.Count = 1 Then
            Dim intIndex As Integer = myList.SelectedItems(0).Index
            Dim itmSelected As ListViewItem = myList.SelectedItems(0)
            If Up Then
                If intIndex > 0 Then
                    myList.Items.RemoveAt(intIndex)
                    myList.Items.Insert(intIndex - 1, itmSelected)
                    itmSelected.Selected = True
                    myList.Refresh()
                End If
            Else
                If intIndex < myList.Items.Count - 1 Then
                    myList.Items.RemoveAt(intIndex)
                    myList.Items.Insert(intIndex + 1, itmSelected)
                End If


            End If
        End If

    End Sub

End Module
