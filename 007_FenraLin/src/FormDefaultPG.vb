Imports System.ComponentModel
Imports System.Threading

''' <summary>
''' Default peer group dialog (ModPeerGroup.Select1DefaultPG): the company found for TxtCompany and
''' the kind of peers (international, regional or domestic); Download writes the peers of that
''' company through WriteDefPGConstituants.
''' </summary>
Public Class FormDefaultPG
    Private Shared ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger("FormDefaultPG")

    Public ThisCompany As ClsSearchEfCode
    Public Interactive As Boolean
    Public InitCompleted As Boolean
    Public myJob As ClsJob

    Private DownloadStarted As Boolean

    ''' <summary>
    ''' Select1DefaultPG shows the form from the job's thread, which runs no message loop, so the
    ''' form is shown on the main form's thread, as FormMain.InvoqueActivateOrOpenForm does.
    ''' </summary>
    Public Shadows Sub Show()
        If Not IsNothing(myMainForm) AndAlso myMainForm.InvokeRequired Then
            myMainForm.BeginInvoke(New MethodInvoker(AddressOf ShowOnMainThread))
        Else
            ShowOnMainThread()
        End If
    End Sub

    Private Sub ShowOnMainThread()
        MyBase.Show()
    End Sub

    Private Sub FormDefaultPG_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ModSettings.OnOpenWindows(Me, myJob, True)
        InitForm()
    End Sub

    Private Sub FormDefaultPG_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        StopProgressBar(Nothing)
        InitForm()
    End Sub

    Private Sub InitForm()
        If InitCompleted Then Exit Sub
        InitCompleted = True
        DownloadStarted = False
        DisplayCompany()
    End Sub

    ''' <summary>
    ''' Shows the company found by ThisCompany; Download is enabled only when there is one.
    ''' </summary>
    Public Sub DisplayCompany()
        If IsNothing(ThisCompany) OrElse String.IsNullOrEmpty(ThisCompany.myCompany.EfCode) Then
            LblCompany.Text = "No company selected"
            cmdOK.Enabled = False
        Else
            With ThisCompany.myCompany
                LblCompany.Text = .EfCode & " - " & .Name & If(String.IsNullOrEmpty(.CtryCode), "", " (" & .CtryCode & ")")
            End With
            cmdOK.Enabled = True
        End If
    End Sub

    Private Sub CmdSearch_Click(sender As Object, e As EventArgs) Handles cmdSearch.Click
        If Trim(TxtCompany.Text) = "" Then
            Beep()
            Exit Sub
        End If
        ThisCompany = New ClsSearchEfCode
        ThisCompany.FindEfCodeFromName(Trim(TxtCompany.Text), "", 0.5, True, True, False)
        ' The name search starts the progress bar once its chooser is closed.
        StopProgressBar(Nothing)
        DisplayCompany()
    End Sub

    ''' <summary>
    ''' Enter searches while the company box has the focus, and downloads elsewhere.
    ''' </summary>
    Private Sub TxtCompany_Enter(sender As Object, e As EventArgs) Handles TxtCompany.Enter
        AcceptButton = cmdSearch
    End Sub

    Private Sub TxtCompany_Leave(sender As Object, e As EventArgs) Handles TxtCompany.Leave
        AcceptButton = cmdOK
    End Sub

    ''' <summary>
    ''' The peers are downloaded and written on their own thread, as the other list forms do, and
    ''' errors are reported as JobExecute reports those of commands.
    ''' </summary>
    Private Sub CmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        If IsNothing(ThisCompany) OrElse String.IsNullOrEmpty(ThisCompany.myCompany.EfCode) Then
            Beep()
            Exit Sub
        End If
        Dim efCode As String = ThisCompany.myCompany.EfCode
        Dim mode As String = If(RadioReg.Checked, "REG", If(RadioDom.Checked, "DOM", "INT"))
        Dim job As ClsJob = myJob

        DownloadStarted = True
        Dim downloadThread As New Thread(Sub() DownloadDefaultPG(job, efCode, mode))
        downloadThread.Name = "Download Default PeerGroup"
        downloadThread.Start()
        Close()
    End Sub

    Private Shared Sub DownloadDefaultPG(job As ClsJob, efCode As String, mode As String)
        StartProgressBar(job)
        Try
            WriteDefPGConstituants(job, efCode, mode)
        Catch ex As ClsSydatixException
            ModNotifyIco.ShowNotifyError(ex.Message, 3000)
        Catch ex As Exception
            Log.Error("DownloadDefaultPG", ex)
        Finally
            StopProgressBar(Nothing)
        End Try
    End Sub

    Private Sub CmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Close()
    End Sub

    ''' <summary>
    ''' Closing without a download answers the job as cancelled.
    ''' </summary>
    Private Sub FormDefaultPG_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        If DownloadStarted Then Exit Sub
        ModSettings.OnClosingForm(Me, myJob, e)
    End Sub
End Class
