' Builds an About dialog that shows the versions of the add-in's components, the subscription
' type, the run mode and the install folder. On load it reads one version dictionary and fills the
' labels from it. If the installed package version is older than the pending update version, it
' shows a notice and a force-update button. That button closes Excel and starts the installation
' monitor. A separate update button closes the dialog and, only in package mode, runs the update
' in the background.
Imports System.Threading.Tasks
Imports Lantetix.Excel.Common.Business

Public Class FormAbout
    ''' <summary>
    ''' The caller sets this before the form loads, because the load handler passes it to
    ''' ModSettings.OnOpenWindows.
    ''' </summary>
    Public myJob As ClsJob


    Private Shared ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger("FormAbout")

    Private Sub FormAbout_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try

            ModSettings.OnOpenWindows(Me, myJob, True)

            Dim myVersions = ModCommon.GetVersions(True)
            Dim VersionAddin = myVersions("FenraLin")
            Dim VersionProtocol = myVersions("ifProtocol")
            Dim VersionFunction = myVersions("functionModule")
            Dim VersionDll = myVersions("dllVersion")
            Dim VersionPackage = myVersions("packageVersion")
            Dim VersionUpdate = myVersions("updateVersion")


            ' Versions are compared as parsed versions, not as text. For example, package 1.2.0
            ' against update 1.3.0 shows the pending-install notice and the force-update button.
            If (ModCommon.AsVersion(VersionPackage) < ModCommon.AsVersion(VersionUpdate)) Then
                LabelVersionPackage.Text = "The version " + VersionUpdate + " is being installed." + vbNewLine + "To terminate the installation, please close all Excel sessions."
                LabelVersionPackage.Visible = True
                cmdForceUpdate.Visible = True
            Else
                LabelVersionPackage.Text = ""
                LabelVersionPackage.Visible = False
                cmdForceUpdate.Visible = False
            End If

            If (Program.IsBetaPackage) Then
                lblBeta.Visible = True
            Else
                lblBeta.Visible = False
            End If

            LabelProductName.Text = "Lantetix Excel add-in " + VersionPackage
            LabelVersionAddin.Text = "Lantetix.Excel.Functions.dll: " + VersionFunction
            LabelVersionEngine.Text = "FenraLin.exe: " + VersionAddin
            LabelVersionProtocol.Text = "Lantetix.Excel.URL.Protocol.exe: " + VersionProtocol
            lblVersionCommon.Text = "Lantetix.Excel.Common.dll: " + VersionDll
            lblLicense.Text = "Subscription: " + ModInit.UserProfile.GetlcienseType()
            LabelCopyright.Text = My.Application.Info.Copyright + " " + CStr(Year(Now))
            ' The date is a fixed literal, so it does not change at run time.
            LabelDate.Text = "Date: " + FormatDateTime(#8/25/2025#, DateFormat.ShortDate)
            LinkLabel1.Text = AppFolder.getFolder(AppFolder.folderTags.InstallFolder)
            lblContextMode.Text = "Mode: " + AppFolder.getContextExeMode()

            BringToFront()

        Catch ex As Exception
            ' Any failure is only logged, and the form still opens with whatever labels were
            ' already filled.
            Log.Debug("FormAbout_Load", ex)
        End Try
    End Sub

    Private Sub Cmd_Open() Handles Me.Shown
        Me.Visible = True
    End Sub

    Private Sub CmdOK_Click(sender As Object, e As EventArgs) Handles CmdOK.Click
        DialogResult = DialogResult.OK
        ' Hide keeps the form instance alive, so the caller can read DialogResult and show the
        ' form again.
        Me.Hide()
    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' Explorer opens one level above the folder that contains this path.
        System.Diagnostics.Process.Start("explorer.exe", IO.Path.Combine(IO.Path.GetDirectoryName(ModXlPush.EFFULL_FULLPATH), ("..\")))
    End Sub

    Private Sub CmdUpdate_Click(sender As Object, e As EventArgs) Handles CmdUpdate.Click
        DialogResult = DialogResult.OK
        Me.Close()
        ' The dialog is already closed at this point, so outside package mode the click just
        ' dismisses it.
        If Not AppFolder.ContextExeMode = AppFolder.ExeMode.PACKAGE Then
            Return
        End If
        ' The update call runs on a separate task and nothing waits for it.
        Dim task3 = New Task(Sub() Program.AppUpdateAsync(True))
        task3.Start()
    End Sub

    Private Sub cmdForceUpdate_Click(sender As Object, e As EventArgs) Handles cmdForceUpdate.Click
        ModSettings.KillExcelInstances()
        ' The versions are read again at click time rather than reused from load.
        Dim myVersions = ModCommon.GetVersions(True)
        Dim VersionUpdate = myVersions("updateVersion")
        Log.Info("ForceUpdate : Begin (StartNewInstallationMonitor):= " & VersionUpdate)
        Program.StartNewInstallationMonitor(VersionUpdate)
        Log.Info("ForceUpdate : End of (StartNewInstallationMonitor):= " & VersionUpdate)
    End Sub

    Private Sub FormAbout_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyData = Keys.Escape Then
            DialogResult = DialogResult.Cancel
            Me.Hide()
        End If
    End Sub

End Class
