''' <summary>
''' Turns HTML text, read from a file or passed in, into a two-dimensional array of cell texts.
''' ReadNextTag walks the text as alternating text and tag nodes, carrying its position in a
''' SIMPLE_READER, and GetTagValue gives a node's tag name or text. GetSimpleHtml runs that walk
''' twice: the first pass only counts rows and cells to size the array, and the second pass fills
''' it, cleaning each text with RemoveCRLF.
''' </summary>
Public Class ClsHtmlParser
    Private HtmlText As String

    ''' <summary>
    ''' PosSart and PosEnd are 1-based positions in HtmlText; NodeType is 0 before the first read, 1
    ''' for an opening tag, 2 for text and 3 for a closing tag, and Balise holds the upper-case tag
    ''' name.
    ''' </summary>
    Public Structure SIMPLE_READER
        Dim PosSart As Integer
        Dim PosEnd As Integer
        Dim Balise As String
        Dim NodeType As Integer
    End Structure

    ''' <summary>
    ''' A non-empty FileName wins: the file's whole content is read and myString is ignored.
    ''' </summary>
    Sub New(ByRef FileName As String, ByRef myString As String)
        If FileName <> "" Then
            HtmlText = My.Computer.FileSystem.ReadAllText(FileName)
        Else
            HtmlText = myString
        End If

    End Sub

    ''' <summary>
    ''' Matching ignores case because the text is upper-cased first; "&lt;TABLE" needs no closing
    ''' bracket, so "&lt;table border=1&gt;" matches, while "&lt;HTML" must be followed directly by
    ''' "&gt;".
    ''' </summary>
    Function IsHtmFile() As Boolean
        Dim TestText As String
        Dim Index As Integer
        TestText = UCase(HtmlText)
        IsHtmFile = False
        Index = InStr(TestText, "<TABLE")
        If Index > 0 Then
            IsHtmFile = True
        Else
            Index = InStr(TestText, "<HTML>")
            If Index > 0 Then
                IsHtmFile = True
            End If
        End If

    End Function

    ''' <summary>
    ''' Moves myReader to the next node, or returns False and leaves it unchanged when no further
    ''' "&lt;" or "&gt;" is found, so text after the last tag is never returned. After a text node
    ''' it reads the tag starting at that text's "&lt;", and after a tag it reads the text up to the
    ''' next "&lt;".
    ''' </summary>
    Private Function ReadNextTag(ByRef myReader As SIMPLE_READER) As Boolean

        Dim Index As Integer
        Dim myNewReader As New SIMPLE_READER
        Select Case myReader.NodeType
            Case 0
                myNewReader.PosSart = 1
                myNewReader.PosEnd = InStr(myReader.PosEnd + 1, HtmlText, "<")
                If myNewReader.PosEnd = 0 Then
                    ReadNextTag = False
                    Exit Function
                End If
                myNewReader.NodeType = 2
                myReader = myNewReader
                ReadNextTag = True
            Case 1, 3
                myNewReader.PosSart = myReader.PosEnd + 1
                myNewReader.PosEnd = InStr(myReader.PosEnd + 1, HtmlText, "<")
                If myNewReader.PosEnd = 0 Then
                    ReadNextTag = False
                    Exit Function
                End If
                myNewReader.NodeType = 2
                myReader = myNewReader
                ReadNextTag = True
            ' For example, "<td class=x>" gives "TD CLASS=X", which has no leading slash and is
            ' cut at the first space, leaving "TD" with NodeType 1.
            Case 2
                myNewReader.PosSart = myReader.PosEnd
                myNewReader.PosEnd = InStr(myReader.PosEnd + 1, HtmlText, ">")
                If myNewReader.PosEnd = 0 Then
                    ReadNextTag = False
                    Exit Function
                End If
                myNewReader.Balise = Trim(UCase(Mid(HtmlText,
                                                    myNewReader.PosSart + 1,
                                                    myNewReader.PosEnd - myNewReader.PosSart - 1)))
                If Left(myNewReader.Balise, 1) = "/" Then
                    myNewReader.Balise = Mid(myNewReader.Balise, 2)
                    myNewReader.NodeType = 3
                Else
                    myNewReader.NodeType = 1
                End If
                Index = InStr(myNewReader.Balise, " ")
                If Index > 0 Then
                    myNewReader.Balise = Left(myNewReader.Balise, Index - 1)
                End If
                myReader = myNewReader
                ReadNextTag = True

            Case Else
                EfInternalError(2344, "", False)
                ReadNextTag = False
        End Select

    End Function

    ''' <summary>
    ''' For text, the range starts after the previous "&gt;" or at position 1 and stops before the
    ''' next "&lt;", so the markup itself is left out.
    ''' </summary>
    Private Function GetTagValue(ByRef myReader As SIMPLE_READER) As String
        Select Case myReader.NodeType
            Case 1, 3
                GetTagValue = myReader.Balise
            Case 2
                GetTagValue = Mid(HtmlText,
                                  myReader.PosSart,
                                  myReader.PosEnd - myReader.PosSart)
            Case Else
                EfInternalError(2345, "", False)
                GetTagValue = ""
        End Select
    End Function

    ''' <summary>
    ''' Only IsFirst and SimpleHtml carry over between the two passes; every counter is redeclared
    ''' inside the outer loop, so the second pass walks the text from the same starting state. Level
    ''' counts open tags, pTable, pRow and pCell hold the levels of the current table, row and cell,
    ''' and qRow and qCell give the array index being filled.
    ''' </summary>
    Public Function GetSimpleHtml() As Array
        Dim SimpleHtml As Array = Nothing
        Dim IsFirst As Boolean = True
        While True
            Dim Level As Integer = 0
            Dim Balise As String = ""
            Dim pTable As Integer = 0
            Dim pRow As Integer = -1
            Dim pCell As Integer = -1
            Dim qTable As Integer = -1
            Dim qRow As Integer = -1
            Dim qCell As Integer = -1
            Dim qCellMax As Integer = -1
            ' Keeps the enclosing table level while a TABLE or TBODY is open, so closing it
            ' restores the outer one. For example, "<table><tbody><tr>" sets pTable to 2, so the
            ' row must sit at level 3.
            Dim TableStack As New System.Collections.Generic.Stack(Of Integer)
            Dim myReader As New SIMPLE_READER
            myReader.PosSart = 0
            myReader.PosEnd = 0
            myReader.NodeType = 0

            Try

                While ReadNextTag(myReader)

                    Select Case myReader.NodeType
                        Case 1
                            Level = Level + 1
                            Balise = myReader.Balise
                            Select Case Balise
                                Case "TABLE", "TBODY"
                                    TableStack.Push(pTable)
                                    pTable = Level
                                Case "TR"
                                    ' A TR counts only when it sits directly under the table
                                    ' or tbody level, and a TD only when it sits directly
                                    ' under a counted row. qCell restarts at each row, so the
                                    ' array width comes from the largest cell count of any
                                    ' row read.
                                    If Level = pTable + 1 Then
                                        pRow = Level
                                        qRow = qRow + 1
                                        qCell = -1
                                    End If
                                Case "TD"
                                    If Level = pRow + 1 Then
                                        pCell = Level
                                        qCell = qCell + 1
                                        If qCell > qCellMax Then qCellMax = qCell
                                    End If
                                ' Any other tag directly inside a counted cell does not raise
                                ' Level, and the text after it counts as cell text, so
                                ' "<td>A<b>B</b></td>" gives "A B".
                                Case Else
                                    If pCell = Level - 1 Then
                                        Level = Level - 1
                                        Balise = "TD"
                                    End If
                            End Select
                        Case 2
                            Select Case UCase(Balise)
                                Case "TABLE"
                                Case "TR"
                                Case "TD"
                                    ' Only the second pass writes, once the array exists; several
                                    ' fragments in one cell are joined with a space.
                                    If Not (IsFirst) And pCell = Level Then
                                        If IsNothing(SimpleHtml(qRow, qCell)) Then
                                            SimpleHtml(qRow, qCell) = RemoveCRLF(GetTagValue(myReader))
                                        Else
                                            SimpleHtml(qRow, qCell) = SimpleHtml(qRow, qCell) & " " & RemoveCRLF(GetTagValue(myReader))
                                        End If
                                    End If
                            End Select
                        Case 3
                            Select Case myReader.Balise
                                Case "TABLE"
                                    If TableStack.Count > 0 Then pTable = TableStack.Pop() Else pTable = 0
                                Case "TBODY"
                                    If TableStack.Count > 0 Then pTable = TableStack.Pop() Else pTable = 0
                                Case "TR"
                                    If Level = pTable + 1 Then
                                        pRow = 0
                                    End If
                                Case "TD"
                                    If Level = pRow + 1 Then
                                        pCell = 0
                                    End If
                                ' The closing tag of a tag flattened inside a cell raises Level
                                ' here, so the shared decrement below leaves Level at the cell's
                                ' level.
                                Case Else
                                    If pCell = Level Then
                                        Level = Level + 1
                                    End If
                            End Select
                            Level = Level - 1
                    End Select

                End While
                ' When no row was counted, the result is a 1 by 2 array with the whole cleaned
                ' text in its first cell.
                If qRow < 0 Then
                    SimpleHtml = Array.CreateInstance(GetType(Object), 1, 2)
                    SimpleHtml(0, 0) = RemoveCRLF(HtmlText)
                    Exit While
                End If
                ' The first pass ends by sizing the array from the largest row and cell indexes;
                ' the second pass returns the filled array.
                If IsFirst Then
                    SimpleHtml = Array.CreateInstance(GetType(Object), qRow + 1, qCellMax + 1)
                    IsFirst = False
                Else
                    Return SimpleHtml
                End If
            Catch ex As Exception
                ' An exception in either pass gives Nothing, never a partly filled array.
                Return Nothing
            End Try
        End While
        Return SimpleHtml
    End Function


    Private Function RemoveCRLF(ByVal Instring As String) As Object
        ' CRLF is replaced before lone CR and LF, so a pair becomes one space rather than two.
        ' Entities are then decoded, so "&amp;" becomes "&", and the result is trimmed.
        Instring = Instring.Replace(vbCrLf, " ")
        Instring = Instring.Replace(vbCr, " ")
        Instring = Instring.Replace(vbLf, " ")
        Instring = System.Net.WebUtility.HtmlDecode(Instring)

        RemoveCRLF = Trim(Instring)
    End Function
End Class
