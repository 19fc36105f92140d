' Backs the option and selection pages of the quick report wizard. fillGeneralOptions copies the
' stored report options into the controls, and setGeneralOptions writes them back in the same
' encodings. GenerateQuickReport then saves the options, builds a ClsQuickReport from the job's
' codes and the selected fields, and hands the report to EndofQR on a worker thread before closing
' the form. The Disposed handler cancels the job only when the form closes with DialogResult still
' None. The category buttons share one handler that highlights the chosen button, loads its items
' and rebuilds the filters.
Imports Lantetix.Excel.Common
Imports Lantetix.Excel.Common.Business
Imports Lantetix.Excel.Common.Utils
Imports log4net

Partial Public Class FormQuickReportWizard
    Inherits System.Windows.Forms.Form

    Private Sub fillGeneralOptions()

        ' With no stored options the controls keep their designer defaults.
        If IsNothing(myQrOption) Then Exit Sub

        ' A stored "LOCAL" currency is shown as the "REF" entry; setGeneralOptions turns the
        ' chosen value back through transformLocalCurrencies.
        If myQrOption.CurrencyToDisplay.Equals("LOCAL") Then
            cmbCurrency.SelectedValue = CurrencyItem.getCurrencyItemBycode("REF").Code
        Else
            cmbCurrency.SelectedValue = CurrencyItem.getCurrencyItemBycode(myQrOption.CurrencyToDisplay).Code
        End If

        txtNAValue.Text = myQrOption.QRNAValue
        ' The scale factor is stored, not the unit name: 1 means thousands and any other value
        ' shows as millions; setGeneralOptions writes 0.001 for millions.
        If myQrOption.QRGlobalScaleFactor = 1 Then
            cmbDataUnit.SelectedItem = "Thousands"
        Else
            cmbDataUnit.SelectedItem = "Millions"
        End If

        ' The format list depends on the company count and edit mode, so it is rebuilt before the
        ' stored format is selected.
        fillComboFormat()

        ' A new QrFormat instance selects an existing entry only if QrFormat counts instances with
        ' the same id as equal; otherwise the selection fails.
        cmbFormat.SelectedItem = New QrFormat(myQrOption.QrFormatReport)

        ' Format and output location stay locked when an existing job is edited.
        If myJob.OnEdit = True Then
            cmbFormat.Enabled = False
            cmbOutputLocation.Enabled = False
        Else
            cmbFormat.Enabled = True
            cmbOutputLocation.Enabled = True
        End If

        ' The output location is not restored from the options and always starts on a new
        ' worksheet.
        cmbOutputLocation.SelectedValue = OutputLocation.NewWorkSheet

        cmbHeaderContent.SelectedValue = CType(myQrOption.QrDisplayName, TableHeader)

        cmbTsComment.SelectedValue = myQrOption.AddTSComment

        ' Any stored value other than "DATA" or "DATAEFCODE", such as "WARNING", leaves index 0.
        ' For the value to survive a save and reload, the item at index 1 must be the text
        ' setGeneralOptions maps to "DATA", and the item at index 2 the text it maps to
        ' "DATAEFCODE".
        CMBMergeEfcode.SelectedIndex = 0
        If myQrOption.QRMergeEfCodeManagement = "DATA" Then
            CMBMergeEfcode.SelectedIndex = 1
        ElseIf myQrOption.QRMergeEfCodeManagement = "DATAEFCODE" Then
            CMBMergeEfcode.SelectedIndex = 2
        End If

        ' setGeneralOptions stores the selected item's text, so the items must match these labels
        ' without regard to case; an unknown source falls back to index 0.
        Select Case UCase(myQrOption.LastY_Pivot)
            Case "DEFAULT", "HIS"
                cmbLastY.SelectedIndex = 0
            Case "WVB"
                cmbLastY.SelectedIndex = 1
            Case "FACTSET", "MORNINGSTAR"
                cmbLastY.SelectedIndex = 2
            Case "S&P"
                cmbLastY.SelectedIndex = 3
            Case "LANTETIX ANALYTICS", "JALTAREL"
                cmbLastY.SelectedIndex = 4
            Case Else
                cmbLastY.SelectedIndex = 0
        End Select

    End Sub

    Private Sub GenerateQR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles GenerateQR.Click
        ' Only writing into the active worksheet asks for confirmation; answering No leaves the
        ' wizard open and nothing is generated.
        If cmbOutputLocation.SelectedItem.Value = OutputLocation.ActiveWorkSheet Then
            Dim ifMsgBox = New View.IfMessageBox()
            Dim report = ifMsgBox.ShowMessage("You may over-write data in the active worksheet. Are you sure?",
                                      Windows.MessageBoxButton.YesNo, "", Nothing, False, False)
            If report = View.MessageReport.Yes Then
                GenerateQuickReport()
            End If
        Else
            GenerateQuickReport()
        End If

    End Sub

    Private Sub GenerateQuickReport()


        ' In mono edit mode the existing rows are reused as the fields, the job's company codes are
        ' kept, and the company and field checks are skipped; the report is then built as below.
        If IsEdithMono() Then
            TempFields = myJob.RowsList
        End If

        ' Outside mono edit mode, at least one company and one field must be selected, or the
        ' click just beeps.
        If Not IsEdithMono() AndAlso (UniverseSelection.Items.Count < 1 Or ItemsSelection.Items.Count < 1) Then
            Beep()
            Exit Sub
        Else
            If Not IsEdithMono() Then
                ' These refill the job's company codes and TempFields from the two list views,
                ' replacing earlier contents.
                setUniverse()
                fillItemsinList()
            End If

            setGeneralOptions()
            ' The options are written and saved before the report object exists, so the report
            ' reads the values just entered.
            currentListView = Nothing

            myQrOption.SaveOptions()
            Dim qr As ClsQuickReport
            ' This is set before the conversion steps. On a ClsSydatixException the job is cancelled
            ' explicitly through OutputCancel, not by the Disposed handler.
            Me.DialogResult = Windows.Forms.DialogResult.OK

            qr = New ClsQuickReport()
            qr.QrOptions = myQrOption

            myJob.EfCodeList = myJob.EfCodeList

            Try
                qr.convertLantetixCode(myJob.ColumnsList)
                qr.convertLantetixCode(myJob.RowsList)
                qr.QrColumnsList = myJob.ColumnsList
                qr.QrRowsList = myJob.RowsList

                ' Any ClsSydatixException from conversion or the company checks ends the job
                ' through OutputCancel and closes the form.
                qr.CheckForNewCompanies(myJob.EfCodeList)
                qr.UpdateComapniesListCol(myJob.EfCodeList)
            Catch ex As ClsSydatixException
                Log.Error("GenerateQuickReport -> " & ex.Message, ex)
                If Not ex.DisplayError Then
                    ' Errors not marked for display reach the user with the default message; the
                    ' original is only logged.
                    ex = New ClsSydatixException(ClsSydatixException.ErrId.DefaultValue)
                End If
                myJob.OutputCancel(ex.Message, True)
                Me.Close()
                Exit Sub
            End Try
            ' Clearing the field list first means FillCollection starts from an empty list.
            If Not IsNothing(qr.QrFieldListAll) Then
                qr.QrFieldListAll.Clear()
            End If
            qr.FillCollection(myJob)
            Try
                qr.FillQrLists(myJob.EfCodeList, TempFields)
            Catch ex As Exception
                ' Any failure here cancels with the default message and is not logged.
                myJob.OutputCancel(New ClsSydatixException(ClsSydatixException.ErrId.DefaultValue).Message, True)
                Me.Close()
                Exit Sub
            End Try
            generatedQR = qr

            ' The rest of the work runs on its own thread, so Close below does not wait for it;
            ' generatedQR must be set before Start.
            Dim thGenerateQR As New Threading.Thread(AddressOf EndofQR)
            thGenerateQR.Name = "Thread End of QR"

            thGenerateQR.Start()

            Me.Close()
        End If

    End Sub

    ' The report built by GenerateQuickReport, finished by EndofQR once the form has closed.
    Private generatedQR As ClsQuickReport

    ''' <summary>
    ''' Ends the report on its own thread as a QR job from Excel ends, through ModMain.EndQrThread:
    ''' the data is loaded, the table written to the job's output file and Excel triggered to read
    ''' it. A failure writes the job's error file instead.
    ''' </summary>
    Private Sub EndofQR()
        EndQrThread(myJob, generatedQR, DialogResult)
    End Sub

    Private Sub FormQuickReportWizard_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed

        ' None means the form closed without a successful Generate, for example through the
        ' window's close box, so the job is cancelled on a separate thread.
        If DialogResult = Windows.Forms.DialogResult.None Then
            Dim threadDispose As New Threading.Thread(Sub() ModMain.CancelJobThread(Me.myJob))
            threadDispose.Name = "Thread End of QR"

            threadDispose.Start()
        End If

        Me.Close()
    End Sub

    Private Sub setGeneralOptions()
        myQrOption.QRNAValue = txtNAValue.Text
        ' Thousands is stored as factor 1 and millions as 0.001, so 2,500 thousand displays as 2.5
        ' million.
        If cmbDataUnit.SelectedItem.Equals("Thousands") Then
            myQrOption.QRGlobalScaleFactor = 1
        Else
            myQrOption.QRGlobalScaleFactor = 0.001
        End If
        ' With no currency selected, the "REF" code is used.
        If IsNothing(cmbCurrency.SelectedItem) Then
            myQrOption.CurrencyToDisplay = CurrencyItem.getCurrencyItemBycode("REF").Code
        Else
            myQrOption.CurrencyToDisplay = CurrencyItem.transformLocalCurrencies(cmbCurrency.SelectedValue, False)
        End If

        myQrOption.QrFormatReport = cmbFormat.SelectedItem.Id
        myQrOption.QrDisplay = Convert.ToInt32(cmbOutputLocation.SelectedItem.Value)
        myQrOption.AddTSComment = cmbTsComment.SelectedItem.Value


        ' A selection that matches none of the three texts leaves the previous merge setting in
        ' place.
        If CMBMergeEfcode.SelectedItem = "Display new code and remove company data" Then
            myQrOption.QRMergeEfCodeManagement = "WARNING"
        ElseIf CMBMergeEfcode.SelectedItem = "Display previous code and company data" Then
            myQrOption.QRMergeEfCodeManagement = "DATA"
        ElseIf CMBMergeEfcode.SelectedItem = "Display new code and company data" Then
            myQrOption.QRMergeEfCodeManagement = "DATAEFCODE"
        End If

        myQrOption.LastY_Pivot = cmbLastY.SelectedItem

        myQrOption.QrDisplayName = Convert.ToInt32(cmbHeaderContent.SelectedItem.Value)

    End Sub

    Private Sub setUniverse()
        ' The job's codes are replaced by the Name of each company row, in list order.
        myJob.EfCodeList.Clear()
        For Each item As ListViewItem In UniverseSelection.Items()
            myJob.EfCodeList.Add(item.Name)
        Next
    End Sub

    ''' <summary>
    ''' Builds TempFields with one QR_STRUCT per field and period, read from the Tags of sub-item 2
    ''' (periods) and sub-item 3 (refresh values).
    ''' </summary>
    Private Sub fillItemsinList()
        Dim ItemSelectioned As ListViewItem
        Dim colPeriod As Object
        Dim colRefresh As Object


        TempFields = New Collection
        For Each ItemSelectioned In ItemsSelection.Items
            Try


                Dim qrStr As QR_STRUCT
                qrStr = New QR_STRUCT

                Dim FieldId As String = ItemSelectioned.Name
                colPeriod = ItemSelectioned.SubItems(2).Tag
                colRefresh = ItemSelectioned.SubItems(3).Tag
                ' A missing refresh tag becomes an empty string so the CStr test below does not
                ' see Nothing.
                If IsNothing(colRefresh) Then colRefresh = ""

                qrStr.FieldID = FieldId
                If TypeOf (colPeriod) Is Collection Then
                    ' VB Collections are 1-based, hence i + 1. A field whose periods Tag holds
                    ' three entries yields three rows, each taking the matching refresh entry when
                    ' the refresh tag is also a Collection.
                    For i = 0 To colPeriod.Count - 1

                        qrStr.PeriodCode = colPeriod.item(i + 1)
                        If TypeOf (colRefresh) Is Collection Then
                            qrStr.Refresh = colRefresh.item(i + 1)
                        End If
                        TempFields.Add(qrStr)
                    Next
                Else
                    qrStr.PeriodCode = colPeriod
                    ' Refresh is set only for a non-empty value and otherwise keeps the
                    ' structure's default.
                    If Not CStr(colRefresh).Equals("") Then
                        qrStr.Refresh = colRefresh
                    End If
                    TempFields.Add(qrStr)
                End If
            Catch ex As Exception
                ' A field that throws is logged and skipped; any rows already added for it stay in
                ' TempFields.
                Log.Error("fillItemsinList", ex)
            End Try
        Next
    End Sub

    Private Sub cmbFormat_SelectedIndexChanged(sender As Object, e As EventArgs) _
        Handles cmbFormat.SelectedIndexChanged
        ' Shows the preview for format 1, 2 or 3; format 1 has a separate image once more than one
        ' company is selected. Other ids keep the current image.
        Select Case cmbFormat.SelectedItem.Id

            Case 1
                If UniverseSelection.Items.Count > 1 Then
                    Preview.Image = BitmapExtension.getResourcesImage("xcompanies_multi_company_table_recommended")
                Else
                    Preview.Image = BitmapExtension.getResourcesImage("_1company_multi_company_table_recommended_mode_")
                End If
            Case 2
                Preview.Image = BitmapExtension.getResourcesImage("_1company_company_table_1_recommended")
            Case 3
                Preview.Image = BitmapExtension.getResourcesImage("xcompanies_multi_company_table_transposed")
        End Select
        Me.Refresh()
    End Sub

    Private Sub ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles ToolStripMenuItem1.Click
        ' Removes only the first selected company.
        UniverseSelection.Items.Remove(UniverseSelection.SelectedItems(0))

    End Sub

    Private Sub Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Delete.Click
        removeSelecteditem()
    End Sub

    Private Sub btnAddField_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnAddField.Click
        AddFromFieldList(0)
    End Sub

    Private Sub btnRemoveField_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnRemoveField.Click
        removeSelecteditem()
    End Sub

    Private Sub removeSelecteditem()
        Dim index As Integer = 0
        ' The bound is taken once at loop start, and each removal shifts the remaining selection
        ' down, so removing index 0 each time clears the whole selection.
        For index = 0 To ItemsSelection.SelectedItems.Count - 1
            ItemsSelection.Items.Remove(ItemsSelection.SelectedItems(0))
        Next

    End Sub

    Private Sub OptionsGroup_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles OptionsGroup.VisibleChanged

        fillComboFormat()

    End Sub

    Private Sub fillComboFormat()
        ' The index is saved before Clear, which drops the selection; both lists have two entries,
        ' so index 0 or 1 maps to the same position in the new list.
        Dim curindex As Integer = cmbFormat.SelectedIndex
        cmbFormat.Items.Clear()
        cmbFormat.Items.Add(New QrFormat(1))
        ' The second entry is format 2 when one company (or mono edit) is involved, otherwise
        ' format 3. With one company selected, a saved index of 1 picks format 2.
        If IsEdithMono() OrElse UniverseSelection.Items.Count = 1 Then
            cmbFormat.Items.Add(New QrFormat(2))
        Else
            cmbFormat.Items.Add(New QrFormat(3))
        End If

        If Not curindex < 0 Then
            cmbFormat.SelectedIndex = curindex
        Else
            cmbFormat.SelectedIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' Handles seven category buttons. The item count is read after selectButton, which calls
    ''' loadItemsFromCategories, has run.
    ''' </summary>
    Private Sub btn_item_1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btn_item_8.Click, _
        btn_item_7.Click, _
        btn_item_5.Click, _
        btn_item_4.Click, _
        btn_item_3.Click, _
        btn_item_2.Click, _
        btn_item_1.Click
        selectButton(sender)
        myCateg = sender.text

        ' Only btn_item_8 is labelled as the most popular list; every other button is labelled as
        ' search results.
        If sender.name.Equals("btn_item_8") Then
            Label13.Text = "Most Popular (" & lstfield.Items.Count & " items)"
        Else
            Label13.Text = "Search Results (" & lstfield.Items.Count & " items)"
        End If
    End Sub

    Private Sub unSelectButton(sender As Button)
        ' The same colour is used for normal, pressed and hover states, so an unselected button
        ' does not change on mouse actions.
        sender.BackColor = Color.FromArgb(3, 151, 183)
        sender.FlatAppearance.MouseDownBackColor = Color.FromArgb(3, 151, 183)
        sender.FlatAppearance.MouseOverBackColor = Color.FromArgb(3, 151, 183)
    End Sub
    Private Sub selectButton(sender As Button)
        sender.BackColor = Color.FromArgb(121, 214, 242)
        sender.FlatAppearance.MouseDownBackColor = Color.FromArgb(121, 214, 242)
        sender.FlatAppearance.MouseOverBackColor = Color.FromArgb(121, 214, 242)
        ' Resets to the filter view for every button; the btn_item_8 case below switches to the
        ' tree view instead.
        TreeView.Visible = False
        GBFilter.Visible = True
        txtFieldSearch.Text = String.Empty
        GroupBox3.Visible = False
        Label20.Visible = False
        Label1.Visible = True

        ' Each case greys every other category button, so exactly one stays highlighted.
        Select Case sender.Name
            Case "btn_item_1"
                unSelectButton(btn_item_2)
                unSelectButton(btn_item_3)
                unSelectButton(btn_item_4)
                unSelectButton(btn_item_5)
                unSelectButton(btn_item_7)
                unSelectButton(btn_item_8)
            Case "btn_item_2"
                unSelectButton(btn_item_1)
                unSelectButton(btn_item_3)
                unSelectButton(btn_item_4)
                unSelectButton(btn_item_5)
                unSelectButton(btn_item_7)
                unSelectButton(btn_item_8)
            Case "btn_item_3"
                unSelectButton(btn_item_2)
                unSelectButton(btn_item_1)
                unSelectButton(btn_item_4)
                unSelectButton(btn_item_5)
                unSelectButton(btn_item_7)
                unSelectButton(btn_item_8)
            Case "btn_item_4"
                unSelectButton(btn_item_2)
                unSelectButton(btn_item_3)
                unSelectButton(btn_item_1)
                unSelectButton(btn_item_5)
                unSelectButton(btn_item_7)
                unSelectButton(btn_item_8)
            Case "btn_item_5"
                unSelectButton(btn_item_2)
                unSelectButton(btn_item_3)
                unSelectButton(btn_item_4)
                unSelectButton(btn_item_1)
                unSelectButton(btn_item_7)
                unSelectButton(btn_item_8)
            Case "btn_item_6"
                unSelectButton(btn_item_2)
                unSelectButton(btn_item_3)
                unSelectButton(btn_item_4)
                unSelectButton(btn_item_5)
                unSelectButton(btn_item_1)
                unSelectButton(btn_item_7)
                unSelectButton(btn_item_8)
            Case "btn_item_7"
                unSelectButton(btn_item_2)
                unSelectButton(btn_item_3)
                unSelectButton(btn_item_4)
                unSelectButton(btn_item_5)
                unSelectButton(btn_item_1)
                unSelectButton(btn_item_8)
            Case "btn_item_8"
                unSelectButton(btn_item_2)
                unSelectButton(btn_item_3)
                unSelectButton(btn_item_4)
                unSelectButton(btn_item_5)
                unSelectButton(btn_item_7)
                unSelectButton(btn_item_1)

                TreeView.Visible = True
                ' The tree keeps its vertical position and is aligned 4 pixels right of GroupBox2.
                TreeView.Location = New Point(GroupBox2.Location.X + 4, TreeView.Location.Y)
                GBFilter.Visible = False
                Label1.Visible = False


        End Select

        lblCategName.Text = "in " & sender.Text


        ' Items load before createFilters runs for the same button.
        loadItemsFromCategories(sender, True)

        createFilters(sender)

    End Sub

    ''' <summary>
    ''' Maps a tab caption, compared in upper case, to the category codes it covers; an unknown
    ''' caption returns an empty Collection.
    ''' </summary>
    Private Function getallCategByOnglet(categ As String) As Collection
        getallCategByOnglet = New Collection

        Select Case UCase(categ)
            Case "COMPANY PROFILE"
                ' Each code is also its own key, so adding the same code twice to one result would
                ' throw.
                getallCategByOnglet.Add("PR", "PR")
                getallCategByOnglet.Add("FH", "FH")
                getallCategByOnglet.Add("CO", "CO")
                getallCategByOnglet.Add("UE", "UE")
                getallCategByOnglet.Add("BB", "BB")
                getallCategByOnglet.Add("SS", "SS")
            Case "FINANCIAL STATEMENTS"
                getallCategByOnglet.Add("IS", "IS")
                getallCategByOnglet.Add("BSA", "BSA")
                getallCategByOnglet.Add("BSL", "BSL")
                getallCategByOnglet.Add("CF", "CF")
            Case "MARKET DATA"
                getallCategByOnglet.Add("QUL", "QUL")
                getallCategByOnglet.Add("QUH", "QUH")
                getallCategByOnglet.Add("CUL", "CUL")
                getallCategByOnglet.Add("CUH", "CUH")
            Case "ESTIMATES"
                getallCategByOnglet.Add("ESC", "ESC")
                getallCategByOnglet.Add("ESH", "ESH")
                getallCategByOnglet.Add("ESST", "ESST")

            ' The label keeps the doubled ampersand that button text uses to display a single "&".
            Case "MULTIPLES ANALYTICS && RATIOS"
                getallCategByOnglet.Add("ANP", "ANP")
                getallCategByOnglet.Add("ANC", "ANC")
                getallCategByOnglet.Add("ANV", "ANV")
                getallCategByOnglet.Add("BET", "BET")
                getallCategByOnglet.Add("ANG", "ANG")
                getallCategByOnglet.Add("PERF", "PERF")
            Case "GPRV"
                getallCategByOnglet.Add("GPRV", "GPRV")
            ' The most popular tab combines codes taken from several of the tabs above.
            Case "MOST POPULAR ITEMS" ' Most popular
                getallCategByOnglet.Add("PR", "PR")
                getallCategByOnglet.Add("IS", "IS")
                getallCategByOnglet.Add("BSA", "BSA")
                getallCategByOnglet.Add("BSL", "BSL")
                getallCategByOnglet.Add("CF", "CF")
                getallCategByOnglet.Add("ANV", "ANV")
                getallCategByOnglet.Add("BET", "BET")
                getallCategByOnglet.Add("PERF", "PERF")
                getallCategByOnglet.Add("QUL", "QUL")
                getallCategByOnglet.Add("QUH", "QUH")
                getallCategByOnglet.Add("ESC", "ESC")
                getallCategByOnglet.Add("SS", "SS")
                getallCategByOnglet.Add("CO", "CO")

        End Select

    End Function

End Class
