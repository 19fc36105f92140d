Imports Lantetix.Excel.Common.Utils
Imports System.Net
Imports System.Threading
Imports System.IO
Imports Lantetix.Excel.Common.Business
Imports Squirrel
Imports Lantetix.Excel.Common
Imports Lantetix.Excel.Common.View
Imports Lantetix.IDP.Wrapper

''' <summary>
''' Starts the desktop host process that opens Excel with the add-in, reacts to Squirrel install,
''' update and uninstall hooks, and runs self-updates. Main registers global handlers, checks the
''' working folders, applies command-line switches through readArgs, branches on
''' AppFolder.ContextExeMode, then opens Excel and runs FormMain only when no other copy of the
''' executable is running. The Squirrel callbacks share the IsfirstRun flag with OnAppFirstRun,
''' which must run after HandleEvents has had the chance to set it. AppUpdateAsync chooses the
''' stable or beta feed, applies the newest release and hands off to StartNewInstallationMonitor,
''' which is also its fallback when an update step throws.
''' </summary>
Module Program
#Region "attributes"
    Private ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger("Program")
    Public AppSettings As New System.Configuration.AppSettingsReader
    ''' <summary>
    ''' Used only to download the installer in StartNewInstallationMonitor when the installation
    ''' monitor executable is missing.
    ''' </summary>
    Private WithEvents clientUpdate As New WebClient
    ''' <summary>
    ''' Set by the first-run callback passed to SquirrelAwareApp.HandleEvents and read afterwards by
    ''' OnAppFirstRun; it stays False in the other startup modes.
    ''' </summary>
    Private IsfirstRun As Boolean = False
    ''' <summary>
    ''' Cleared by the /openexcel:no switch in readArgs, which runs before Main reaches the point
    ''' where Excel would be opened.
    ''' </summary>
    Public OpenNewExcel As Boolean = True

#End Region

