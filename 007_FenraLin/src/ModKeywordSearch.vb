' Searches the data dictionary for items that match a free-text keyword. ReadAliasXML and
' ReadPoidsXML must run first, because they fill the module-level alias and weight collections
' from embedded XML resources, and the splitting and weighting code reads those collections
' without checking them. For text input, KeywordSearch walks the dictionary and first tries a
' word-prefix match on each field name. It then splits the keyword into uppercase, singularised,
' alias-replaced tokens through SplitKeyword and SearchAlias, and asks FindKeywords whether all of
' them occur in the field name or the display name. FindKeywords splits the target string the same
' way and scores it with CalculatePoids.
Option Explicit On
Imports System.Xml
Imports System.IO
Imports Lantetix.Excel.Common.Utils

Module ModKeywordSearch
    ''' <summary>
    ''' Keyed by normalised alias text (uppercase, spaces turned into underscores, final S dropped),
    ''' with each entry holding the dictionary name that the alias maps to; it stays Nothing until
    ''' ReadAliasXML runs.
    ''' </summary>
    Private AliasCol As Collection
    ''' <summary>
    ''' Weight per uppercase field word, already divided by ten; it stays Nothing until ReadPoidsXML
    ''' runs.
    ''' </summary>
    Private PoidsCol As Collection

    Structure SEARCH_FILES
        Public Field As ClsDicoItem
        Public Poids As Double
    End Structure

    ''' <summary>
    ''' Returns matching items in dictionary order, each at most once, since every branch adds the
    ''' current item no more than once per pass.
    ''' </summary>
    Public Function KeywordSearch(ByVal SearchKeyword As String) As List(Of ClsDicoItem)

        'Portage de la fonction Access RechercheMotsCles du module Efmc qui retourne un tableau EfMotsClesTable => tableau de type TRouge (Field As String, Poids As Double)
        'IAN-116: renvoyer la liste des items du dictionnaire dont le nom technique correspond au mot élément

        Dim myEfMotsCles As New List(Of ClsDicoItem)
        SearchKeyword = SearchKeyword.Trim
        ' When the trimmed keyword is reported empty, the dictionary is not searched and the empty
        ' list is returned.
        If SearchKeyword.IsEmpty() Then
            Return myEfMotsCles
        End If
        For Each myItem As ClsDicoItem In ModDicoManagement.EfDictionaryCol
            Dim myFieldName As String = myItem.GetFieldName
            ' A numeric keyword is used as a dictionary key: it is looked up directly on the first
            ' pass and the loop then exits, so at most one item is returned, and none when the
            ' dictionary is empty.
            If IsNumeric(SearchKeyword) Then
                ' On test si  le mot est dans la liste et si la condition est vraie
                If ModDicoManagement.EfDictionaryCol.Contains(SearchKeyword) Then
                    myEfMotsCles.Add(CType(ModDicoManagement.EfDictionaryCol(SearchKeyword), ClsDicoItem))
                End If
                Exit For
            Else
                'Alphanumériques

                If myFieldName.AnyWordStartsWith(SearchKeyword) Then
                    myEfMotsCles.Add(myItem)
                Else
                    ' Tokens are rebuilt for each item that failed the prefix test; for example,
                    ' "market prices" becomes MARKET and PRICE before alias replacement, and the
                    ' item matches only if both tokens appear.
                    Dim myKeywords() As String = SplitKeyword(SearchKeyword)
                    Dim myPoids As Double = FindKeywords(myKeywords, myFieldName)
                    If myPoids > 0 Then
                        myEfMotsCles.Add(myItem)
                    Else
                        'Recherche sur le DisplayName
                        myPoids = FindKeywords(myKeywords, myItem.DisplayName)
                        If myPoids > 0 Then
                            myEfMotsCles.Add(myItem)
                        End If
                    End If
                End If
            End If

        Next

        Return myEfMotsCles

    End Function

    ''' <summary>
    ''' With ConvertKeywords False, the tokens are returned before alias replacement; the result is
    ''' an empty array (upper bound -1) when the input holds only spaces or parentheses.
    ''' </summary>
    Public Function SplitKeyword(ByVal MyKeywords As String, Optional ByVal ConvertKeywords As Boolean = True) As String()

        'Permet transformer la clé de recherche en tableau de mots-clés

        Dim myKeyword As String
        Dim myCurKey As Long
        Dim mySplit As Long
        Dim myEfMoteClesTable() As String

        Dim myPluralKeyword As String = ""

        myCurKey = 0
        MyKeywords = UCase(Trim(MyKeywords))
        ReDim myEfMoteClesTable(-1)

        ' Consumes the string one space-separated word at a time; runs of spaces yield empty
        ' words, which are dropped at the check below.
        While MyKeywords <> ""

            mySplit = InStr(MyKeywords, " ")
            If mySplit > 0 Then
                myKeyword = Left(MyKeywords, CInt(mySplit - 1))
                'reste du mot clé
                MyKeywords = Mid(MyKeywords, CInt(mySplit + 1))
            Else
                myKeyword = MyKeywords
                MyKeywords = ""
            End If

            'suppression des S final
            If Len(myKeyword) > 4 And Right(myKeyword, 1) = "S" Then myKeyword = Left(myKeyword, Len(myKeyword) - 1)

            ' The final S is tested before parentheses are removed, so "PRICES" becomes PRICE but
            ' "(PRICES)" stays PRICES; words of four letters or fewer, such as BUS, keep their S.
            myKeyword = myKeyword.Replace("(", "")
            myKeyword = myKeyword.Replace(")", "")

            If myKeyword <> "" Then
                ReDim Preserve myEfMoteClesTable(myCurKey)
                myEfMoteClesTable(myCurKey) = myKeyword
                myCurKey = myCurKey + 1
            End If
        End While
        'Recherche synonymes
        If Not myPluralKeyword = "" Then
            Dim mySingleKeywordTable() As String
            mySingleKeywordTable = SplitKeyword(myPluralKeyword, False)
            Dim i As Integer
            For i = 0 To UBound(mySingleKeywordTable)
                ReDim Preserve myEfMoteClesTable(myCurKey)
                myEfMoteClesTable(myCurKey) = mySingleKeywordTable(i)
                myCurKey = myCurKey + 1
            Next
        End If
        If ConvertKeywords Then
            Return SearchAlias(myEfMoteClesTable)
        Else
            Return myEfMoteClesTable
        End If

    End Function

    ''' <summary>
    ''' Replaces tokens with the names their aliases map to, trying one token, then two joined by an
    ''' underscore, then three; a matched group is consumed whole by advancing i, which VB.NET
    ''' honours inside a For loop. Example: MARKET CAP with the key MARKET_CAP gives that key's name
    ''' and skips CAP. Unmatched tokens pass through unchanged, and the last token is only tried
    ''' alone.
    ''' </summary>
    Private Function SearchAlias(ByVal KeywordTable() As String) As String()

        Dim myEfMotsClesTable(-1) As String
        Dim mymax As Integer

        mymax = UBound(KeywordTable)

        For i As Integer = 0 To mymax
            If AliasCol.Contains(KeywordTable(i)) Then
                AddKeyword(myEfMotsClesTable, CType(AliasCol(KeywordTable(i)), String))
            Else
                If i <= mymax - 1 Then
                    'combinaison de deux mots
                    If AliasCol.Contains(KeywordTable(i) & "_" & KeywordTable(i + 1)) Then
                        AddKeyword(myEfMotsClesTable, CType(AliasCol(KeywordTable(i) & "_" & KeywordTable(i + 1)), String))
                        i = i + 1
                    Else
                        'combinaison de trois mots
                        If i <= mymax - 2 Then
                            If AliasCol.Contains(KeywordTable(i) & "_" & KeywordTable(i + 1) & "_" & KeywordTable(i + 2)) Then
                                AddKeyword(myEfMotsClesTable, CType(AliasCol(KeywordTable(i) & "_" & KeywordTable(i + 1) & "_" & KeywordTable(i + 2)), String))
                                i = i + 2
                            Else
                                AddKeyword(myEfMotsClesTable, KeywordTable(i))
                            End If
                        Else
                            AddKeyword(myEfMotsClesTable, KeywordTable(i))
                        End If
                    End If
                Else
                    'combinaison de trois mots
                    If i <= mymax - 2 Then
                        If AliasCol.Contains(KeywordTable(i) & "_" & KeywordTable(i + 1) & "_" & KeywordTable(i + 2)) Then
                            AddKeyword(myEfMotsClesTable, CType(AliasCol(KeywordTable(i) & "_" & KeywordTable(i + 1) & "_" & KeywordTable(i + 2)), String))
                            i = i + 2
                        Else
                            AddKeyword(myEfMotsClesTable, KeywordTable(i))
                        End If
                    Else
                        AddKeyword(myEfMotsClesTable, KeywordTable(i))
                    End If
                End If
            End If
        Next
        Return myEfMotsClesTable

    End Function

    ''' <summary>
    ''' Appends each space-separated word of NewKeyword in turn, so an alias name of several words
    ''' becomes several tokens; the array grows by one slot per word and must already exist, even if
    ''' empty.
    ''' </summary>
    Private Sub AddKeyword(ByRef myKeywordTable() As String, ByVal NewKeyword As String)

        'Permet d'utiliser l'ajout de mots clés à l'occasion de la conversion d'alias, c'est-à-dire que si un alias se décompose en plusieurs mots clés ceux ci sont transformés individuellement
        Dim i As Integer
        Dim myTable() As String
        myTable = NewKeyword.Split(" "c)
        For i = 0 To UBound(myTable)
            ReDim Preserve myKeywordTable(UBound(myKeywordTable) + 1)
            myKeywordTable(UBound(myKeywordTable)) = myTable(i)
        Next

    End Sub

    ''' <summary>
    ''' Returns 0 unless every search token equals some token of myString after the same splitting
    ''' and alias replacement; otherwise it returns the weight of myString's own tokens, not of the
    ''' search tokens. An empty KeywordTable therefore gives the full weight of any string.
    ''' </summary>
    Public Function FindKeywords(ByVal KeywordTable() As String, ByVal myString As String) As Double

        Dim idx1, idx2 As Long
        'Fonction qui renvoie le poids d'une chaine si les mots clés ont été trouvés sinon 0
        Dim myStringKeywordTable() As String

        myStringKeywordTable = SplitKeyword(myString)
        For idx1 = LBound(KeywordTable) To UBound(KeywordTable)
            For idx2 = LBound(myStringKeywordTable) To UBound(myStringKeywordTable)
                If myStringKeywordTable(CInt(idx2)) = KeywordTable(CInt(idx1)) Then
                    ' Found: GoTo skips the Return 0 and moves on to the next search token.
                    GoTo ThisWord
                End If
            Next
            Return 0
