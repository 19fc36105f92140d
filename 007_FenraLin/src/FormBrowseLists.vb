''' <summary>
''' Picker of the Quick Report wizard: lists the user's lists or the indexes with constituents, and
''' hands the chosen name to AddCompaniesFromList, which adds its companies to the selection. Set
''' AddCompaniesFromList and TypeOfList before ShowDialog.
''' </summary>
Public Class FormBrowseLists

    Public Enum TypeList
        MyLists
        IndexConstituents
    End Enum

    Public AddCompaniesFromList As Action(Of String)
    Public TypeOfList As TypeList

    ''' <summary>
    ''' The callers reuse one instance with another list type, so the list is rebuilt on every show.
    ''' </summary>
    Private Sub FormBrowseLists_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Not Me.Visible Then Exit Sub
        Cursor = Cursors.WaitCursor
        ListsView.Items.Clear()
        If TypeOfList = TypeList.MyLists Then
            FillMyLists()
        Else
            FillIndexes()
        End If
        Cursor = Cursors.Default
        If ListsView.Items.Count > 0 Then ListsView.Items(0).Selected = True
        ListsView.Select()
    End Sub

    ''' <summary>
    ''' The rows of FormMyLists; their dates have no column here.
    ''' </summary>
    Private Sub FillMyLists()
        Me.Text = "Browse My Lists"
        ColumnName.Text = "List Name"
        ColumnInfo.Text = "Nb. Comp."
        FormMyLists.FillMyLists(ListsView)
    End Sub

    ''' <summary>
    ''' Same source as FormListIndex: column 0 is the index name, column 1 its country.
    ''' </summary>
    Private Sub FillIndexes()
        Me.Text = "Browse Index Constituents"
        ColumnName.Text = "Index Name"
        ColumnInfo.Text = "Country"
        Dim indexes As Array = GetIndexesWithComponents()
        If IsNothing(indexes) Then Exit Sub
        For i As Integer = 0 To indexes.GetLength(0) - 1
            Dim item As ListViewItem = ListsView.Items.Add(indexes(i, 0).ToString, indexes(i, 0).ToString, "")
            item.SubItems.Add(CStr(indexes(i, 1)))
        Next
    End Sub

    ''' <summary>
    ''' The companies are added while the dialog is still up, then it closes with OK.
    ''' </summary>
    Private Sub AddSelectedList()
        If ListsView.SelectedItems.Count = 0 OrElse IsNothing(AddCompaniesFromList) Then
            Beep()
            Exit Sub
        End If
        Cursor = Cursors.WaitCursor
        AddCompaniesFromList(ListsView.SelectedItems(0).Name)
        Cursor = Cursors.Default
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        AddSelectedList()
    End Sub

    Private Sub ListsView_DoubleClick(sender As Object, e As EventArgs) Handles ListsView.DoubleClick
        AddSelectedList()
    End Sub

    Private Sub ListsView_KeyDown(sender As Object, e As KeyEventArgs) Handles ListsView.KeyDown
        If e.KeyCode = Keys.Enter Then AddSelectedList()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

End Class
