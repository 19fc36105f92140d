' Folds every unused price dated on or before one grid date into a new price stamped with that
' date, and advances the caller's cursor. A date with no new prices adds nothing.
Imports Lantetix.Excel.Common
Friend Module ModFrequencyFilter

    Friend Sub AddItemInterval(Of T As {IPrice, New})(response As List(Of T), Items As IList(Of T), ByRef idx As Integer, day As Date)
        If idx >= Items.Count OrElse Items(idx).Date > day Then
            Return
        End If

        Dim item As T = New T()
        item.Date = day
        item.Open = Items(idx).Open

        Do While idx < Items.Count AndAlso Items(idx).Date <= day
            item.AddValue(Items(idx))
            idx += 1
        Loop

        item.SetPoint(Items(idx - 1))
        response.Add(item)
    End Sub

End Module
