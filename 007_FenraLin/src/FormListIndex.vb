' Shows a dialog listing indexes with flag icons. Picking one by button, double-click or Enter
' fills the job's code list with that index's constituents, starts the download and closes the
' dialog. The shared job object carries the codes-only mode and a success flag. The flag is
' cleared on load and set only once a download is launched. The closing handler runs the post step
' while the flag is still false, so Escape and plain closes both reach it.
Imports System.ComponentModel
Public Class FormListIndex
    ''' <summary>
    ''' Must be assigned before the form is shown, because Load dereferences it straight away.
    ''' </summary>
    Public myJob As ClsJob

    Private Sub FormListIndex_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        myJob.syncCommandSuccess = False
        ModSettings.OnOpenWindows(Me, myJob, True)
        FillIndexListView()
    End Sub

    Private Sub FormListIndex_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        StopProgressBar(Nothing)
    End Sub

    Private Sub FillIndexListView()

        Dim list As Array
        Dim i As Integer

        IndexListView.Items.Clear()

        list = GetIndexesWithComponents()

        If IsNothing(list) Then
            Exit Sub
        End If

        ' Each row is a two-column array: column 0 is the index name, used as both key and text,
        ' and column 1 picks the icon; a row ("X", "fr") gets image "drap_fr.png".
        For i = 0 To list.GetLength(0) - 1
            IndexListView.Items.Add(list(i, 0).ToString, list(i, 0).ToString, "drap_" + list(i, 1).ToString + ".png")
        Next

        IndexListView.SelectedItems.Clear()
        ' Preselecting the first row lets Enter download at once, without a click.
        IndexListView.Items.Item(0).Selected = True
        IndexListView.Select()

    End Sub

    Private Sub SetEfCodeList()

        myJob.EfCodeList.Clear()

        For Each c As ClsCompany In GetMyIndexConstituantsNew(IndexListView.SelectedItems.Item(0).Name)
            ' Null fields are blanked only when codes-only mode is off; in that mode companies are
            ' added unchanged.
            If myJob.EfCodeDldOnly = False Then
                If IsNothing(c.Isin) Then
                    c.Isin = String.Empty
                End If

                If IsNothing(c.Ticker) Then
                    c.Ticker = String.Empty
                End If

                If IsNothing(c.Country) Then
                    c.Country = String.Empty
                End If
            End If
            myJob.EfCodeList.Add(c)
        Next

        ' OK is set only when the index has constituents; otherwise the dialog stays open and
        ' DownloadList launches nothing.
        If Not myJob.EfCodeList.Count = 0 Then
            Me.DialogResult = DialogResult.OK
        End If

    End Sub

    Private Sub DownloadList(ByVal sender As Object, ByVal e As EventArgs) Handles btnDownloadList.Click
        DownloadList()
    End Sub

    Private Sub DownloadList()

        Dim index As String

        If IndexListView.SelectedItems.Count = 0 Then
            Beep()
        Else
            index = IndexListView.SelectedItems.Item(0).Name
            SetEfCodeList()

            If Not myJob.EfCodeList.Count = 0 Then
                myJob.syncCommandSuccess = True
                LaunchDownloadListEndThead(myJob, "Constituent", index)
                Close()
            End If
        End If

    End Sub

    Private Sub IndexListView_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles IndexListView.MouseMove

        IndexListView.ShowItemToolTips = True

        Dim myListViewItem As New ListViewItem

        Try
            ' GetItemAt returns Nothing over empty space, so a tooltip is set only while hovering
            ' a row.
            myListViewItem = IndexListView.GetItemAt(e.X, e.Y)
        Catch ex As Exception

        End Try

        If Not IsNothing(myListViewItem) Then
            myListViewItem.ToolTipText = CompanyGetDetails(myListViewItem.Name)
        End If

    End Sub

    Private Sub IndexListView_DoubleClick(sender As Object, e As EventArgs) Handles IndexListView.DoubleClick
        DownloadList()
    End Sub


    Private Sub ListView_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles IndexListView.KeyDown
        EventKeyDown(sender, e)
    End Sub

    Private Sub FormListIndex_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        EventKeyDown(sender, e)
    End Sub

    Private Sub EventKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)

        If e.KeyCode = Keys.Enter Then
            DownloadList()
        ElseIf e.KeyCode = Keys.Escape Then
            ' Clearing the flag makes the closing handler run the post step for the cancelled
            ' dialog.
            Me.DialogResult = DialogResult.Cancel
            myJob.syncCommandSuccess = False
            Me.Close()
        End If

    End Sub

    Private Sub FormListIndex_Closing(sender As Object, e As CancelEventArgs) Handles MyBase.Closing

        If Not myJob.syncCommandSuccess Then
            LaunchPostMarco(myJob)
        End If

    End Sub

    Private Sub ChkEfCodes_CheckedChanged(sender As Object, e As EventArgs) Handles chkEfCodes.CheckedChanged
        ' SetEfCodeList reads this mode on the next download.
        myJob.EfCodeDldOnly = chkEfCodes.Checked
    End Sub

End Class
