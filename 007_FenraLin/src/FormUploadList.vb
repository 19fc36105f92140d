''' <summary>
''' Uploads the job's company codes, already checked by the UPLOADLIST command, as a user list.
''' An existing list of the same name is replaced or merged through FormReplacePG.
''' </summary>
Public Class FormUploadList
    Public InitCompleted As Boolean
    Public myJob As ClsJob

    Private Sub FormUploadList_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = "Upload List of " & myJob.EfCodeList.Count & " companies"
        FormMyLists.FillMyLists(CustomLists)
        OnOpenWindows(Me, myJob, True)
        List_name.Select()
    End Sub

    Private Sub FormUploadList_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        ' Only the first activation stops the progress bar and brings the form forward.
        If InitCompleted Then Return
        InitCompleted = True
        StopProgressBar(Nothing)
        Me.Activate()
    End Sub

    Private Sub CustomLists_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CustomLists.SelectedIndexChanged
        If CustomLists.SelectedItems.Count > 0 Then List_name.Text = CustomLists.SelectedItems(0).Name
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        Dim listName As String = Trim(List_name.Text)

        If listName = "" Then
            FormMain.InvoqueIfMessageBox("Your list's name can not be empty.", Windows.MessageBoxButton.OK, "https://helpcenter.example/excel-add-in/latest/", Nothing, False)
            Return
        End If
        If Not ModPeerGroup.IsValidPgName(listName) Then
            FormMain.InvoqueIfMessageBox("Invalid list name. Some characters are not allowed.", Windows.MessageBoxButton.OK, "https://helpcenter.example/excel-add-in/latest/", Nothing, False)
            Return
        End If

        ' Names match ignoring case. Replace deletes the old list in FormReplacePG; merge keeps it
        ' and the upload adds the codes to it.
        For Each item As ListViewItem In CustomLists.Items
            If item.Name.Equals(listName, StringComparison.OrdinalIgnoreCase) Then
                FormReplacePG.fromPortfolioForm = False
                FormReplacePG.myPG = item.Name
                If FormReplacePG.ShowDialog(Me) = DialogResult.Cancel Then Return
                listName = item.Name
                Exit For
            End If
        Next

        Cursor = Cursors.WaitCursor
        Dim uploaded As Boolean = ModPeerGroup.UploadPG(listName, myJob.EfCodeList)
        Cursor = Cursors.Default

        ' UploadPG has already shown the server error; the dialog stays open to retry or cancel.
        If Not uploaded Then Return

        SendLogToServer("EXCEL_UploadList_2.0", "ListName :" & listName, myJob.EfCodeList.Count & " companies")
        ShowNotifyMessage(String.Format("List ""{0}"" uploaded with {1} companies!", listName, myJob.EfCodeList.Count), 3000)
        Me.DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Close()
    End Sub

End Class
