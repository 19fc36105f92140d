' Lists the indexes returned by ModServerTables.ListIndexes in a ListView so the user can pick one
' with OK, a double-click or Enter. The list loads only once, on the first Activated event, and
' InitCompleted guards it. The OK button is enabled only while an item is selected. On confirm,
' the chosen text goes into IndexSelected, and a modeless form also passes it with myJob to
' WriteIndexConstituants. A failed load sets the dialog result to Cancel.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Net.Http


Public Class FormIndex

    ''' <summary>
    ''' Filled from the first selected item's text when OK is accepted with a selection.
    ''' </summary>
    Public IndexSelected As String
    Public InitCompleted As Boolean
    Public myJob As ClsJob

#Region "Form Events"

    Private Sub FormList2_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated

        Me.Refresh()
        ' InitCompleted is set before Activate is called below, so activations after the first one
        ' return here without reloading.
        If InitCompleted = True Then
            Exit Sub
        End If
        InitCompleted = True
        Me.Activate()
        ListView2.Sorting = SortOrder.None
        ListView2.Items.Add("Loading Index ...")
        Me.Refresh()

        Dim StoreCursor As Cursor
        StoreCursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor
        ' On success the rows are sorted once and sorting is switched off again, so later items
        ' keep the order they are added in.
        If UploadIdxListBox(ListView2) Then
            ListView2.Sorting = SortOrder.Ascending
            ListView2.Sort()
            ListView2.Sorting = SortOrder.None
            Me.Cursor = StoreCursor
            CheckEnableButtonStatus()
            ModCircleBar.StopProgressBar(Nothing)
        Else
            Me.Cursor = StoreCursor
            Me.DialogResult = DialogResult.Cancel
        End If
    End Sub

    Private Function UploadIdxListBox(ByRef myListView As ListView) As Boolean
        Dim IndexList As Object = Nothing
        Dim i As Integer  '     The Loop Control Variable

        ' The lone "Loading Index ..." placeholder counts as one item, so it does not skip the
        ' load; more than one item means the list is already filled.
        If myListView.Items.Count > 1 Then
            Return True
        End If
        Application.DoEvents()
        If Not ModServerTables.ListIndexes(IndexList) Then
            Return False
        End If
        ' Removes the placeholder before the real rows are added.
        ListView2.Items.Clear()
        ' IndexList is read as a two-dimensional array: column 0 of each row becomes the item text
        ' and column 1 its first subitem.
        For i = 0 To UBound(IndexList, 1)

            Dim s0 As ListViewItem
            s0 = myListView.Items.Add(IndexList(i, 0))
            s0.SubItems.Add(IndexList(i, 1))
            myListView.Refresh()
        Next i

        Return True
    End Function

#End Region

#Region "Accept Button"


    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click

        ' With nothing selected, this only refreshes the OK button and the form stays open.
        If ListView2.SelectedItems.Count = 0 Then
            CheckEnableButtonStatus()
            Exit Sub
        End If

        IndexSelected = ListView2.SelectedItems(0).Text
        ListView2.Sorting = SortOrder.None

        ' Only a modeless form writes the constituents for myJob here.
        If Not Me.Modal Then
            WriteIndexConstituants(myJob, IndexSelected)
        End If

        Me.Close()
        Me.DialogResult = DialogResult.OK

    End Sub

    Private Sub ListView2_DoubleClick(sender As Object, e As EventArgs)
        ButtonOK_Click(sender, e)
    End Sub
#End Region

#Region "Cancel Button"

    Private Sub ListView2_Click()
        CheckEnableButtonStatus()
    End Sub

    Private Sub CheckEnableButtonStatus()
        If ListView2.SelectedItems.Count < 1 Then
            ButtonOK.Enabled = False
        Else
            ButtonOK.Enabled = True
        End If
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        ListView2.Sorting = SortOrder.None
        ' The form is shown modeless, where the button's DialogResult does not close it.
        Me.Close()
    End Sub

#End Region

    Private Sub ListView2_DoubleClick1(sender As Object, e As EventArgs) Handles ListView2.DoubleClick
        ButtonOK_Click(sender, e)
    End Sub

    Private Sub ListView2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView2.SelectedIndexChanged
        CheckEnableButtonStatus()
    End Sub

    Private Sub FormList2_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Enter goes through the same path as OK, and SuppressKeyPress keeps the key from reaching
        ' the focused control.
        If e.KeyData = Keys.Enter Then
            ButtonOK_Click(sender, e)
            e.SuppressKeyPress = True
        ElseIf e.KeyData = Keys.Escape Then
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    Private Sub FormList2_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        OnOpenWindows(Me, myJob, True)
    End Sub

    Private Sub FormIndex_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
    End Sub
End Class