#Region "Main Program"
    <STAThread>
    Sub Main(ByVal args() As String)
        ' Any exception that escapes startup is logged as fatal and reported once in a message box
        ' instead of ending the process silently.
        Try
            SetThreadName("Main Thread")

            Application.EnableVisualStyles()
            Application.SetCompatibleTextRenderingDefault(False)

            ' CatchException routes exceptions from the UI thread to UnhandledExceptionHandler
            ' instead of the default crash dialog; the mode has to be set before any form is
            ' created.
            Application.SetUnhandledExceptionMode(Windows.Forms.UnhandledExceptionMode.CatchException)
            AddHandler Application.ThreadException, AddressOf UnhandledExceptionHandler
            AddHandler Application.ApplicationExit, AddressOf ApplicationExitHandler
            AddHandler Net.NetworkInformation.NetworkChange.NetworkAvailabilityChanged, AddressOf NetworkAvailabilityChangedHandler

            Log.Info("======> FenraLin Start! <======")

            'Check working directory
            Lantetix.Excel.Common.Business.AppFolder.CheckInEnignePath(Application.StartupPath)
            ' Startup stops here when the working directories are not usable, before the registry
            ' is touched or any argument is processed.
            If Not Lantetix.Excel.Common.Business.AppFolder.CheckWorkingDirectories() Then Exit Sub

            'Registry value that used by xll (see register protocol handler)
            registerProtocolHandler()

            ' readArgs returns True for the install, uninstall and terminate switches, so the
            ' process ends after doing that one job and never opens Excel or FormMain.
            If readArgs(args) Then Exit Sub 'check parameters and stop or not the loading process
            ' The comments name mode 0 as development, 1 as Squirrel-installed and 2 as system
            ' installer; other values skip every branch and continue with the shared steps below.
            Select Case AppFolder.ContextExeMode
                Case 0 'DEV
                    SetLog4netDEBUG()
                    DeployConfigFolder()

                Case 1 'Clickonce
                    ' The manager is created for this executable only to inspect and repair
                    ' shortcuts and to dispatch Squirrel's command-line events; it is disposed
                    ' before the first-run work starts.
                    Using mgr = New Squirrel.UpdateManager("FenraLin.exe")
                        'get current installed shorcuts
                        Dim shortcutLink = mgr.GetShortcutsForExecutable("FenraLin.exe", ShortcutLocation.StartMenu)
                        ' A missing Start Menu shortcut is recreated together with a second
                        ' shortcut that loads the XLA add-in from the XLADegug folder.
                        If shortcutLink.Count = 0 Then
                            'No shortcut in Start Menu : Creates missing shortcut
                            EasyModeMixin.CreateShortcutForThisExe(mgr)
                            Dim allUsersStartMenu As String = Environment.GetFolderPath(Environment.SpecialFolder.StartMenu)
                            Dim lantetixFolderStartMenu As String = IO.Path.Combine(allUsersStartMenu, "Programs", "Lantetix Analytics")
                            Lantetix.Excel.Common.Business.ServerInstall.createWindowsShortcut(IO.Path.Combine(AppFolder.getFolder(AppFolder.folderTags.XLADegug), "EFFULL.XLA"), "Load Lantetix Excel Add-in (XLA).lnk", lantetixFolderStartMenu, "Load Lantetix Excel Add-in (XLA)")
                        End If
                        ' Argument order follows HandleEvents: initial install, app update,
                        ' obsoleted (not handled), uninstall, and first run, whose callback only
                        ' raises IsfirstRun.
                        SquirrelAwareApp.HandleEvents(
                        Sub(v) OnAppInstall(mgr),
                        Sub(v) OnAppUpdate(mgr),
                        Nothing,
                        Sub(v) OnAppUninstall(),
                        Sub() IsfirstRun = True)

                    End Using
                    ' Called after the Using block so that the IsfirstRun value set during
                    ' HandleEvents is already in place.
                    OnAppFirstRun()

                Case 2 'SYSTEM-INSTALLER
                    ModSettings.SetIsLantetixPartner()
                    ModSettings.SetIsIMPartner()
                    DeployConfigFolder()
            End Select

            ' Startup stops when neither the XLL nor the XLA location can be detected, because
            ' later steps depend on that working directory.
            If Not AppFolder.AutoDetectXllandXlaPath() Then Exit Sub 'Auto detect is the xll or the xla is loaded to get the path of xla (Working directory)

            Randomize()
            ' The culture's list separator is handed on, for example a comma under en-US or a
            ' semicolon under fr-FR.
            AppFolder.SetExtraEfSettings(Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator)
            SaveCurrentVersion()

            'Excel TL Start here if is not already running
            If OpenNewExcel Then ModExcelApp.OpenEfFull()

            CleanMenuIcon()

            ListenToExcelEvents()

            ' The count includes the current process, so a value below 2 means this is the only
            ' copy; a second copy still performs the steps above before showing the message.
            If ProcessInfo.GetProcessCount(System.Reflection.Assembly.GetExecutingAssembly.GetName.Name) < 2 Then
                Application.Run(New FormMain()) 'Launch FormMain : Already save instance
            Else
                Log.Debug("FenraLin.exe is already running.")
                MsgBox("FenraLin.exe is already running.")
            End If

        Catch ex As Exception
            Log.Fatal("Program.Main", ex)
            FormMain.InvoqueIfMessageBox("Fatal error, not expected." & vbCrLf &
                                       "Please, check the log file or contact Lantetix Analytics", Windows.MessageBoxButton.OK, "", Nothing, True)
        End Try
    End Sub

    Private Sub ListenToExcelEvents()
        Dim p As New ProcessInfo("EXCEL.EXE")
        ' Assigns ModLoad.ExcelStopEvent as the Terminated callback of a ProcessInfo created for
        ' EXCEL.EXE.
        p.Terminated = AddressOf ModLoad.ExcelStopEvent
    End Sub

    ''' <summary>
    ''' Applies each switch by case-insensitive substring match and returns True when the process
    ''' should stop after handling the arguments; a null or empty array returns False at once.
    ''' </summary>
    Private Function readArgs(args As String()) As Boolean
        Dim ret As Boolean = False
        If IsNothing(args) OrElse args.Length = 0 Then Return False

        For Each item As String In args
            ' Checked first because this text also contains uninstall, which would otherwise
            ' trigger the plain uninstall path.
            If item.ToLower.Contains("/server-uninstall") Then
                ServerInstall.Uninstall(Application.ProductName)
                ret = True
            Else
                If item.ToLower.Contains("uninstall") Then
                    OnAppUninstall()
                    ret = True
                End If
                ' Only one of these settings switches applies per argument, but uninstall above
                ' can combine with them when both texts appear in the same argument.
                If item.ToLower.Contains("/autoupdate:no") Then
                    Lantetix.Excel.Common.Business.RegEfFull.SetSettingValue("EfCheckUpdates", "NO")
                ElseIf item.ToLower.Contains("/autoupdate:yes") Then
                    Lantetix.Excel.Common.Business.RegEfFull.SetSettingValue("EfCheckUpdates", "YES")
                ElseIf item.ToLower.Contains("/connection:silent") Then
                    Lantetix.Excel.Common.Business.RegEfFull.SetSettingValue("EfDisableConnectionWindows", "YES")
                ElseIf item.ToLower.Contains("/connection:interactive") Then
                    Lantetix.Excel.Common.Business.RegEfFull.SetSettingValue("EfDisableConnectionWindows", "NO")
                ElseIf item.ToLower.Contains("/openexcel:no") Then
                    OpenNewExcel = False
                ElseIf item.ToLower.Contains("/regserverperuser") Then
                    ModSettings.CleanRegistry()
                ElseIf item.ToLower.Contains("afterupdate") Then
                    Dim relnotes As String = ModSettings.getPackageVersion()
                    ModSettings.PromptReleaseNotes(relnotes)
                    Mod_WebQuery.SendLogToServer("EXCEL_AutoUpdate_2.0", "Version: V" & ModSettings.getPackageVersion(), "installed")
                ElseIf item.ToLower.Contains("/setiptmode") Then
                    ModSettings.SetIsLantetixPartner()
                ElseIf item.ToLower.Contains("/setimmode") Then
                    ModSettings.SetIsIMPartner()
                Else
                    ' This branch is reached only by arguments that matched none of the switches
                    ' above.
                    If item.ToLower.Contains("/install") Then
                        ServerInstall.Install(Application.StartupPath, Application.ProductName, AppDomain.CurrentDomain.FriendlyName)
                        ret = True
                    End If
                    ' The :no form must be tested before the bare /autoclose, since every
                    ' /autoclose:no argument also contains /autoclose.
                    If item.ToLower.Contains("/autoclose:no") Then
                        Lantetix.Excel.Common.Business.RegEfFull.SetSettingValue("EfAutoClose", "NO")
                    ElseIf item.ToLower.Contains("/autoclose") Then
                        Lantetix.Excel.Common.Business.RegEfFull.SetSettingValue("EfAutoClose", "YES")
                    ElseIf item.ToLower.Contains("/terminate") Then
                        ret = True
                    End If
                End If
            End If
        Next

        Return ret
    End Function

    ''' <summary>
    ''' Raises the root logger to Debug at runtime and signals the configuration change so that
    ''' existing loggers pick up the new level.
    ''' </summary>
    Private Sub SetLog4netDEBUG()
        Dim hier As log4net.Repository.Hierarchy.Hierarchy = log4net.LogManager.GetRepository()
        hier.Root.Level = log4net.Core.Level.Debug
        hier.RaiseConfigurationChanged(EventArgs.Empty)
    End Sub

