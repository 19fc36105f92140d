Imports System.ComponentModel

''' <summary>
''' Lists the user's lists and writes the constituents of the chosen one into the sheet.
''' </summary>
Public Class FormMyLists
    Public myJob As ClsJob

    ''' <summary>
    ''' Shared because the callers set it on the instance they hold, while ActivateOpenForm shows a
    ''' new one. True (DOWNLOADMYLIST, NEWLIST) lets the user choose between codes only and full
    ''' company details. False (the list table function) keeps the layout the job already carries.
    ''' </summary>
    Public Shared DownloadCompanies As Boolean = True

    Private Sub FormMyLists_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Reset so that any close without a started download runs the follow-up macro in the
        ' Closing handler.
        myJob.syncCommandSuccess = False
        ModSettings.OnOpenWindows(Me, myJob, True)
        chkEfCodes.Visible = DownloadCompanies
        chkEfCodes.Checked = myJob.EfCodeDldOnly
        FillListsView()
    End Sub

    Private Sub FormMyLists_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        StopProgressBar(Nothing)
    End Sub

    ''' <summary>
    ''' Lists the user's lists in a view, one row a list keyed by its name: name, number of companies
    ''' and date (FormUploadList and FormBrowseLists list them too). Row 0 of GetMyLists is its
    ''' header row; the lists follow as (size, name, yyyyMMdd).
    ''' </summary>
    Friend Shared Sub FillMyLists(view As ListView)
        view.Items.Clear()
        Dim myLists As Array = GetMyLists()
        For li As Integer = 1 To myLists.GetLength(0) - 1
            If IsNothing(myLists(li, 1)) Then Continue For
            Dim item As ListViewItem = view.Items.Add(myLists(li, 1).ToString, myLists(li, 1).ToString, "")
            item.SubItems.Add(CStr(myLists(li, 0)))
            item.SubItems.Add(ConvertIsoStringToDate(myLists(li, 2)).ToShortDateString)
        Next
    End Sub

    ''' <summary>
    ''' The list named in the job's option is selected when present, otherwise the first one.
    ''' </summary>
    Private Sub FillListsView()
        FillMyLists(ListsListView)
        If ListsListView.Items.Count = 0 Then Exit Sub
        Dim selected As ListViewItem = ListsListView.Items(0)
        For Each item As ListViewItem In ListsListView.Items
            If item.Name.Equals(myJob.myOptionString, StringComparison.OrdinalIgnoreCase) Then selected = item
        Next
        selected.Selected = True
        selected.EnsureVisible()
        ListsListView.Select()
    End Sub

    ''' <summary>
    ''' Blank fields are filled with empty strings only for a full download, as FormListIndex does.
    ''' </summary>
    Private Sub SetEfCodeList(listName As String)
        myJob.EfCodeList.Clear()
        For Each c As ClsCompany In GetMyListsConstituantsNew(listName)
            If myJob.EfCodeDldOnly = False Then
                If IsNothing(c.Isin) Then c.Isin = String.Empty
                If IsNothing(c.Ticker) Then c.Ticker = String.Empty
                If IsNothing(c.Country) Then c.Country = String.Empty
            End If
            myJob.EfCodeList.Add(c)
        Next
    End Sub

    Private Sub DownloadList()
        If ListsListView.SelectedItems.Count = 0 Then
            Beep()
            Exit Sub
        End If

        Dim listName As String = ListsListView.SelectedItems(0).Name
        Cursor = Cursors.WaitCursor
        SetEfCodeList(listName)
        Cursor = Cursors.Default

        ' An empty list leaves the dialog open and launches nothing.
        If myJob.EfCodeList.Count = 0 Then
            Beep()
            Exit Sub
        End If

        ' Set before Close so the Closing handler skips the follow-up macro.
        myJob.syncCommandSuccess = True
        LaunchDownloadListEndThead(myJob, "UserList", listName)
        Me.DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub btnDownloadList_Click(sender As Object, e As EventArgs) Handles btnDownloadList.Click
        DownloadList()
    End Sub

    Private Sub ListsListView_DoubleClick(sender As Object, e As EventArgs) Handles ListsListView.DoubleClick
        DownloadList()
    End Sub

    Private Sub FormMyLists_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown, ListsListView.KeyDown
        If e.KeyCode = Keys.Enter Then
            DownloadList()
        ElseIf e.KeyCode = Keys.Escape Then
            myJob.syncCommandSuccess = False
            Close()
        End If
    End Sub

    Private Sub FormMyLists_Closing(sender As Object, e As CancelEventArgs) Handles MyBase.Closing
        ' Covers every way of closing, including the title-bar button.
        If Not myJob.syncCommandSuccess Then
            LaunchPostMarco(myJob)
        End If
    End Sub

    Private Sub ChkEfCodes_CheckedChanged(sender As Object, e As EventArgs) Handles chkEfCodes.CheckedChanged
        ' Read by SetEfCodeList when the download starts.
        myJob.EfCodeDldOnly = chkEfCodes.Checked
    End Sub

End Class
