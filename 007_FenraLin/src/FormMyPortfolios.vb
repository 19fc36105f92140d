' Lists the user's portfolios, with their descriptions, from ClsLantetixPortfolios.GetPortfolios
' and selects the first one. A button, a double-click or Enter stores the selected name on myJob,
' starts the download thread and closes the form with OK. myJob.syncCommandSuccess is cleared on
' load and set only just before a download starts. Closing runs LaunchPostMarco while it is still
' False, so any close without a download runs the follow-up. The check box writes
' myJob.EfCodeDldOnly as soon as it changes.
Imports System.ComponentModel

''' <summary>
''' Lists the user's portfolios and writes the positions of the chosen one into the sheet.
''' </summary>
Public Class FormMyPortfolios
    Public myJob As ClsJob

    Private Sub FormMyPortfolios_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' A True value left on the job would otherwise make Closing skip the post macro even when
        ' nothing is downloaded.
        myJob.syncCommandSuccess = False
        ModSettings.OnOpenWindows(Me, myJob, True)
        ' A change here raises CheckedChanged, which writes the same value back to the job.
        chkEfCodes.Checked = myJob.EfCodeDldOnly
        FillPortfoliosView()
    End Sub

    Private Sub FormMyPortfolios_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        StopProgressBar(Nothing)
    End Sub

    ''' <summary>
    ''' GetPortfolios gives one row per portfolio (name, description) and a last row left empty;
    ''' Nothing means the portfolio server could not be read.
    ''' </summary>
    Private Sub FillPortfoliosView()
        PortfoliosListView.Items.Clear()
        Dim portfolios As Array = ClsLantetixPortfolios.GetPortfolios()
        If IsNothing(portfolios) Then
            FormMain.InvoqueIfMessageBox("Your portfolios cannot be retrieved. Please check your Lantetix login and try again.", System.Windows.MessageBoxButton.OK, "https://helpcenter.example/excel-add-in/latest/", Nothing, False)
            Exit Sub
        End If

        For i As Integer = 0 To portfolios.GetLength(0) - 1
            ' Rows without a name, such as the empty last row, get no item.
            If IsNothing(portfolios(i, 0)) Then Continue For
            Dim name As String = portfolios(i, 0).ToString
            ' The name is also the item's key, which DownloadPortfolio reads back through Name.
            Dim item As ListViewItem = PortfoliosListView.Items.Add(name, name, "")
            item.SubItems.Add(If(IsNothing(portfolios(i, 1)), String.Empty, portfolios(i, 1).ToString))
        Next

        ' With no portfolios nothing is selected, so Download, double-click and Enter only beep.
        If PortfoliosListView.Items.Count > 0 Then
            PortfoliosListView.Items(0).Selected = True
            PortfoliosListView.Select()
        End If
    End Sub

    Private Sub DownloadPortfolio()
        If PortfoliosListView.SelectedItems.Count = 0 Then
            Beep()
            Exit Sub
        End If

        ' The download thread takes the portfolio name from the job, so it is set before the
        ' thread starts.
        myJob.PortfolioName = PortfoliosListView.SelectedItems(0).Name
        ' Set before Close so the Closing handler skips the follow-up macro.
        myJob.syncCommandSuccess = True
        ClsLantetixPortfolios.LaunchDownloadPortfolioThread(myJob)
        Me.DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub btnDownload_Click(sender As Object, e As EventArgs) Handles btnDownload.Click
        DownloadPortfolio()
    End Sub

    Private Sub PortfoliosListView_DoubleClick(sender As Object, e As EventArgs) Handles PortfoliosListView.DoubleClick
        DownloadPortfolio()
    End Sub

    Private Sub FormMyPortfolios_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown, PortfoliosListView.KeyDown
        If e.KeyCode = Keys.Enter Then
            DownloadPortfolio()
        ElseIf e.KeyCode = Keys.Escape Then
            myJob.syncCommandSuccess = False
            Close()
        End If
    End Sub

    Private Sub FormMyPortfolios_Closing(sender As Object, e As CancelEventArgs) Handles MyBase.Closing
        ' This covers Escape, the window's close button and a failed load alike.
        If Not myJob.syncCommandSuccess Then
            LaunchPostMarco(myJob)
        End If
    End Sub

    Private Sub ChkEfCodes_CheckedChanged(sender As Object, e As EventArgs) Handles chkEfCodes.CheckedChanged
        ' Read by GetDetailPortfolio when the download runs.
        myJob.EfCodeDldOnly = chkEfCodes.Checked
    End Sub

End Class
