' A dialog whose buttons and link hand off to outside actions: the help site, a mail draft, the
' log files, the log folder, and a support-mail routine run on a background thread. On load, the
' form is passed to a shared window-open routine.
Imports Lantetix.Excel.Common.Business
Public Class FormMsgBox
    Private Sub FormMsgBox_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        OnOpenWindows(Me, Nothing, True)
    End Sub

    Private Sub cmdHelpCenter_Click(sender As Object, e As EventArgs) Handles cmdHelpCenter.Click
        Process.Start("https://helpcenter.addin-vendor.example/excel-add-in/latest/")
    End Sub

    Private Sub cmdSendDebug_Click(sender As Object, e As EventArgs) Handles cmdSendDebug.Click
        ' The background thread keeps the dialog responsive while the mail routine runs, and does
        ' not hold the process open on exit.
        Dim daThread = New Threading.Thread(Sub() MailToSupport(Nothing)) With {.Name = "MailToSupport", .IsBackground = True}
        daThread.Start()
    End Sub

    Private Sub linkLantetixSupportMail_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkLantetixSupportMail.LinkClicked
        Process.Start(String.Format("mailto:{0}", "support@addin-vendor.example"))
        ' When the form is shown modally, setting DialogResult also closes it.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdOpenLog_Click(sender As Object, e As EventArgs) Handles cmdOpenLog.Click
        OpenLogFiles()
    End Sub

    Private Sub cmdLogFolder_Click(sender As Object, e As EventArgs) Handles cmdLogFolder.Click
        ' Starting a process on a folder path opens it in the shell.
        Process.Start(AppFolder.getFolder(AppFolder.folderTags.log))
    End Sub
End Class
