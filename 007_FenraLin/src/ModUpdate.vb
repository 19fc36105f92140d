' Handles downloads from the update site and the install steps of the add-in. Model downloads pick
' the production or test site by the user's admin flag, and each saved file gets a last-write time
' of today at 23:59:57. UpdateXLAFilesOnSquirrel first makes sure Excel is closed, then copies the
' staged XLA and Tools folders into the install tree. Each staged folder is deleted only when its
' copy succeeds. Other steps delete EfFull .xla files from the user AddIns folder, copy app.ico
' and run an old uninstaller.
Imports Lantetix.Excel.Common.Business
Imports Lantetix.Excel.Common.Utils
Imports System.IO
Imports log4net

Friend Module ModUpdate

    Private ReadOnly Log As ILog = LogManager.GetLogger("ModUpdate")

    Public Sub DownloadFile(DestFilePath As String, SourceFilePath As String)
        Using wclient As New System.Net.WebClient()
            ' The saved file's timestamp is pinned to 23:59:57 of the current day, not the
            ' download moment.
            Dim dateValue As DateTime = New DateTime(Now.Year, Now.Month, Now.Day, 23, 59, 57)
            wclient.DownloadFile(New Uri(SourceFilePath), DestFilePath)
            Log.Info("DL Model -> " & DestFilePath)
            System.IO.File.SetLastWriteTime(DestFilePath, dateValue)
        End Using
    End Sub

    ''' <summary>
    ''' DL job (DOWNLOAD element): the model file named by DLFILE, a path below the update site, is
    ''' fetched into the template folder that GetModelPath reads, then the job's end macros run.
    ''' </summary>
    Public Sub DownloadModel(myJob As ClsJob)
        ' DLFILE may hold subfolders, for example "a\b.xlsx", so the target's folder is created
        ' before the download.
        Dim modelFile As String = Path.Combine(AppFolder.getFolder(AppFolder.folderTags.root), "template", myJob.DownloadFile)
        Directory.CreateDirectory(Path.GetDirectoryName(modelFile))
        ' Backslashes become slashes for the URL, for example "a\b.xlsx" gives the site base
        ' followed by "a/b.xlsx".
        DownloadFile(modelFile, getURLDownload() & myJob.DownloadFile.Replace("\", "/"))
        ModExcelApp.LaunchPostMarco(myJob)
    End Sub

    Private Sub CopyFileTemplate(SourcePath As String, DestPath As String, Templatename As String)
        Dim dateValue As DateTime = New DateTime(Now.Year, Now.Month, Now.Day, 23, 59, 57)
        Try
            ' An existing file is overwritten, and any failure is only logged, not rethrown.
            FileIO.FileSystem.CopyFile(SourcePath, DestPath, True)
            File.SetLastWriteTime(DestPath, dateValue)
            Log.Info("Copy File -> " & Templatename)
        Catch ex As Exception
            Log.Error("CopyFileTemplate", ex)
            Log.Info("ERROR COPY TEMPLATE -> " & Templatename)
        End Try
    End Sub

    ''' <summary>
    ''' Admin users always get the test site.
    ''' </summary>
    Public Function getURLDownload() As String
        If ModInit.UserProfile.IsAdmin Then
            Return UrlDownloadTest
        Else
            Return UrlDownload
        End If
    End Function

    Private URL_DOWNLOAD As String
    Private ReadOnly Property UrlDownload As String
        Get
            ' The URL is built on first read and cached, so a later change to UrlProtocol is not
            ' seen.
            If String.IsNullOrWhiteSpace(URL_DOWNLOAD) Then
                URL_DOWNLOAD = ModInit.UserProfile.UrlProtocol & "www.addin-updates.example/add-in/update/2.1/"
            End If
            Return URL_DOWNLOAD
        End Get
    End Property

    Private URL_DOWNLOAD_TEST As String
    Private ReadOnly Property UrlDownloadTest As String
        Get
            If String.IsNullOrWhiteSpace(URL_DOWNLOAD_TEST) Then
                URL_DOWNLOAD_TEST = ModInit.UserProfile.UrlProtocol & "pp.addin-updates.example/add-in/update/2.1/"
            End If
            Return URL_DOWNLOAD_TEST
        End Get
    End Property

    Public Sub UpdateXLAFilesOnSquirrel()
        ' Dev mode never deploys.
        If AppFolder.ContextExeMode = AppFolder.ExeMode.DevMode Then
            Return
        End If

        Dim sourdirXLA As String = IO.Path.Combine(AppFolder.getFolder(AppFolder.folderTags.FolderAdxl), "XLA")
        ' With no staged XLA folder there is nothing to install, the same check IsXLADeployed
        ' makes.
        If Not Directory.Exists(sourdirXLA) Then
            Return
        End If

        Log.Debug("Start UpdateXLAFiles")
        Dim destdirxla As String = Windows.Forms.Application.StartupPath
        ' The target is two folders above the startup folder, resolved to an absolute path.
        destdirxla = IO.Path.Combine(destdirxla, "..\..\Lantetix Analytics\xla")
        destdirxla = Path.GetFullPath(destdirxla)

        Dim sourdirTOOL As String = IO.Path.Combine(AppFolder.getFolder(AppFolder.folderTags.FolderAdxl), "Tools")
        Dim destdirTools As String = Windows.Forms.Application.StartupPath
        destdirTools = IO.Path.Combine(destdirTools, "..\..\Lantetix Analytics\tools")
        destdirTools = Path.GetFullPath(destdirTools)

        ' With workbooks open, the monitor is started with the Excel version, the user is told to
        ' close Excel, and the process exits with code 1, so the copies below run only when no
        ' workbook was open.
        If ModExcelApp.HasOpenWorkBook() Then
            Process.Start(Path.Combine(AppFolder.getFolder(AppFolder.folderTags.FolderAdxl), "InstallationMonitor.exe"), ExcelWrapper.GetExcelVersion()) 'Necessarily in this order to wait to kill Excel
            Dim Message As String = String.Format("Excel Add-in is currently installing a new version!{0}Please Close Excel to enable final step of the installation, then wait (around 10 seconds) for Excel to restart automatically.", vbCrLf)
            FormMain.InvoqueIfMessageBox(Message, System.Windows.MessageBoxButton.OK, "", Nothing, False)
            Environment.Exit(1)
        Else
            ExcelWrapper.KillExcelInstance(False)
        End If

        ' A failed copy leaves the staged folder in place, so the next call tries again.
        Dim res As Boolean = SetupSettings.CopyAllFiles(sourdirXLA, destdirxla, True, "template")
        If res Then
            Directory.Delete(sourdirXLA, True)
        End If

        Dim res2 As Boolean = SetupSettings.CopyAllFiles(sourdirTOOL, destdirTools, True, Nothing)
        If res2 Then
            Directory.Delete(sourdirTOOL, True)
        End If

        ' The add-in paths are detected again after the files have moved.
        ExcelWrapper.AddEffulFromExcelAddin()

        AppFolder.AutoDetectXllandXlaPath()
    End Sub
    Public Function IsXLADeployed() As Boolean
        Dim sourdirXLA As String = IO.Path.Combine(AppFolder.getFolder(AppFolder.folderTags.FolderAdxl), "XLA")
        If Not Directory.Exists(sourdirXLA) Then
            Return False
        End If
        Return True
    End Function

    Public Sub RemoveWrongEfFull()
        Log.Debug("Start RenameWrongEfFull")
        Dim AppData As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        Dim folder As String = Path.Combine(AppData, "Microsoft\AddIns\")
        If Not Directory.Exists(folder) Then
            Exit Sub
        End If

        Dim files As String() = System.IO.Directory.GetFiles(folder)
        For Each item As String In files
            Try
                ' The tests run on the full path, so ".xla" also matches ".xlam". The try sits
                ' inside the loop, so one failed delete does not stop the rest.
                If (item.IndexOf("EfFull", IgnoreCase) > 0) AndAlso (item.IndexOf(".xla", IgnoreCase) > 0) Then
                    Log.DebugFormat("Delete file: '{0}'", item)
                    File.Delete(item)
                End If
            Catch ex As Exception
                Log.Error("RenameWrongEfFull: " & folder, ex)
            End Try
        Next
    End Sub

    Public Sub UpdateAppIco()
        Dim path_app_ico As String = Path.Combine(AppFolder.getFolder(AppFolder.folderTags.FolderAdxl), "app.ico")
        If Not File.Exists(path_app_ico) Then
            Exit Sub
        End If

        Dim dest As String = AppFolder.getFolder(AppFolder.folderTags.FolderPluginInstall)
        dest = Path.Combine(dest, "app.ico")
        FileIO.FileSystem.CopyFile(path_app_ico, dest, True)
    End Sub

    Public Sub UninstallOldVersion()
        Log.Debug("Start UninstallOldVersion")
        Try
            ' The Debug configuration skips the uninstall.
            If "Debug".Equals(ENVIRONMENT_CONFIG, IgnoreCase) Then
                Exit Sub
            End If

            Dim AppDataDir As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)

            Dim uninstallFile As String = Path.Combine(AppDataDir, "Jaltarel 2.0", "JaltarelExcelAddin2_17708.exe")
            If Not File.Exists(uninstallFile) Then
                Exit Sub
            End If

            ' The uninstaller runs to completion before the registry is cleaned, and any error
            ' along the way is logged and swallowed.
            Dim p As Process = Process.Start(uninstallFile)
            p.WaitForExit()
            p.Close()
            CleanRegistry()
        Catch ex As Exception
            Log.Error("UninstallOldVersion", ex)
        End Try
        Log.Debug("End of UninstallOldVersion")
    End Sub

End Module