ThisWord:
        Next
        Return CalculatePoids(myStringKeywordTable)

    End Function

    ''' <summary>
    ''' Parses the embedded alias XML and remembers the last element name, so each text node is
    ''' routed by the element it sits in; a NAME text must come before its ALIAS texts, which all
    ''' map to that name. AliasCol is rebuilt from scratch on each call.
    ''' </summary>
    Public Sub ReadAliasXML()

        'Variables
        Dim reader As XmlReader = XmlReader.Create(New StringReader(My.Resources.EfAlias))
        Dim myName As String = ""
        Dim myElement As String
        'Traitement
        AliasCol = New Collection

        While reader.Read
            Select Case reader.NodeType
                Case XmlNodeType.Element
                    myElement = UCase(reader.Name)

                Case XmlNodeType.Text
                    Select Case myElement
                        Case "NAME"
                            myName = UCase(reader.Value).Trim

                        Case "ALIAS"
                            Dim myAlias As String
                            myAlias = UCase(reader.Value).Trim
                            'On remplace les espaces par un underscore
                            myAlias = myAlias.Replace(" ", "_")
                            'suppression des S final
                            If Len(myAlias) > 4 And Right(myAlias, 1) = "S" Then myAlias = Left(myAlias, Len(myAlias) - 1)

                            'BMA_/_ADIF = Market Cap - Correction pour gérer les alias comportant le symbole "/"
                            If myAlias.Contains("/") And myAlias.Length >= 6 Then
                                ' An alias that contains a slash and has at least six characters
                                ' is also stored as its two halves joined by _ and by _/_; for
                                ' example, PRICE/BOOK gives the keys PRICE_BOOK, PRICE_/_BOOK and
                                ' PRICE/BOOK. Collection.Add throws if a key is already present.
                                AliasCol.Add(myName, String.Concat(myAlias.Split("/"c)(0), "_", myAlias.Split("/"c)(1)))
                                AliasCol.Add(myName, String.Concat(myAlias.Split("/"c)(0), "_/_", myAlias.Split("/"c)(1)))
                            End If
                            AliasCol.Add(myName, myAlias)
                    End Select
            End Select

        End While

    End Sub

    ''' <summary>
    ''' Parses the embedded weight XML into PoidsCol, keyed by the uppercase text of the preceding
    ''' NAME element.
    ''' </summary>
    Public Sub ReadPoidsXML()

        'Variables
        Dim reader As XmlReader = XmlReader.Create(New StringReader(My.Resources.EfPoids))
        Dim myElement As String = ""
        Dim myField As String = ""
        'Traitement
        PoidsCol = New Collection
        Dim myPoids As Double = 0
        While reader.Read
            Select Case reader.NodeType
                Case XmlNodeType.Element
                    myElement = UCase(reader.Name)

                Case XmlNodeType.Text
                    Select Case myElement
                        Case "NAME"
                            myField = UCase(reader.Value).Trim

                        Case "POIDS"
                            Dim myString As String = reader.Value.Trim
                            If IsNumeric(myString) Then
                                ' A value of 5 is stored as 0.5; a non-numeric value reuses the
                                ' previous entry's weight, or 0 for the first entry.
                                myPoids = CDbl(myString) / 10
                            End If
                            ' A repeated NAME makes Collection.Add throw.
                            PoidsCol.Add(myPoids, myField)
                    End Select
            End Select
        End While

    End Sub

    ''' <summary>
    ''' Sums one weight per token: the stored weight when the token is a key in PoidsCol, otherwise
    ''' 1. Example: MARKET stored at 0.5 and CAP absent give 1.5. An empty array gives 0, which
    ''' KeywordSearch reads as no match. The table arrives as Object and is indexed late-bound.
    ''' </summary>
    Private Function CalculatePoids(ByRef myStringTable As Object) As Double

        'Fonction qui renvoie le poids d'une chaine en fonction des poids issus de la variable "Poids"
        Dim myStringPoids As Double = 0 'Variable renvoyée par la fonction
        Dim i As Integer

        For i = 0 To UBound(myStringTable)
            If PoidsCol.Contains(CStr(myStringTable(i))) Then
                myStringPoids += PoidsCol(myStringTable(i))
            Else
                myStringPoids += 1
            End If
        Next

        CalculatePoids = myStringPoids
    End Function
End Module
