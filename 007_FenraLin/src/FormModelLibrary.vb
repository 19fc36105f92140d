' Lets the user pick a model from the model library and open it for the current job. On load, a
' category list starting with "All" and one model group per category are built. Picking a category
' lists its displayable models. Picking a model shows its details and enables either the company
' search or the list combo, depending on the model's mode. The search region keeps the last search
' results in AutoCompCompany, which later selection reads back by company code.
Imports Lantetix.Excel.Common

Public Class FormModelLibrary

    ''' <summary>
    ''' Holds the results of the last company search. FillCompany reads it by key, so it is only
    ''' filled once FillAutoComList has run.
    ''' </summary>
    Dim AutoCompCompany As Collection

    Public myJob As ClsJob

    Private Sub FormModelLibrary_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles MyBase.Load

        OnOpenWindows(Me, myJob, True)

        lstCateg.Items.Clear()
        TxtDetails.Clear()
        ' "All" is added first and without a key. The category selection handler matches on its
        ' text to list every displayable model.
        lstCateg.Items.Add("All")
        FillMyListsListView()

        Dim MyItem As ClsModelItem
        For Each MyItem In GetModelLibraryCol()
            ' Categories are added with the category as key, so ContainsKey skips repeats. The
            ' "Push" category is never offered.
            If Not lstCateg.Items.ContainsKey(MyItem.ModelCategory) And Not MyItem.ModelCategory.Equals("Push") Then
                lstCateg.Items.Add(MyItem.ModelCategory, MyItem.ModelCategory, MyItem.ModelCategory)
                ' Each group uses the category as both key and header, so the selection handler
                ' can find a model's group by its category.
                lstModel.Groups.Add(New ListViewGroup(MyItem.ModelCategory, MyItem.ModelCategory))
            End If
        Next

    End Sub

    Private Sub FormModelLibrary_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles MyBase.Activated

        StopProgressBar(Nothing)

    End Sub

    Private Sub lstCateg_ItemSelectionChanged(ByVal sender As System.Object,
                                              ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) _
                                              Handles lstCateg.ItemSelectionChanged
        '' things to be done as soon as a category is selected
        lstModel.Items.Clear()
        TxtDetails.Clear()

        Dim MyItem As ClsModelItem
        For Each MyItem In GetModelLibraryCol()
            ' Every model is added with ModelId as its item key and as its Tag. The model details
            ' lookup and OpenModel both resolve the model through that id.
            If MyItem.ModelCategory.Equals(e.Item.Text) And MyItem.ModelDisplay = True Then
                lstModel.Items.Add(MyItem.ModelId, MyItem.DisplayName, 0).Tag = MyItem.ModelId
                lstModel.Items.Item(MyItem.ModelId).Group = lstModel.Groups.Item(MyItem.ModelCategory)
            ElseIf e.Item.Text = "All" And MyItem.ModelDisplay = True Then
                lstModel.Items.Add(MyItem.ModelId, MyItem.DisplayName, 0).Tag = MyItem.ModelId
                lstModel.Items.Item(MyItem.ModelId).Group = lstModel.Groups.Item(MyItem.ModelCategory)
            End If
        Next

    End Sub

    Private Sub lstModel_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) _
    Handles lstModel.DoubleClick
        ' Double-clicking reuses OpenModel so the same empty-selection checks apply.
        OpenModel.PerformClick()
    End Sub

    Private Sub lstModel_ItemSelectionChanged(ByVal sender As Object,
                                              ByVal e As ListViewItemSelectionChangedEventArgs) _
                                              Handles lstModel.ItemSelectionChanged

        TxtDetails.Clear()
        ' The Tag set when listing holds ModelId, which is the key into the library collection.
        Dim ThisModel As ClsModelItem = GetModelLibraryCol().Item(e.Item.Tag)
        ' Each "[# vbcrlf #]" marker becomes a line break followed by "- ". For example, "A[#
        ' vbcrlf #]B" shows as "- A" and "- B" on two lines.
        TxtDetails.Text = "- " & Replace(ThisModel.ModelInfos, "[# vbcrlf #]", vbCrLf & "- ")

        ' Mode 1 enables company search only, mode 2 enables the list combo only, and any other
        ' mode disables both.
        Select Case ThisModel.ModelMode
            Case 1
                TXTSeachCompDefPG.Enabled = True
                ComboList.Enabled = False
            Case 2
                TXTSeachCompDefPG.Enabled = False
                ComboList.Enabled = True
            Case Else
                TXTSeachCompDefPG.Enabled = False
                ComboList.Enabled = False
        End Select

    End Sub

    Private Sub OpenModel_Click(ByVal sender As Object, ByVal e As EventArgs) _
    Handles OpenModel.Click

        ' With nothing selected, the user hears a beep and the form stays open.
        If lstModel.Items.Count = 0 OrElse lstModel.SelectedItems.Count = 0 Then
            Beep()
            Exit Sub
        End If

        ' The item's Name is its ModelId. The current combo selection is passed whatever the
        ' model's mode.
        openTemplate(myJob, lstModel.SelectedItems.Item(0).Name, ComboList.SelectedItem)

        Me.Close()

    End Sub

