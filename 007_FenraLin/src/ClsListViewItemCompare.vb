''' <summary>
''' Orders ListView rows by the text of one column's subitems, for use as a ListView sorter. The
''' constructor fixes the column index, the direction and a type tag. With the tag "string" the text
''' is compared, with "int" both values are parsed as Double, and with "date" both are parsed as
''' dates. Any other tag treats every pair as equal. Rows that lack the column sort first in
''' ascending order and last in descending order.
''' </summary>
Public Class ClsListViewItemCompare
    Implements IComparer

    ''' <summary>
    ''' Zero-based subitem index, where index 0 is the item's own text.
    ''' </summary>
    Private col As Integer
    Private typeCol As String
    Private sortOrder As SortOrder

    Public Sub New(column As Integer, s As SortOrder, type As String)
        col = column
        sortOrder = s
        typeCol = type
    End Sub

    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        Dim lvResult As Integer

        Dim valueX As ListViewItem = CType(x, ListViewItem)
        Dim valueY As ListViewItem = CType(y, ListViewItem)

        ' Compare the two items.
        Try
            ' Descending swaps the operands, which also moves missing subitems to the other end.
            ' Two items that both lack the column count as equal.
            Dim missingX As Boolean = valueX.SubItems.Count <= col OrElse IsNothing(valueX.SubItems(col))
            Dim missingY As Boolean = valueY.SubItems.Count <= col OrElse IsNothing(valueY.SubItems(col))
            If missingX AndAlso missingY Then
                lvResult = 0
            ElseIf sortOrder = SortOrder.Ascending Then
                If missingX Then
                    lvResult = -1
                ElseIf missingY Then
                    lvResult = 1
                ElseIf typeCol.Equals("string") Then
                    lvResult = String.Compare(valueX.SubItems(col).Text, valueY.SubItems(col).Text)
                ElseIf typeCol.Equals("int") Then
                    ' Despite the "int" tag, values are parsed as Double, so "2.5" sorts before
                    ' "10", whereas a text comparison would put "10" first.
                    lvResult = Double.Parse(valueX.SubItems(col).Text).CompareTo(Double.Parse(valueY.SubItems(col).Text))
                ElseIf typeCol.Equals("date") Then
                    lvResult = Date.Parse(valueX.SubItems(col).Text).CompareTo(Date.Parse(valueY.SubItems(col).Text))
                Else
                    lvResult = 0
                End If
            Else
                If missingX Then
                    lvResult = 1
                ElseIf missingY Then
                    lvResult = -1
                ElseIf typeCol.Equals("string") Then
                    lvResult = String.Compare(valueY.SubItems(col).Text, valueX.SubItems(col).Text)
                ElseIf typeCol.Equals("int") Then
                    lvResult = Double.Parse(valueY.SubItems(col).Text).CompareTo(Double.Parse(valueX.SubItems(col).Text))
                ElseIf typeCol.Equals("date") Then
                    lvResult = Date.Parse(valueY.SubItems(col).Text).CompareTo(Date.Parse(valueX.SubItems(col).Text))
                Else
                    lvResult = 0
                End If
            End If
        Catch
        End Try

        ' If parsing throws, the empty Catch leaves lvResult at its default of 0, so a pair with
        ' an unparsable value compares as equal.
        Return lvResult

    End Function

End Class
