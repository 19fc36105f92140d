' Loads the field dictionary from an embedded semicolon-separated resource into a shared
' Collection keyed by field id, then answers lookups against it. Loading is lazy: the getters call
' LoadMemDictionary when the collection is Nothing, which fills a staging collection through
' LoadMem2 and Read1DicoLine and publishes it only on success. Read1DicoLine keeps a field only if
' the user profile's field-list bits allow its group, and it also fills the most-popular
' collection. ResetEfDictionaryCol forces the next lookup to reload.
Imports System.Globalization
Imports System.IO
Imports Newtonsoft.Json
Friend Module ModDicoManagement

    ''' <summary>
    ''' Keyed by the field id as a string, such as "42"; Nothing means not loaded yet.
    ''' </summary>
    Public EfDictionaryCol As Collection
    Private ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger("ModDicoManagement")

    ''' <summary>
    ''' Created once and never cleared, so on a reload, ids already present stay and are not added
    ''' again.
    ''' </summary>
    Public EfMostPopularCol As Collection

    Private DicoLock As New Object

    ''' <summary>
    ''' Staging collection that exists only while LoadMemDictionary holds the lock; Read1DicoLine
    ''' adds to it instead of EfDictionaryCol during that time.
    ''' </summary>
    Private LoadingCol As Collection


    ''' <summary>
    ''' Only the main collection is dropped; the next GetEfDictionaryCol or GetDicoInfo rebuilds it
    ''' from the resource.
    ''' </summary>
    Public Sub ResetEfDictionaryCol()

        EfDictionaryCol = Nothing

    End Sub

    Public Function GetEfDictionaryCol() As Collection

        If EfDictionaryCol Is Nothing Then
            LoadMemDictionary()

        End If

        Return EfDictionaryCol
    End Function
    ''' <summary>
    ''' Returns the info of one dico item, or nothing if not fond
    ''' </summary>
    ''' <param name="FielId">the field to get</param>
    ''' <returns>the Dico item or nothing</returns>
    Public Function GetDicoInfo(ByVal FielId As String) As ClsDicoItem

        If EfDictionaryCol Is Nothing Then LoadMemDictionary()
        Try
            Dim ItemKey As String = FielId
            If EfDictionaryCol.Contains(ItemKey) Then
                Return CType(EfDictionaryCol.Item(ItemKey), ClsDicoItem)
            End If
        Catch ex As Exception
            Log.Error("GetDicoInfo", ex)

            Return Nothing
        End Try

        Return Nothing

    End Function
    ''' <summary>
    ''' Returns the info of one dico item, or nothing if not fond
    ''' </summary>
    ''' <param name="FielId">the field to get</param>
    ''' <returns>the Dico item or nothing</returns>
    Public Function GetDicoInfo(ByVal FielId As Integer) As ClsDicoItem

        If EfDictionaryCol Is Nothing Then LoadMemDictionary()

        ' The integer is turned into the same string key form used when loading, so 42 looks up
        ' "42".
        Dim ItemKey As String = CType(FielId, String)
        If EfDictionaryCol.Contains(ItemKey) Then
            Return CType(EfDictionaryCol.Item(ItemKey), ClsDicoItem)
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Verify whether a given field exists in the dico
    ''' </summary>
    ''' <param name="field">the field to verify</param>
    ''' <returns> true if the field is valid</returns>
    Public Function IsValidField(ByVal field As String) As Boolean

        ' Only the part before the first slash is checked, so "123/abc" is checked as "123".
        If field.Contains("/") Then
            field = field.Split(CChar("/"))(0)
        End If

        Return EfDictionaryCol.Contains(field)


    End Function

    ''' <summary>
    ''' True means the dictionary is not loaded and must be loaded before use.
    ''' </summary>
    Public Function Ctrl_UpdateDico() As Boolean


        If EfDictionaryCol Is Nothing Then
            Return True
        Else
            Return False
        End If

    End Function


    Private Function getValue(ByRef Line As String, ByRef pos As Integer) As String


        Dim EndPos As Integer
        Dim value As String = ""

        ' When pos is 0 or past the end, the result is "" and pos is left unchanged.
        If (pos > 0) And (pos <= Len(Line)) Then

            If Mid(Line, pos, 1) = """" Then
                ' For a quoted field, the search for the separator starts at the closing quote, so
                ' semicolons inside the quotes stay part of the value.
                EndPos = InStr(pos + 1, Line, """")
                If EndPos > 0 Then EndPos = InStr(EndPos, Line, ";")
            Else
                If InStr(pos, Line, ";") > 0 Then
                    EndPos = InStr(pos, Line, ";")


                Else
                    EndPos = pos
                End If
            End If

            ' A semicolon right at pos means an empty field, which gives "". With no semicolon
            ' left, the rest of the line is the last field.
            If pos = EndPos Then
                If InStr(pos, Line, ";") = 0 Then
                    value = Mid(Line, pos)
                Else
                    value = ""
                End If

            Else
                value = Trim(Mid(Line, pos, EndPos - pos))
            End If

            If EndPos = 0 Then
                value = Mid(Line, pos)
            End If

            pos = 0
            If EndPos <> 0 Then
                pos = EndPos + 1

            End If

        End If

        If Mid(value, 1, 1) = """" Then
            value = Mid(value, 2, Len(value) - 2)
        End If


        Return value


    End Function

    ''' <summary>
    ''' Returns True only when a dictionary with more than one entry is present after the call. It
    ''' returns False when another call had already loaded it.
    ''' </summary>
    Private Function LoadMemDictionary() As Boolean

        Log.Debug("-------->>> SyncLock DicoLock")
        ' The second Nothing check inside the lock keeps two threads from both loading. The
        ' collection is assigned only after it is filled, so a later call never sees it partial.
        SyncLock DicoLock
            If EfDictionaryCol IsNot Nothing Then
                Log.Debug("<<<<-----Exit Function148---- SyncLock DicoLock")
                Return False

            End If
            LoadingCol = New Collection


            Try
                If LoadMem2("") Then EfDictionaryCol = LoadingCol
            Finally
                LoadingCol = Nothing
            End Try
        End SyncLock
        Log.Debug("<<<<-- SyncLock DicoLock")

        ' Checked outside the lock, so a failed load gives False and leaves EfDictionaryCol
        ' Nothing for the next caller to retry.
        Return EfDictionaryCol IsNot Nothing AndAlso EfDictionaryCol.Count > 1

    End Function

    ''' <summary>
    ''' Checks if a flag is set in a bit field
    ''' </summary>
    ''' <param name="X">the bit field</param>
    ''' <param name="n">the flag to be tested</param>
    ''' <returns> true if flag is set</returns>
    Public Function BitTest(ByVal X As Integer, ByVal n As Integer) As Boolean
        Dim res As Boolean = False

        ' -1 means all bits set, so every flag matches. Otherwise, for X = 6 and n = 2 the result
        ' is True, and for n = 0 it is always False.
        If X = -1 Then
            res = True
        Else
            res = ((X And n) <> 0)
        End If
        Return res

    End Function

    ''' <summary>
    ''' Returns False and leaves EfDictionaryCol Nothing when the resource is missing or its first
    ''' line lacks "Version:". That first line is only checked and never parsed as a field.
    ''' </summary>
    Private Function LoadMem2(ByVal FName As String) As Boolean

        Dim FileD As StringReader

        Dim line As String

        Dim p As Integer

        Try

            FileD = New StringReader(My.Resources.EfDictionary)

        Catch ex As Exception
            FormMain.InvoqueIfMessageBox("ERROR 6145 : file EfDictionary does not exists! ", System.Windows.MessageBoxButton.OK, "https://help.example/excel-add-in/latest/", Nothing, False)
            EfDictionaryCol = Nothing
            Return False


        End Try
        If LoadingCol Is Nothing Then LoadingCol = New Collection
        'Fill the map containing the fields most popular
        If EfMostPopularCol Is Nothing Then EfMostPopularCol = New Collection

        line = FileD.ReadLine()
        p = InStr(line, "Version:")
        If p = 0 Then
            FormMain.InvoqueIfMessageBox("ERROR 6146 : invalide file EfDictionary - no version ! ", System.Windows.MessageBoxButton.OK, "https://help.example/excel-add-in/latest/", Nothing, False)
            FileD.Close()
            EfDictionaryCol = Nothing
            Return False

        End If

        While True
            line = FileD.ReadLine()
            If IsNothing(line) Then Exit While
            Read1DicoLine(line)


        End While
        FileD.Close()
        Return True

    End Function

    ''' <summary>
    ''' Parses one line in a fixed column order and returns the item. If a value fails conversion,
    ''' the error is logged and the item keeps only the fields set before it, but it is still
    ''' stored.
    ''' </summary>
    Public Function Read1DicoLine(ByVal line As String) As ClsDicoItem

        Dim item As New ClsDicoItem
        Dim pos As Integer

        pos = 1
        Try
            item.FieldId = CInt(getValue(line, pos))

            item.SetFieldName(getValue(line, pos))


            item.Category = getValue(line, pos)
            Dim tmp As String = getValue(line, pos)

            ' "0" or an empty value means the field does not scale and has factor 1. A numeric
            ' value such as "2.5" is read with the invariant culture and gives 2.5.
            If tmp <> "0" And tmp <> "" Then
                item.IsScalableField = True
                If EfIsNumeric(tmp) Then
                    item.ScaleFactor = Convert.ToDouble(tmp, CultureInfo.InvariantCulture)
                End If
                If item.ScaleFactor = 0 Then item.ScaleFactor = 1 'Replace the wrong values by one

            Else
                item.IsScalableField = False
                item.ScaleFactor = 1

            End If

            item.MostPopular = getValue(line, pos)

            item.IsYearDependent = CInt(getValue(line, pos))
            item.CurrencyConvSource = getValue(line, pos)

            ' "&nbsp;" is matched in any case, "#NA" only exactly.
            If LCase(item.CurrencyConvSource) = "&nbsp;" Or item.CurrencyConvSource = "#NA" Then item.CurrencyConvSource = ""

            item.SourceProvider = getValue(line, pos)

            item.PermissioningBit = CInt(getValue(line, pos))


            item.GlossaryLink = getValue(line, pos)
            item.InterimFlag = CInt(getValue(line, pos))


            item.FieldType = UCase(getValue(line, pos))

            item.CategWizard = getValue(line, pos)

            item.KeyItem = getValue(line, pos)

            item.Family = getValue(line, pos)

            item.Comment = getValue(line, pos)

            item.SortOrder = getValue(line, pos)

            item.Tri = getValue(line, pos)
            item.FieldGrpId = CInt(getValue(line, pos))

            item.isQRGlobScaleFactApplicable = CInt(getValue(line, pos))
            item.DisplayName = getValue(line, pos)


        Catch ex As Exception
            Log.Error("Read1DicoLine", ex)
        End Try

        If CStr(item.FieldId) <> "" Then
            ' A field is kept when its group bits overlap the user's field-list bits, or when it
            ' has no group (0).
            If BitTest(UserProfile.FieldListId, item.FieldGrpId) Or item.FieldGrpId = 0 Then
                Try
                    ' Outside a load, LoadingCol is Nothing, so items go straight into the
                    ' published collection.
                    Dim targetCol As Collection = If(LoadingCol, EfDictionaryCol)
                    ' When an id appears twice, the first line wins and later ones are skipped.
                    If targetCol.Contains(CStr(item.FieldId)) = False Then
                        targetCol.Add(item, CStr(item.FieldId))
                    End If

                Catch ex As Exception
                    Log.Error("EfDictionaryCol.Add", ex)
                    ModCommon.EfInternalError(3442, "Field " & CStr(item.FieldId) & "is duplicate in the Dictionary", True)
                End Try
            End If


            ' Most-popular entries are added without the permission check above.
            If item.MostPopular.Equals("MP") Then
                If EfMostPopularCol.Contains(CStr(item.FieldId)) = False Then
                    EfMostPopularCol.Add(item, CStr(item.FieldId))
                End If
            End If
        End If
        Return item

    End Function

    ''' <summary>
    ''' EfCode is either one code or a 2-D array of codes, and the three outputs take the same
    ''' shape. A code not in the dictionary throws inside the Try, so its output cells stay empty,
    ''' or the scalar outputs stay unchanged.
    ''' </summary>
    Public Sub SetDictionaryInfo(ByRef EfCode As Object, ByRef FieldName As Object, ByRef DefaultSacleFactor As Object, ByRef HLinkInfo As Object)

        Dim m As Integer
        Dim n As Integer

        Dim item As ClsDicoItem

        If IsArray(EfCode) Then


            ReDim FieldName(UBound(EfCode, 1), UBound(EfCode, 2))
            ReDim DefaultSacleFactor(UBound(EfCode, 1), UBound(EfCode, 2))
            ReDim HLinkInfo(UBound(EfCode, 1), UBound(EfCode, 2))
            For m = 0 To UBound(EfCode, 1)
                For n = 0 To UBound(EfCode, 2)


                    Try
                        item = CType(EfDictionaryCol.Item(CStr(EfCode(m, n))), ClsDicoItem)
                        FieldName(m, n) = item.GetFieldName()
                        ' For arrays the scale factor is always 1, while the scalar case below
                        ' returns the field's own ScaleFactor.
                        DefaultSacleFactor(m, n) = 1
                        HLinkInfo(m, n) = item.GlossaryLink

                    Catch ex As Exception

                    End Try

                Next

            Next
        Else
            Try
                item = CType(EfDictionaryCol.Item(CStr(EfCode)), ClsDicoItem)
                FieldName = item.GetFieldName()
                DefaultSacleFactor = item.ScaleFactor
                HLinkInfo = item.GlossaryLink
            Catch ex As Exception

            End Try
        End If


    End Sub

    Public Function IsLoadedDico() As Boolean

        Return (Not EfDictionaryCol Is Nothing)

    End Function


    ''' <summary>
    ''' Tries a number with the invariant culture, such as "1.5" giving 1.5, then a date through
    ''' ConvertToDateSerial. Otherwise it returns the text, with "null" and "NA" turned into "".
    ''' </summary>
    Public Function EfConvertFromStringToVariant(ByVal s As String) As Object

        Try
            Return Convert.ToDouble(s, CultureInfo.InvariantCulture)

        Catch ex As Exception
            Log.Warn("EfConvertFromStringToVariant", ex)
        End Try
        Try


            Return ConvertToDateSerial(s)
        Catch ex As Exception
            Log.Warn("EfConvertFromStringToVariant", ex)

        End Try
        If (s = "null") Or (s = "NA") Then
            s = ""
        End If

        ' Return the original string
        Return s

    End Function


    ''' <summary>
    ''' Writes indented JSON to EfJsonDictionary.txt in the current directory and replaces any
    ''' existing content.
    ''' </summary>
    Private Sub WriteJsonDictionary(ByVal dico As Dictionary(Of Integer, ClsDicoItem))

        Dim json As String = Newtonsoft.Json.JsonConvert.SerializeObject(dico, Formatting.Indented)
        My.Computer.FileSystem.WriteAllText("EfJsonDictionary.txt", json, False)

    End Sub


End Module
