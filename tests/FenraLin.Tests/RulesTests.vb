''' <summary>
''' FenraLin's own rules that need no window and no server.
''' </summary>
Public Class RulesTests

    <Fact>
    Public Sub ListViewSortComparesByTheColumnType()
        Dim items = {"10", "9", "100"}.Select(Function(t) New ListViewItem({"x", t})).ToList()
        items.Sort(Function(a, b) New FenraLin.ClsListViewItemCompare(1, SortOrder.Ascending, "int").Compare(a, b))
        Assert.Equal({"9", "10", "100"}, items.Select(Function(i) i.SubItems(1).Text).ToArray())
        items.Sort(Function(a, b) New FenraLin.ClsListViewItemCompare(1, SortOrder.Descending, "string").Compare(a, b))
        Assert.Equal({"9", "100", "10"}, items.Select(Function(i) i.SubItems(1).Text).ToArray())
    End Sub

End Class
