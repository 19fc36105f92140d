' Fills and filters a wizard's field list, and moves chosen fields into a selection list together
' with their period settings. RefreshListField walks a result table and drops items by the
' profile's view flag and the current category filter. It adds each FieldId once, with an image
' key picked by GoodLegend. The source checkboxes and the search box re-run filtering through
' FilterListBySource, and the search does so on a background thread. AddFromFieldList copies rows
' into ItemsSelection, asks GetPeriod which kind of period each needs, and opens the matching
' settings dialog while that kind's Init flag in the shared MyPeriod is unset. It then stores the
' period text and keys on the new row's subitems, and FilltxtSaveTemplate refreshes the count
' label.
Partial Public Class FormQuickReportWizard
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Appends matching items to lstfield without clearing it first, so rows already present stay
    ''' and a FieldId already listed is skipped. mycol holds the category tokens allowed under the
    ''' current myCateg filter.
    ''' </summary>
    Private Sub RefreshListField(myResultTable As List(Of ClsDicoItem), mycol As Collection)

        ' Tags the running thread with a random numeric suffix, so each run gets its own thread
        ' name.
        Program.SetThreadName("RefreshListField_" & RandonT.Next)


        For Each MyField As ClsDicoItem In myResultTable

            Try
                ' Fields in category "ZZZ" are listed only when the user profile's IsZZZView flag
                ' is set.
                If Not UserProfile.IsZZZView Then
                    If MyField.Category = "ZZZ" Then Continue For
                End If

                ' No category filter applies when myCateg is Nothing or "All Items". "Most popular
                ' items", in any letter case, keeps only fields whose MostPopular is "MP". Any
                ' other category filters on CategWizard against mycol.
                If Not IsNothing(myCateg) AndAlso Not myCateg.Equals("All Items") Then

                    If UCase(myCateg).Equals("MOST POPULAR ITEMS") Then

                        If Not MyField.MostPopular.Equals("MP") Then
                            Continue For
                        End If

                    Else

                        ' A CategWizard containing spaces holds several tokens, and the field is
                        ' kept only if every token is in mycol. For example, "IS BS" needs both
                        ' "IS" and "BS" in mycol, while a single token needs just itself.
                        If MyField.CategWizard.Contains(" ") Then

                            Dim myTab As String() = Split(MyField.CategWizard, " ")

                            For Each mytab1 As String In myTab

                                If Not mycol.Contains(mytab1) Then
                                    ' GoTo jumps to next_item to skip the whole field from inside
                                    ' the token loop, where Continue For would only move on to the
                                    ' next token.
                                    GoTo next_item
                                End If

                            Next

                        Else
                            If Not mycol.Contains(MyField.CategWizard) Then
                                Continue For
                            End If
                        End If




                    End If

                End If

                ' Both branches add the row, and the ContainsKey check keeps each FieldId at most
                ' once in the list.
                If lstfield.Items.Count = 0 Then
                    Dim myLegend As String = GoodLegend(MyField)
                    lstfield.Items.Add(MyField.FieldId, MyField.NameLabel, myLegend)
                Else
                    If Not lstfield.Items.ContainsKey(MyField.FieldId) Then
                        Dim myLegend As String = GoodLegend(MyField)
                        lstfield.Items.Add(MyField.FieldId, MyField.NameLabel, myLegend)
                    End If
                End If

                ' Every time the count is a multiple of 75, the form repaints and pumps messages
                ' so a long load shows progress. Because the test runs for each kept field, a
                ' skipped duplicate at such a count repaints again.
                If lstfield.Items.Count Mod 75 = 0 Then
                    Refresh()
                    Application.DoEvents()
                End If

            Catch ex As Exception
                ' A failure on one field is logged with its DisplayName, and the loop carries on
                ' with the next field.
                Log.Error("FilterListBySource - " & MyField.DisplayName, ex)
            End Try


next_item:

        Next

        ' Shows the final row count, for example "Search Results (120 items)" when 120 rows are
        ' listed.
        Label13.Text = "Search Results" & " (" & lstfield.Items.Count & " " & "items" & ")"

    End Sub

    ''' <summary>
    ''' Picks the image key for a field row, which AddFromFieldList later tests to choose the
    ''' time-series path. The value "TS" is returned when IsYearDependent is "4". Otherwise a
    ''' provider-specific key comes from the upper-cased SourceProvider, and "Field" is the fallback
    ''' for unknown or empty providers.
    ''' </summary>
    Private Function GoodLegend(ByRef Field As ClsDicoItem) As String

        Dim myLegend As String = "Field"

        ' Tested before the provider, so "TS" wins whatever the provider is.
        If Field.IsYearDependent = "4" Then
            myLegend = "TS"
            Return myLegend
        End If

        If UCase(Field.SourceProvider) = "WVB" Then
            myLegend = "FieldW"
        ElseIf UCase(Field.SourceProvider) = "REUTERS" Or UCase(Field.SourceProvider) = "FACTSET" Or UCase(Field.SourceProvider) = "MORNINGSTAR" Then
            myLegend = "FieldM"
        ElseIf UCase(Field.SourceProvider) = "IN" Then
            myLegend = "FieldI"
        ElseIf UCase(Field.SourceProvider) = "S&P" Then
            myLegend = "FieldS"
        End If

        Return myLegend

    End Function

    ''' <summary>
    ''' Every source checkbox shares this handler and re-filters synchronously with False, whereas
    ''' typing passes True and filters on a thread.
    ''' </summary>
    Private Sub ChkJaltarel_CheckedChanged(sender As Object, e As EventArgs) Handles ChkTS.CheckedChanged, ChkJaltarel.CheckedChanged, ChkWvb.CheckedChanged, ChkWVBReported.CheckedChanged, ChkMorningStar.CheckedChanged, ChkSandP.CheckedChanged
        FilterListBySource(False)
    End Sub


    Private Sub txtFieldSearch_TextChanged(sender As Object, e As EventArgs) Handles txtFieldSearch.TextChanged

        btnFieldSearch.Enabled = True

        ' A search starts at two characters. With fewer, the list is reloaded from btn_item_8's
        ' category instead.
        If txtFieldSearch.TextLength > 1 Then

            ' Only the one thread in myKeywordSearchThread is used. A running or other-state
            ' thread is aborted and replaced, a stopped one is replaced because a Thread starts
            ' only once, and an unstarted one is started as is. The field must already hold a
            ' Thread before the first text change.
            Select Case myKeywordSearchThread.ThreadState

                Case Threading.ThreadState.Running
                    myKeywordSearchThread.Abort()
                    myKeywordSearchThread = New Threading.Thread(Sub() FilterListBySource(True))

                Case Threading.ThreadState.Stopped
                    myKeywordSearchThread = New Threading.Thread(Sub() FilterListBySource(True))

                Case Threading.ThreadState.Unstarted

                Case Else
                    myKeywordSearchThread.Abort()
                    myKeywordSearchThread = New Threading.Thread(Sub() FilterListBySource(True))

            End Select
            myKeywordSearchThread.Start()


        Else
            loadItemsFromCategories(btn_item_8, True)
        End If

    End Sub

    ''' <summary>
    ''' Maps short category codes to display titles, and any unknown code yields an empty string.
    ''' "PR" returns ProfileLabel's current value rather than fixed text.
    ''' </summary>
    Public Function GetCategory(Code As String) As String

        Dim TBresults As String = ""

        Select Case Code

            Case "FH"
                TBresults = "Fundamentals Standardised : Labels : currency,year end and report type"

            Case "IS"
                TBresults = "Fundamentals Standardised : Income Statement"

            Case "BS"
                TBresults = "Fundamentals Standardised : Balance Sheet"

            Case "CF"
                TBresults = "Fundamentals Standardised : Cash Flow"

            Case "ANP"
                TBresults = "Market Multiples, Analytics and Ratios : Profitability"

            Case "ANC"
                TBresults = "Market Multiples, Analytics and Ratios : Capital Structure"

            Case "ANM"
                TBresults = "Market Multiples, Analytics and Ratios : Management effectiveness"

            Case "ANV"
                TBresults = "Market Multiples, Analytics and Ratios : Market Multiples"

            Case "ANG"
                TBresults = "Market Multiples, Analytics and Ratios : Growth"


            Case "ARIS"
                TBresults = "Fund As Reported : Income Statement"

            Case "ARBS"
                TBresults = "Fund As Reported : Balance Sheet"

            Case "ARCF"
                TBresults = "Fund As Reported : Cash Flow"

            Case "PR"
                TBresults = ProfileLabel

            Case "BB"
                TBresults = "Business Break Down"

            Case "QUO"
                TBresults = "Quotes"

            Case "QUL"
                TBresults = "Quotes : Last"

            Case "QUH"
                TBresults = "Quotes : History"

            Case "CUF"
                TBresults = "Forex"

            Case "CUL"
                TBresults = "Forex : Last"

            Case "CUH"
                TBresults = "Forex : History"

            Case "VA"
                TBresults = "Valuation"

            Case "QM"
                TBresults = "Other"

            Case "SS"
                TBresults = "Shareholder Structure"

            Case "CR"
                TBresults = "Credit Rating"

            Case "ESC"
                TBresults = "Consensus"

            Case "ESH"
                TBresults = "Consensus History"

            Case "ED"
                TBresults = "Detailed"

            Case "GPRVS"
                TBresults = "GPRV Score"

            Case "GPRVV"
                TBresults = "GPRV Value"

            Case Else

        End Select

        Return TBresults

    End Function

    ''' <summary>
    ''' Sets LabelitemSelected from the selection count with singular or plural wording, such as
    ''' "Selected Items - 1 Field" or "Selected Items - 3 Fields". When nothing is selected it shows
    ''' plain "Selected Items".
    ''' </summary>
    Private Sub FilltxtSaveTemplate()

        If ItemsSelection.Items.Count > 0 Then
            LabelitemSelected.Text = "Selected Items" & " - " & ItemsSelection.Items.Count
            If ItemsSelection.Items.Count = 1 Then
                LabelitemSelected.Text &= " Field"
            Else
                LabelitemSelected.Text &= " Fields"
            End If
        Else
            LabelitemSelected.Text = "Selected Items"
        End If
    End Sub

    ''' <summary>
    ''' Mode 0 adds only the selected rows, and any other mode adds every row whose Name is not
    ''' empty. Each row enters ItemsSelection first and is removed by key when its period is missing
    ''' or its settings dialog is cancelled.
    ''' </summary>
    Public Sub AddFromFieldList(mode As Integer)
        Dim mySize As Integer = 0
        Dim dico As ClsDicoItem
        Dim myPeriodName As String
        Dim i As Integer
        Dim myTS As String = ""
        Dim myTSCol As New Collection
        ' Typed Object because the time-series path may store a Collection of keys instead of a
        ' single string.
        Dim keyperiodstr As Object = Nothing
        Dim refreshstr As Object = Nothing
        For i = 0 To lstfield.Items.Count - 1
            If mode = 0 And Not lstfield.Items(i).Selected Then
                Continue For
            ElseIf lstfield.Items(i).Name.Equals("") Then
                Continue For

            End If
            ' Added before the period is known so its subitems can be tagged later. Keying by the
            ' field Name lets RemoveByKey undo the add.
            Dim lvi As Object = ItemsSelection.Items.Add(lstfield.Items(i).Name, lstfield.Items(i).Text, lstfield.Items(i).ImageKey)
            dico = GetDicoInfo(lstfield.Items(i).Name)
            ' GetPeriod derives the period kind from InterimFlag and IsYearDependent. An empty
            ' result is accepted only for rows with the "TS" image key.
            myPeriodName = GetPeriod(dico.InterimFlag, dico.IsYearDependent)
            If myPeriodName = "" And lstfield.Items(i).ImageKey <> "TS" Then
                ' Only the part of the tag before the first "_" is reported. The loop then stops,
                ' so later rows are not added.
                EfInternalError(4528, "No period for field " & Split(lstfield.Items(i).Tag, "_")(0), False)
                ItemsSelection.Items.RemoveByKey(lstfield.Items(i).Name)
                Exit For
            Else

                If lstfield.Items(i).ImageKey <> "TS" Then
                    ' A reply of 1 (OK) chooses "Estimates", and any other reply falls back to
                    ' "Historic Annual".
                    If myPeriodName = "Estimates or Historic" Then
                        Dim MyReply = FormMain.InvoqueIfMessageBox("Do you want estimates year(s) ?", System.Windows.MessageBoxButton.OKCancel, "", Nothing, False)
                        If MyReply = 1 Then
                            myPeriodName = "Estimates"
                        Else
                            myPeriodName = "Historic Annual"
                        End If
                    End If

                    Select Case myPeriodName
                        Case "Current"
                            myTS = "Current"
                            keyperiodstr = "Current"
                            refreshstr = ""
                        Case "Estimates"
                            ' The estimates dialog opens only while InitEstimates is unset, and
                            ' later estimate fields reuse the same FY choices. On cancel the row
                            ' is removed, and the rest of the batch is abandoned when lstfield has
                            ' selected items.
                            If Not MyPeriod.InitEstimates Then
                                FormEstimates.myParentQrForm = Me
                                FormEstimates.txtkey.Text = lstfield.Items(i).Name
                                FormEstimates.myJob = myJob
                                FormEstimates.myParentQrForm = Me
                                TestShowDialogOk()
                                If FormEstimates.ShowDialog() = DialogResult.OK Then
                                    MyPeriod.InitEstimates = True
                                Else
                                    ItemsSelection.Items.RemoveByKey(lstfield.Items(i).Name)

                                    If lstfield.SelectedItems.Count > 0 Then
                                        Exit For
                                    End If
                                End If
                            End If

                            Try
                                Dim keyperiodestimates As String = ""

                                ' Joins the dates of each ticked FY flag with spaces. With only
                                ' FY0 and FY1 ticked the text starts with a space, because the
                                ' FY01 date is skipped.
                                If MyPeriod.FY01 Then keyperiodestimates = FormEstimates.DateFY01
                                If MyPeriod.FY0 Then keyperiodestimates &= " " & FormEstimates.DateFY0
                                If MyPeriod.FY1 Then keyperiodestimates &= " " & FormEstimates.DateFY1
                                If MyPeriod.FY2 Then keyperiodestimates &= " " & FormEstimates.DateFY2
                                If MyPeriod.FY3 Then keyperiodestimates &= " " & FormEstimates.DateFY3

                                myTS = "Estimates - " & keyperiodestimates
                                keyperiodstr = FormEstimates.NbYearsEstimates
                                refreshstr = FormEstimates.NbYearsEstimatesRefresh

                            Catch : End Try

                        Case "Historic Annual", "Historic Annual and Interim"
                            ' The dialog also reopens when the stored settings are interim but
                            ' this field supports annual only, so an annual-only field is not
                            ' given an interim period.
                            If Not MyPeriod.InitAnnualInterim Or (MyPeriod.CheckedInterim And myPeriodName = "Historic Annual") Then

                                FormYearAndPeriod.txtkey.Text = lstfield.Items(i).Name
                                FormYearAndPeriod.MyPeriod = MyPeriod
                                If myPeriodName = "Historic Annual and Interim" Then
                                    FormYearAndPeriod.IsInterimSupported = True
                                Else
                                    FormYearAndPeriod.IsInterimSupported = False
                                End If
                                FormYearAndPeriod.myJob = myJob
                                TestShowDialogOk()

                                If FormYearAndPeriod.ShowDialog() = DialogResult.OK Then
                                    ' The dialog's MyPeriod replaces the shared one.
                                    ' IsInterimSupported is cleared so it does not carry into the
                                    ' next opening.
                                    MyPeriod = FormYearAndPeriod.MyPeriod
                                    MyPeriod.InitAnnualInterim = True
                                    FormYearAndPeriod.IsInterimSupported = False

                                Else
                                    ItemsSelection.Items.RemoveByKey(lstfield.Items(i).Name)

                                    If lstfield.SelectedItems.Count > 0 Then
                                        Exit For
                                    End If
                                End If

                            End If


                            Try
                                ' The choices are taken in order annual, then interim, then LTM.
                                ' The first ticked one supplies the period text, key and refresh
                                ' values.
                                If MyPeriod.CheckedAnnual Then
                                    myTS = MyPeriod.AnnualPeriod
                                    keyperiodstr = MyPeriod.AnnualKeyPeriod
                                    refreshstr = MyPeriod.AnnualRefresh
                                ElseIf MyPeriod.CheckedInterim Then
                                    myTS = MyPeriod.InterimPeriod
                                    keyperiodstr = MyPeriod.InterimKeyPeriod
                                    refreshstr = MyPeriod.InterimRefresh
                                ElseIf MyPeriod.CheckedLTM Then
                                    myTS = MyPeriod.LTMPeriod
                                    keyperiodstr = MyPeriod.LTMKeyPeriod
                                    refreshstr = MyPeriod.LTMRefresh
                                End If
                            Catch : End Try

                        Case "Current/Forward", "Current/Last-Annual", "Current/LTM"
                            ' One multiples dialog serves all three kinds. Its period group is
                            ' enabled only for "Current/Forward", and GBND is disabled for fields
                            ' whose text contains "P/EARNINGS".
                            If Not MyPeriod.InitMultiples Then
                                FormChampsPrecalcules.txtkey.Text = lstfield.Items(i).Name
                                FormChampsPrecalcules.lblFieldSelected.Text = "Field Selected : " & lstfield.Items(i).Text
                                If Not myPeriodName.Equals("Current/Forward") Then
                                    FormChampsPrecalcules.GBPeriod.Enabled = False
                                Else
                                    FormChampsPrecalcules.GBPeriod.Enabled = True
                                End If

                                If UCase(lstfield.Items(i).Text).Contains("P/EARNINGS") Then
                                    FormChampsPrecalcules.GBND.Enabled = False
                                Else
                                    FormChampsPrecalcules.GBND.Enabled = True
                                End If

                                FormChampsPrecalcules.myJob = myJob
                                TestShowDialogOk()
                                ' The OK branch is empty because the chosen settings are read from
                                ' MyPeriod just below.
                                If FormChampsPrecalcules.ShowDialog() = DialogResult.OK Then

                                Else
                                    ItemsSelection.Items.RemoveByKey(lstfield.Items(i).Name)

                                    If lstfield.SelectedItems.Count > 0 Then
                                        Exit For
                                    End If
                                End If
                            End If

                            Try
                                myTS = MyPeriod.MultiplesPeriod
                                keyperiodstr = MyPeriod.MultiplesKeyPeriod
                                refreshstr = MyPeriod.MultiplesKeyPeriod
                            Catch : End Try

                        Case Else
                            EfInternalError(3422, "", False)
                    End Select
                Else

                    ' The time-series dialog opens only while InitTS is unset. On cancel with rows
                    ' selected, the new row is also removed through lvi and the batch stops.
                    If Not MyPeriod.InitTS Then
                        FormDataParameter.txtkey.Text = lstfield.Items(i).Name
                        FormDataParameter.myJob = myJob
                        TestShowDialogOk()

                        If FormDataParameter.ShowDialog() = DialogResult.OK Then

                            MyPeriod.InitTS = True
                        Else

                            ItemsSelection.Items.RemoveByKey(lstfield.Items(i).Name)

                            If lstfield.SelectedItems.Count > 0 Then
                                lvi.remove()
                                Exit For
                            End If

                        End If
                    End If
                    Try
                        If MyPeriod.InitTS Then

                            ' mySize is the 1-based position of the first "/" in the first TS key,
                            ' and Mid from there keeps the "/" and the rest. With TSKeyPeriod(1) =
                            ' "ABC/2020" and field "X1", mySize is 4 and the key becomes
                            ' "X1/2020". The same offset is applied to every key, so all keys need
                            ' equal-length prefixes.
                            mySize = InStr(MyPeriod.TSKeyPeriod(1), "/")
                            myTSCol = New Collection

                            For mi As Integer = 1 To MyPeriod.TSKeyPeriod.Count
                                myTSCol.Add(lstfield.Items(i).Name & Mid(MyPeriod.TSKeyPeriod(mi), mySize))
                            Next
                            myTS = lstfield.Items(i).Name & Mid(MyPeriod.TSKeyPeriod(1), mySize)
                            ' A single period is stored as one string key, and several periods as
                            ' the Collection of keys.
                            If MyPeriod.TSKeyPeriod.Count = 1 Then
                                keyperiodstr = lstfield.Items(i).Name & Mid(MyPeriod.TSKeyPeriod(1), mySize)

                            Else
                                keyperiodstr = myTSCol
                            End If


                        End If

                        ' A refresh key is built from TSRefresh only when it has exactly one
                        ' entry. Otherwise the period keys are reused.
                        If MyPeriod.TSRefresh.Count = 1 Then
                            refreshstr = lstfield.Items(i).Name & Mid(MyPeriod.TSRefresh(1), mySize)
                        Else
                            refreshstr = keyperiodstr
                        End If

                    Catch : End Try
                End If


                With lvi


                    Try



                        ' Adds three subitems, giving indices 1 to 3 beside the row text. Index 1
                        ' shows myTS, and the Tags of 2 and 3 carry the period and refresh keys,
                        ' which assumes the new row had no subitems yet.
                        .SubItems.AddRange(New String() {myTS, "", ""})
                        .SubItems(2).Tag = keyperiodstr
                        .SubItems(3).Tag = refreshstr
                    Catch : End Try

                End With
            End If
        Next


        ' The count label is updated once, after all rows are processed.
        FilltxtSaveTemplate()

    End Sub


    ''' <summary>
    ''' A double-click adds the currently selected rows through mode 0.
    ''' </summary>
    Private Sub lstfield_DoubleClick(sender As Object, e As EventArgs) Handles lstfield.DoubleClick
        AddFromFieldList(0)
    End Sub

    Private Sub lstfield_KeyDown(sender As Object, e As KeyEventArgs) Handles lstfield.KeyDown
        ' Return or Tab adds the selected rows the same way as a double-click.
        If e.KeyCode = Keys.Return Or e.KeyCode = Keys.Tab Then AddFromFieldList(0)
    End Sub


End Class