#Region "Load Company//PeerGroup"


    Private Sub TXTSeachCompDefPG_GotFocus(sender As Object, e As EventArgs) Handles TXTSeachCompDefPG.GotFocus
        TXTSeachCompDefPG.Text = ""
    End Sub

    Private Sub TXTSeachCompDefPG_LostFocus(sender As Object, e As EventArgs) Handles TXTSeachCompDefPG.LostFocus
        ' An emptied box gets its prompt text back when focus leaves it.
        If TXTSeachCompDefPG.Text.Length < 1 Then TXTSeachCompDefPG.Text = "Enter a Company Name, Code, ISIN or Ticker"
    End Sub


    Private Sub BtnSearchDefPG_Click(sender As Object, e As EventArgs) Handles BtnSearchDefPG.Click
        '' Fill AutocompleteTextBox List
        FillAutoComList()
    End Sub

    Private Sub FillAutoComList()
        AutoCompCompany = SearchJaltarelInstrument(TXTSeachCompDefPG.Text, False)
        LVIDefPG.Items.Clear()
        '' if only one element then autoFill

        If AutoCompCompany.Count = 1 Then
            LVIDefPG.Visible = False
            Dim comp As ClsCompany
            comp = AutoCompCompany.Item(1)
            TXTSeachCompDefPG.Text = comp.Code & " - " & comp.Name
        ElseIf AutoCompCompany.Count = 0 Then
            LVIDefPG.Visible = False
            Beep()
        Else
            Dim MyC As ClsCompany
            For Each MyC In AutoCompCompany
                ' Matches are shown once per Code, with a flag image keyed by country. Inactive
                ' companies are shown in gray.
                If LVIDefPG.Items.ContainsKey(MyC.Code) = False Then
                    If Not MyC.IsActive Then
                        LVIDefPG.Items.Add(MyC.Code, MyC.Name, "drap_" & MyC.Country & ".png").ForeColor = Color.Gray
                    Else
                        LVIDefPG.Items.Add(MyC.Code, MyC.Name, "drap_" & MyC.Country & ".png")
                    End If
                End If
            Next
            LVIDefPG.Visible = True
            LVIDefPG.Refresh()
            ' Focus moves to the list so a match can be picked at once.
            LVIDefPG.Focus()
        End If

    End Sub

    Private Sub TXTSeachCompDefPG_KeyDown(sender As Object, e As KeyEventArgs) Handles TXTSeachCompDefPG.KeyDown
        If e.KeyCode = Keys.Enter Then
            BtnSearchDefPG.PerformClick()
        End If
    End Sub

    Private Sub LVIDefPG_DoubleClick(sender As Object, e As EventArgs) Handles LVIDefPG.DoubleClick
        FillCompany()
    End Sub

    Private Sub FillCompany()
        Dim comp As ClsCompany
        ' Reads the selected item's Name, which is the company Code, as the key into
        ' AutoCompCompany. A selected item is required.
        comp = AutoCompCompany.Item(LVIDefPG.SelectedItems.Item(0).Name)
        TXTSeachCompDefPG.Text = comp.Code & " - " & comp.Name
        LVIDefPG.Items.Clear()
        LVIDefPG.Visible = False
    End Sub

#End Region

#Region "Load Lists"

    Private Sub FillMyListsListView()
        ComboList.Items.Clear()
        Dim myLists As Array = GetMyLists()
        If IsNothing(myLists) Then Exit Sub
        ' Row 0 is skipped and column 1 of each later row becomes an entry. A four-row array
        ' yields three entries.
        For i As Integer = 1 To myLists.GetLength(0) - 1
            ComboList.Items.Add(myLists(i, 1).ToString)
        Next
    End Sub

#End Region

    Private Sub FormModelLibrary_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) _
    Handles Me.Closing

    End Sub


End Class
