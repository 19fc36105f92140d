Imports System.Collections.Specialized
Imports System.IO
Imports Lantetix.Excel.Common.Business
Imports log4net

''' <summary>
''' "Send logs to support" (tray menu, the error box and the add-in's REPORTDEBUG command): the log
''' files of the engine and of the add-in are zipped into the log folder with the versions, the
''' zip is put on the clipboard as a file (from an STA thread) and a new mail to support is opened,
''' naming the zip so that the user attaches it.
''' </summary>
Module ModSendDebugMail

    Private ReadOnly Log As ILog = LogManager.GetLogger("ModSendDebugMail")
    Public Const SUPPORT_MAIL As String = "support@addin-vendor.example"

    ''' <summary>myJob is the add-in's command, or Nothing from the engine's own menus.</summary>
    Public Sub MailToSupport(myJob As ClsJob)
        Try
            Dim zipFile As String = ZipLogs()
            If IsNothing(zipFile) Then Exit Sub
            Try
                Dim files As New StringCollection
                files.Add(zipFile)
                Clipboard.SetFileDropList(files)
            Catch ex As Exception
                Log.Warn("MailToSupport: clipboard", ex)
            End Try

            Dim body As String = "Please find attached the logs of the Lantetix Excel Add-in: " & zipFile
            If Not IsNothing(myJob) AndAlso Not String.IsNullOrEmpty(myJob.File) Then body &= vbCrLf & "Workbook: " & myJob.File
            Process.Start("mailto:" & SUPPORT_MAIL & "?subject=" & Uri.EscapeDataString("Lantetix Excel Add-in logs - " & UserProfile.UserName) &
                          "&body=" & Uri.EscapeDataString(body))
            Log.Info("MailToSupport: " & zipFile)
        Catch ex As Exception
            Log.Error("MailToSupport", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The log folder's *.log files (the rolled ones too) and a versions.txt, zipped into the log
    ''' folder. The files are copied first, as log4net keeps them open. Nothing on failure.
    ''' </summary>
    Private Function ZipLogs() As String
        Dim logFolder As String = AppFolder.getFolder(AppFolder.folderTags.Logs)
        Dim name As String = "LantetixDebug_" & DateTime.Now.ToString("yyyyMMdd_HHmmss")
        Dim staging As String = Path.Combine(Path.GetTempPath(), name)
        Try
            Directory.CreateDirectory(staging)
            For Each logFile As String In Directory.GetFiles(logFolder, "*.log*")
                Using source As New FileStream(logFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete),
                      target As New FileStream(Path.Combine(staging, Path.GetFileName(logFile)), FileMode.Create)
                    source.CopyTo(target)
                End Using
            Next
            File.WriteAllLines(Path.Combine(staging, "versions.txt"),
                               GetVersions().Select(Function(kvp) kvp.Key & " = " & kvp.Value))
            Dim zipFile As String = Path.Combine(logFolder, name & ".zip")
            If Not SetupSettings.CreateZipFile(staging, zipFile) Then Return Nothing
            Return zipFile
        Catch ex As Exception
            Log.Error("ZipLogs", ex)
            Return Nothing
        Finally
            Try
                Directory.Delete(staging, True)
            Catch ex As Exception
                Log.Warn("ZipLogs", ex)
            End Try
        End Try
    End Function

End Module