#End Region

#Region "Squirell Events"
    ''' <summary>
    ''' Runs only when HandleEvents reported a first run; the process exits with code 0 if the XLA
    ''' is not deployed, and errors in the remaining steps are logged without stopping startup.
    ''' </summary>
    Private Sub OnAppFirstRun()
        If IsfirstRun Then
            If Not IsXLADeployed() Then
                Log.Info("Exiting IfEngine : XLA not deployed")
                Environment.Exit(0)
            End If
            Try
                Log.Debug("Start OnAppFirstRun")
                checkDotNetVersionInstall()
                UninstallOldVersion()
                SetIsLantetixPartner()
                SetIsIMPartner()
                'Force the update check ON during the first installation
                If StringExtension.IsEmpty(Lantetix.Excel.Common.Business.RegEfFull.GetSettingValue("EfCheckUpdates")) Then
                    Lantetix.Excel.Common.Business.RegEfFull.SetSettingValue("EfCheckUpdates", "YES")
                End If

                RegisterIconForUninstall()

                RemoveWrongEfFull()
                Log.Debug("End OnAppFirstRun")
            Catch ex As Exception
                Log.Error("OnAppFirstRun", ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Recreates the shortcut, refreshes the icon and uninstall registration, and clears leftover
    ''' add-in entries after Squirrel reports an update.
    ''' </summary>
    Private Sub OnAppUpdate(ByVal mgr As UpdateManager)
        Log.Info("The application has been updated.")
        EasyModeMixin.CreateShortcutForThisExe(mgr)
        UpdateAppIco()
        RegisterIconForUninstall()
        RemoveWrongEfFull()
    End Sub

    Private Sub OnAppInstall(ByVal mgr As UpdateManager)
        Log.Debug("Start OnAppInstall")
        EasyModeMixin.CreateShortcutForThisExe(mgr)
        UpdateAppIco()
        RegisterIconForUninstall()
        ' The installed version string is used to find the matching versioned folder in which the
        ' installation monitor lives.
        Log.Info("OnAppInstal starting InstallationMonitor : " & mgr.CurrentlyInstalledVersion(Nothing).ToString())
        StartNewInstallationMonitor(mgr.CurrentlyInstalledVersion(Nothing).ToString())
        Log.Debug("End OnAppInstall")
    End Sub

    ''' <summary>
    ''' Removes the Start Menu shortcut through a manager rooted one level above Outdir, then
    ''' launches the registry cleanup script; a failure to start the script is only logged.
    ''' </summary>
    Private Sub OnAppUninstall()
        Log.Debug("Start OnAppUninstall")
        Dim packageId As String = GetConfigStringValue("PackageID")
        Dim strStartupPath As String = IO.Path.Combine(AppFolder.getFolder(AppFolder.folderTags.Outdir), "..\")

        Using mgr = New Squirrel.UpdateManager(strStartupPath, packageId)
            EasyModeMixin.RemoveShortcutForThisExe(mgr)
        End Using

        Dim DelevRegPath As String = IO.Path.Combine(AppFolder.getFolder(AppFolder.folderTags.vbs), "Del_Registry.vbs")
        Try
            Process.Start(DelevRegPath)
            Log.Info("Registry is clean")
        Catch ex As Exception
            Log.Error("DelRegisterScript: " & DelevRegPath, ex)
        End Try
        Log.Debug("End OnAppUninstall")
    End Sub

    ''' <summary>
    ''' Searches the subfolders of Outdir's parent for the first whose name contains the version
    ''' text, for example 3.4.1 in app-3.4.1, and starts InstallationMonitor.exe from it with the
    ''' Excel version as its argument.
    ''' </summary>
    Public Sub StartNewInstallationMonitor(lastestVersion As String)
        Try
            Dim newFolderName As String = String.Empty
            Dim folderName As String = Path.GetFullPath(IO.Path.Combine(AppFolder.getFolder(AppFolder.folderTags.Outdir), "../"))
            For Each subdir As String In Directory.GetDirectories(folderName)
                newFolderName = (New DirectoryInfo(subdir)).Name
                If newFolderName.Contains(lastestVersion) Then
                    newFolderName = subdir
                    Log.Info("StartNewInstallationMonitor foldername : " & newFolderName)
                    Exit For
                End If
            Next
            Log.Info("StartNewInstallationMonitor : process will continue with Installation Monitor")
            Dim installationMonitor As String = IO.Path.Combine(newFolderName, "InstallationMonitor.exe")
            ' When the monitor is missing, the user is asked whether to download the full
            ' installer instead.
            If File.Exists(installationMonitor) Then
                Log.Info("InstallationMonitor path exist : " & installationMonitor)
                Process.Start(installationMonitor, ExcelWrapper.GetExcelVersion())
            Else
                Log.Info("InstallationMonitor path do not exist : " & installationMonitor)
                Dim message = "The Excel add-in's installation file can't be found. Would you like to download it now ?"
                Dim msgResult As MessageReport = FormMain.InvoqueIfMessageBox(message,
                                                                                  Windows.MessageBoxButton.OKCancel, "", "download", False)
                ' Only a Yes result downloads Setup.exe into Outdir from My.Settings.Setup, closes
                ' Excel and runs the installer; any other answer just logs the abort.
                If msgResult = Lantetix.Excel.Common.View.MessageReport.Yes Then
                    Dim installerFile As String = Path.GetFullPath(IO.Path.Combine(AppFolder.getFolder(AppFolder.folderTags.Outdir), "Setup.exe"))
                    clientUpdate.DownloadFile(My.Settings.Setup, installerFile)
                    ' Excel is closed before the installer starts so that the add-in files it
                    ' holds open can be replaced.
                    ExcelWrapper.KillExcelInstance(True)
                    Process.Start(installerFile)
                Else
                    Log.Info($"Abort installation V.{lastestVersion}")
                End If
            End If
        Catch ex As Exception
            Log.Error("StartNewInstallationMonitor Error := " & lastestVersion, ex)
        End Try
    End Sub

#End Region

#Region "Events"
    ''' <summary>
    ''' Receives UI-thread exceptions because of the CatchException mode set in Main; it logs the
    ''' exception and sends the stack trace through ModCommon.WebrequestCall, and the application
    ''' keeps running.
    ''' </summary>
    Private Sub UnhandledExceptionHandler(ByVal sender As Object, ByVal e As ThreadExceptionEventArgs)
        Log.Error("UnhandledException", e.Exception)
        ModCommon.WebrequestCall("UnhandledException : " & e.Exception.StackTrace)

    End Sub

    Private Sub ApplicationExitHandler(ByVal sender As Object, ByVal e As EventArgs)
        ModMain.CleanIndirDirectory()
    End Sub

    Private Sub NetworkAvailabilityChangedHandler(ByVal sender As Object, ByVal e As System.Net.NetworkInformation.NetworkAvailabilityEventArgs)
        Log.Warn("NetworkAvailabilityChanged")
    End Sub

    Public Sub SetThreadName(ByVal name As String)
        ' A thread name can be assigned only once in .NET, so threads that already carry a name
        ' keep it and no exception is raised.
        If Threading.Thread.CurrentThread.Name = Nothing Then
            Threading.Thread.CurrentThread.Name = name
            Log.Debug("SetThreadName - " & name)
        End If
    End Sub

#End Region

#Region "misc"

    ''' <summary>
    ''' Launches the icon helper from Outdir if it exists; any failure is swallowed so that startup
    ''' goes on.
    ''' </summary>
    Private Sub CleanMenuIcon()
        Try
            Dim tryPath = Path.Combine(AppFolder.getFolder(AppFolder.folderTags.Outdir), "Lantetix.Excel.Manager.Icon.exe")
            If File.Exists(tryPath) Then
                Process.Start(tryPath)
            End If
        Catch
            'do nothing
        End Try
    End Sub

    Private Sub DeployConfigFolder()
        SetupSettings.InstallCopyConfig()
    End Sub

#End Region

    ''' <summary>
    ''' Stored in the registry setting EfBetaPackage; a missing or unparsable value reads as False.
    ''' </summary>
    Public Property IsBetaPackage As Boolean
        Get
            Dim isBeta As Boolean = False
            Boolean.TryParse(RegEfFull.GetSettingValue("EfBetaPackage"), isBeta)
            Return isBeta
        End Get
        Set
            RegEfFull.SetSettingValue("EfBetaPackage", Value)
        End Set
    End Property

    ''' <summary>
    ''' Async Sub, so callers cannot await it; all errors are caught and logged here. Three
    ''' update-manager passes run in order: stable feed, beta feed when the profile asks for it,
    ''' then the real update from the chosen folder.
    ''' </summary>
    Public Async Sub AppUpdateAsync(Optional fromFormAbout As Boolean = False)
        SetThreadName("AppUpdateAsync_" & ModMain.RandonT.Next())
        Log.Debug("Got into AppUpdateAsync")

        Try

            ' Update checks are skipped entirely in the Debug configuration.
            If "Debug".Equals(ENVIRONMENT_CONFIG, Mod_Constants.IgnoreCase) Then Exit Sub

            Dim updaterRoot As String = ModSettings.GetConfigStringValue("UpdatePathFolder")
            Dim updaterRootBeta As String = System.IO.Path.Combine(updaterRoot, "beta")
            Dim updateFolder As String = String.Empty
            Dim packageId = ModSettings.GetConfigStringValue("PackageID")
            Log.Debug(packageId)
            Dim lastestVersion As String = String.Empty
            Dim currentVersion As String = String.Empty
            Dim betaVersion As String = String.Empty

            Using mgr = New Squirrel.UpdateManager(updaterRoot, packageId)
                Dim updates = Await mgr.CheckForUpdate()
                currentVersion = mgr.CurrentlyInstalledVersion(Nothing).ToString
                If updates.ReleasesToApply.Any() Then
                    Dim latest = updates.ReleasesToApply.OrderBy(Function(x) x.Version).Last()
                    lastestVersion = latest.Version.ToString
                End If
            End Using

            ' The beta feed lives in the beta subfolder of the stable update root and is queried
            ' only when the user profile enables beta updates.
            If ModInit.UserProfile.CheckBetaUpdates Then
                Using mgr = New Squirrel.UpdateManager(updaterRootBeta, packageId)
                    Dim updates = Await mgr.CheckForUpdate()
                    If updates.ReleasesToApply.Any() Then
                        Dim latest = updates.ReleasesToApply.OrderBy(Function(x) x.Version).Last()
                        betaVersion = latest.Version.ToString
                    End If
                End Using
            End If

            ' The beta feed wins only when its newest version is strictly higher: with stable
            ' 2.1.0 and beta 2.2.0 the beta folder is used, while with beta 2.0.0, equal versions
            ' or no beta release the stable folder is kept.
            If betaVersion.IsNotEmpty AndAlso ModCommon.AsVersion(betaVersion) < ModCommon.AsVersion(lastestVersion) Then
                updateFolder = updaterRoot
                IsBetaPackage = False
            ElseIf betaVersion.IsNotEmpty AndAlso ModCommon.AsVersion(betaVersion) > ModCommon.AsVersion(lastestVersion) Then
                updateFolder = updaterRootBeta
                IsBetaPackage = True
            Else
                updateFolder = updaterRoot
                IsBetaPackage = False
            End If

            Using mgr = New Squirrel.UpdateManager(updateFolder, packageId)
                Try
                    Log.Debug($"CheckForUpdate")
                    Dim updates = Await mgr.CheckForUpdate()
                    currentVersion = mgr.CurrentlyInstalledVersion(Nothing).ToString
                    Log.Info($"mgr.CurrentlyInstalledVersion: {mgr.CurrentlyInstalledVersion(Nothing).ToString}")
                    Log.Info($"updates.CurrentlyInstalledVersion: {updates.CurrentlyInstalledVersion.Version.ToString}")
                    Log.Info($"updates.FutureReleaseEntry: {updates.FutureReleaseEntry.Version.ToString}")
                    ' Only the newest pending release is downloaded, while ApplyReleases receives
                    ' the full update info returned by this check.
                    If updates.ReleasesToApply.Any Then

                        Dim latest = updates.ReleasesToApply.OrderBy(Function(x) x.Version).Last()
                        lastestVersion = latest.Version.ToString

                        Dim msgBeta As String = String.Empty
                        If Program.IsBetaPackage Then msgBeta = " beta"

                        Dim msg = "Downloading and installing new" & msgBeta & " version of Lantetix Analytics Excel Engine V" & lastestVersion
                        ModNotifyIco.ShowNotifyMessage(msg, 3000)

                        Log.Debug($"Has update: {lastestVersion}")
                        Await mgr.DownloadReleases(New ReleaseEntry() {latest})
                        Log.Info($"Downloaded version : {lastestVersion} ---> ok")
                        Await mgr.ApplyReleases(updates)
                        Log.Info($"Applied release : {lastestVersion} ---> ok")
                        Await Squirrel.EasyModeMixin.UpdateApp(mgr)
                        Log.Debug($"Update done")
                        ' The installed version is reported again after the update so that the
                        ' server log shows both the running and the target version.
                        Mod_WebQuery.SendLogToServer("EXCEL_AutoUpdate_2.0", "CurrentVersion: V" & mgr.CurrentlyInstalledVersion(Nothing).ToString, "VersionUpdate: V" & lastestVersion)
                        Dim msgUpdate = $"New version (V{lastestVersion}) is being installed" & vbCrLf & "Please, close all Excel sessions to complete the installation." & vbCrLf & "After a few seconds, Excel should restart automatically"
                        FormMain.InvoqueIfMessageBox(msgUpdate, Windows.MessageBoxButton.OK, "", Nothing, False)
                        ' Hands over to the versioned installation monitor so the add-in can be
                        ' reinstalled once Excel sessions are closed.
                        StartNewInstallationMonitor(lastestVersion)
                    Else
                        ' Messages for the no-update case are shown only when the check was
                        ' started from the About form; background checks stay silent.
                        If fromFormAbout Then
                            ' The update info can report a newer current version than the one this
                            ' process runs from, meaning the release is installed but still
                            ' waiting for Excel to be restarted.
                            If mgr.CurrentlyInstalledVersion(Nothing) < updates.CurrentlyInstalledVersion.Version Then
                                lastestVersion = updates.CurrentlyInstalledVersion.Version.ToString
                                Dim msgUpdate = $"You already have the last version (V{lastestVersion})." & vbCrLf & "Please, close all Excel sessions to complete the installation." & vbCrLf & "After a few seconds, Excel should restart automatically"
                                FormMain.InvoqueIfMessageBox(msgUpdate, Windows.MessageBoxButton.OK, "", Nothing, False)

                            Else
                                ModNotifyIco.ShowNotifyMessage("No update available, you are using the latest version.", 3000)
                            End If
                        End If
                        Log.Debug("There is no update")
                    End If
                Catch ex As Exception
                    Log.Error("AppUpdateAsync using UpdateManager", ex)
                    ' If a newer version was already known, from this check or the earlier stable
                    ' check, a failed download or apply falls back to the installation monitor for
                    ' that version.
                    If currentVersion.IsNotEmpty AndAlso lastestVersion.IsNotEmpty AndAlso ModCommon.AsVersion(currentVersion) < ModCommon.AsVersion(lastestVersion) Then
                        Log.Info($"Start new installation of : V.{lastestVersion}.")
                        StartNewInstallationMonitor(lastestVersion)
                    End If
                End Try

            End Using

        Catch ex As Exception
            Log.Error("AppUpdateAsync error : ", ex)
        End Try

        Log.Debug("End AppUpdateAsync")
    End Sub

End Module
