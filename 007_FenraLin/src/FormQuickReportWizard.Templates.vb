' Manages the wizard's list of selected report fields (ItemsSelection) and saves and reloads it as
' template files. Each list item keeps its field key in Name, a period label in SubItems(1).Text,
' a period key in SubItems(2).Tag and a refresh value in SubItems(3).Tag. For most period
' categories, double-clicking an item opens a period dialog and writes its result back into these
' slots. fillItemsCollection writes the list to a text file in the templates folder,
' loadCustomTemplate parses that format back into the list, and FillComboCustomTemplate lists the
' saved names. fillItemsList and FillCompList fill the field list and the instrument list from the
' current job.
Imports Lantetix.Excel.Common.Utils
Imports Lantetix.Excel.Common.Business

Partial Public Class FormQuickReportWizard
    Inherits System.Windows.Forms.Form

''' <summary>
''' Only the first selected item decides which dialog opens. The branches are tested in order, so an
''' item whose category is "Current" gets no dialog even if its image key is "TS". The time-series,
''' estimates and multiples branches update only the first selected item, whatever way the dialog
''' was closed. The last branch updates every selected item, and only on OK.
''' </summary>
Private Sub ItemsSelection_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles ItemsSelection.DoubleClick
    Dim mydicoItem As ClsDicoItem
    Dim mynewPeriod As String
    Dim mynewRefresh As String = ""
    Dim mykeyPeriod As Object = Nothing
    Dim mykeyRefresh As Object = Nothing
    Dim LTMLabel As String

    ' SelectedItems(0) is read without checking for a selection. GetPeriod turns the entry's
    ' interim and year-dependence flags into the category string tested below.
    mydicoItem = GetDicoInfo(ItemsSelection.SelectedItems(0).Name)
    mynewPeriod = GetPeriod(mydicoItem.InterimFlag, mydicoItem.IsYearDependent)

    If mynewPeriod = "Current" Then

    ElseIf ItemsSelection.SelectedItems(0).ImageKey = "TS" Then

        FormDataParameter.txtkey.Text = ItemsSelection.SelectedItems(0).Name
        FormDataParameter.myJob = myJob
        ' If TestShowDialogOk or the modal display throws, the dialog opens modeless instead, and
        ' the code below then runs at once, before the user has chosen anything.
        Try
            TestShowDialogOk()
            FormDataParameter.ShowDialog()
        Catch ex As Exception
            FormDataParameter.Show()
        End Try

        Try
            ItemsSelection.SelectedItems(0).SubItems(1).Text.Remove(1)
        Catch exx As Exception

        End Try


        ' Time-series results are read from MyPeriod: the label, key period and refresh go into
        ' SubItems 1 to 3.
        ItemsSelection.SelectedItems(0).SubItems(1).Text = MyPeriod.TSPeriod

        ItemsSelection.SelectedItems(0).SubItems(2).Tag = MyPeriod.TSKeyPeriod
        ItemsSelection.SelectedItems(0).SubItems(3).Tag = MyPeriod.TSRefresh

    ElseIf mynewPeriod = "Estimates" Then

        FormEstimates.myJob = myJob
        FormEstimates.myParentQrForm = Me
        Try
            TestShowDialogOk()
            FormEstimates.ShowDialog()
        Catch ex As Exception
            FormEstimates.Show()
        End Try

        Try
            ItemsSelection.SelectedItems(0).SubItems(1).Text.Remove(1)
        Catch exx As Exception

        End Try

        ' The label lists the date of each forecast year flagged in MyPeriod, in FY0 to FY3 order,
        ' joined by spaces. For example, with FY0 and FY2 set it is DateFY0 & " " & DateFY2, and
        ' the item then reads "Estimates - " followed by that.
        LTMLabel = ""
        If MyPeriod.FY0 Then
            LTMLabel = FormEstimates.DateFY0
        End If
        If MyPeriod.FY1 Then
            LTMLabel = LTMLabel & " " & FormEstimates.DateFY1
        End If
        If MyPeriod.FY2 Then
            LTMLabel = LTMLabel & " " & FormEstimates.DateFY2
        End If
        If MyPeriod.FY3 Then
            LTMLabel = LTMLabel & " " & FormEstimates.DateFY3
        End If

        mynewPeriod = "Estimates" & " - " & LTMLabel

        ' The dialog's year counts become the key-period and refresh tags.
        mykeyPeriod = FormEstimates.NbYearsEstimates
        mykeyRefresh = FormEstimates.NbYearsEstimatesRefresh


        ItemsSelection.SelectedItems(0).SubItems(1).Text = mynewPeriod
        ItemsSelection.SelectedItems(0).SubItems(2).Tag = mykeyPeriod
        ItemsSelection.SelectedItems(0).SubItems(3).Tag = mykeyRefresh

    ElseIf mynewPeriod = "Current/Forward" Or mynewPeriod = "Current/Last-Annual" Or mynewPeriod = "Current/LTM" Then
        FormChampsPrecalcules.txtkey.Text = ItemsSelection.SelectedItems(0).Name
        ' The period group box is enabled only for forward values; last-annual and LTM fields get
        ' no period choice.
        If mynewPeriod.Equals("Current/Forward") Then
            FormChampsPrecalcules.GBPeriod.Enabled = True
        Else
            FormChampsPrecalcules.GBPeriod.Enabled = False
        End If
        FormChampsPrecalcules.myJob = myJob
        Try
            TestShowDialogOk()
            FormChampsPrecalcules.ShowDialog()
        Catch exa As Exception
            FormChampsPrecalcules.Show()
        End Try

        Try
            ItemsSelection.SelectedItems(0).SubItems(1).Text.Remove(1)
        Catch ex As Exception

        End Try

        ItemsSelection.SelectedItems(0).SubItems(1).Text = MyPeriod.MultiplesPeriod

        ItemsSelection.SelectedItems(0).SubItems(2).Tag = MyPeriod.MultiplesKeyPeriod
        ItemsSelection.SelectedItems(0).SubItems(3).Tag = MyPeriod.MultiplesKeyPeriod

    Else

        FormYearAndPeriod.txtkey.Text = ItemsSelection.SelectedItems(0).Name

        ' Interim periods are offered only for the "Historic Annual and Interim" category.
        If mynewPeriod = "Historic Annual and Interim" Then
            FormYearAndPeriod.IsInterimSupported = True
        Else
            FormYearAndPeriod.IsInterimSupported = False
        End If

        ' MyPeriod is handed to the dialog and read back only when it returns OK.
        FormYearAndPeriod.MyPeriod = MyPeriod
        FormYearAndPeriod.myJob = myJob

        TestShowDialogOk()
        If FormYearAndPeriod.ShowDialog = Windows.Forms.DialogResult.OK Then

            MyPeriod = FormYearAndPeriod.MyPeriod
            Try
                ' Annual takes precedence over interim, and interim over LTM. If none is checked,
                ' the items keep their values. Any exception silently ends the loop, so items
                ' after the failing one are not updated.
                For Each myItem In ItemsSelection.SelectedItems()
                    If MyPeriod.CheckedAnnual Then
                        myItem.SubItems(1).Text = MyPeriod.AnnualPeriod
                        myItem.SubItems(2).Tag = MyPeriod.AnnualKeyPeriod
                        myItem.SubItems(3).Tag = MyPeriod.AnnualRefresh

                    ElseIf MyPeriod.CheckedInterim Then
                        myItem.SubItems(1).Text = MyPeriod.InterimPeriod
                        myItem.SubItems(2).Tag = MyPeriod.InterimKeyPeriod
                        myItem.SubItems(3).Tag = MyPeriod.InterimRefresh

                    ElseIf MyPeriod.CheckedLTM Then
                        myItem.SubItems(1).Text = MyPeriod.LTMPeriod
                        myItem.SubItems(2).Tag = MyPeriod.LTMKeyPeriod
                        myItem.SubItems(3).Tag = MyPeriod.LTMRefresh
                    End If
                Next
            Catch ex As Exception
            End Try

        End If

    End If
End Sub
''' <summary>
''' Removes all selected items. The loop count is fixed when the loop starts, and each removal
''' shrinks SelectedItems, so index 0 is always the next item to remove. FilltxtSaveTemplate is then
''' called after the change.
''' </summary>
Private Sub ItemsSelection_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles ItemsSelection.KeyDown

    If e.KeyCode = Keys.Delete Then
        Dim i As Integer = 0
        For i = 0 To ItemsSelection.SelectedItems.Count - 1
            ItemsSelection.Items.Remove(ItemsSelection.SelectedItems(0))
        Next

        FilltxtSaveTemplate()

    End If

End Sub
''' <summary>
''' A name in the text box saves a new template. If the box is empty, the template named in the
''' combo box is deleted and written again under the same name. If both are empty, it beeps and
''' nothing is saved.
''' </summary>
Private Sub SaveTemplate_Click(sender As Object, e As EventArgs) Handles SaveTemplate.Click
    If txtSaveTemplate.Text.IsNotEmpty() Then
        fillItemsCollection()
        FilltxtSaveTemplate()
        FillComboCustomTemplate()
        FormMain.InvoqueIfMessageBox("Template " & """" & txtSaveTemplate.Text & """" & " Saved", System.Windows.MessageBoxButton.OK, "", Nothing, False)
        txtSaveTemplate.ResetText()
    ElseIf cmbMyTemplate.Text.IsNotEmpty() Then
        ' Kept because FillComboCustomTemplate clears and refills the combo box; it is reselected
        ' at the end.
        Dim selectedItem = cmbMyTemplate.SelectedItem
        txtSaveTemplate.Text = cmbMyTemplate.Text
        ' If the old file were still there, fillItemsCollection would write a numbered copy
        ' instead of replacing it.
        cmdDeleteTemplate_Click(sender, e, False)
        fillItemsCollection()
        FilltxtSaveTemplate()
        FillComboCustomTemplate()
        FormMain.InvoqueIfMessageBox("Template " & """" & txtSaveTemplate.Text & """" & " Saved", System.Windows.MessageBoxButton.OK, "", Nothing, False)
        txtSaveTemplate.ResetText()
        cmbMyTemplate.SelectedItem = selectedItem
    Else
        Beep()
        txtSaveTemplate.Focus()
    End If
End Sub
''' <summary>
''' Writes the whole list on one line with no line break. Each item is key_label_periodKey, then
''' _refresh when there is one, then ";". A Collection is written as its elements, each followed by
''' "|". Example: key F1, label Annual, period key Collection {A, B} and refresh "x" give
''' "F1_Annual_A|B|_x;". Nothing is escaped, so loadCustomTemplate reads any "_", ";" or "|" inside
''' a value as a separator.
''' </summary>
Private Sub fillItemsCollection()
    Dim myKey As String
    Dim myPeriodLabel As String
    Dim myPeriodKey, myRefresh As Object

    ' The file name is the text box content plus ".template", placed in the templates folder.
    Dim mypath As String = System.IO.Path.Combine(AppFolder.getFolder(AppFolder.folderTags.Templates), txtSaveTemplate.Text & ".template")
    Dim writer As System.IO.StreamWriter

    ' If the name is taken, a number is added, for example "Report (42).template". It starts from
    ' a random one from 0 to 99 and counts up past any suffix in use, and existing files are left as they are.
    If Microsoft.VisualBasic.FileIO.FileSystem.FileExists(mypath) Then
        Dim suffix As Integer = New Random().Next(0, 100)
        mypath = System.IO.Path.Combine(AppFolder.getFolder(AppFolder.folderTags.Templates), txtSaveTemplate.Text & " (" & suffix & ").template")
        Do While Microsoft.VisualBasic.FileIO.FileSystem.FileExists(mypath)
            suffix += 1
            mypath = System.IO.Path.Combine(AppFolder.getFolder(AppFolder.folderTags.Templates), txtSaveTemplate.Text & " (" & suffix & ").template")
        Loop
        writer = New System.IO.StreamWriter(mypath)
    Else
        writer = New System.IO.StreamWriter(mypath)
    End If

    For Each myItem As ListViewItem In ItemsSelection.Items

        myKey = myItem.Name
        myPeriodLabel = myItem.SubItems(1).Text
        myPeriodKey = myItem.SubItems(2).Tag
        myRefresh = myItem.SubItems(3).Tag

        writer.Write(myKey)
        writer.Write("_")
        writer.Write(myPeriodLabel)

        If TypeOf myPeriodKey Is Collection Then

            writer.Write("_")
            For Each element As String In myPeriodKey
                writer.Write(element)
                writer.Write("|")
            Next
        Else

            writer.Write("_")
            writer.Write(myPeriodKey)

        End If


        If TypeOf myRefresh Is Collection Then
            writer.Write("_")
            For Each element As String In myRefresh
                ' Line breaks become the marker "[##]" so the record stays on one line. CRLF is
                ' replaced first so it gives one marker, not a stray CR plus a marker. For
                ' example, "a" CRLF "b" is written as a[##]b.
                element = element.Replace(vbCrLf, "[##]")
                writer.Write(Replace(element, vbLf, "[##]"))
                writer.Write("|")
            Next

        ElseIf TypeOf myRefresh Is String Then
            ' An empty refresh string is left out together with its separator, so that item has
            ' only three fields. A refresh that is neither a Collection nor a String, such as
            ' Nothing, is left out as well.
            If Not CStr(myRefresh).Equals("") Then
                writer.Write("_")

                myRefresh = myRefresh.Replace(vbCrLf, "[##]")

                writer.Write(Replace(myRefresh, vbLf, "[##]"))
            End If
        End If

        writer.Write(";")

    Next

    writer.Close()
End Sub
''' <summary>
''' Rebuilds the combo box from files in the templates folder whose extension contains "template",
''' showing each name without its extension. For example, "Report (42).template" appears as "Report
''' (42)".
''' </summary>
Private Sub FillComboCustomTemplate()
    Dim templateList() As String

    templateList = System.IO.Directory.GetFiles(AppFolder.getFolder(AppFolder.folderTags.Templates))
    cmbMyTemplate.Items.Clear()

    For Each item In templateList
        If Microsoft.VisualBasic.FileIO.FileSystem.GetFileInfo(item).Extension.Contains("template") Then
            Dim path = Microsoft.VisualBasic.FileIO.FileSystem.GetFileInfo(item).Name
            cmbMyTemplate.Items.Add(path.Replace(Microsoft.VisualBasic.FileIO.FileSystem.GetFileInfo(item).Extension, ""))
        End If

    Next

End Sub
''' <summary>
''' Replaces the list with the items of the template chosen in the combo box, parsing the format
''' that fillItemsCollection writes.
''' </summary>
Private Sub loadCustomTemplate()

    Dim myLine As String
    Dim myitems() As String

    Dim myField As String
    Dim myPeriodKey, myFieldDico As String
    Dim myRefresh As String = ""
    Dim coll As New Collection
    Dim coll2 As New Collection
    Dim myDicoItem As ClsDicoItem

    Dim mypath As String = System.IO.Path.Combine(AppFolder.getFolder(AppFolder.folderTags.Templates), cmbMyTemplate.SelectedItem & ".template")
    Dim reader As System.IO.StreamReader
    reader = New System.IO.StreamReader(mypath)

    ItemsSelection.Items.Clear()
    ' The exit test comes after the split, so the Nothing that ReadLine returns at end of file is
    ' split too. The empty-item check skips what that yields.
    Do
        myLine = reader.ReadLine()

        myitems = Split(myLine, ";")

        For Each item In myitems

            myField = ""
            myFieldDico = ""
            myPeriodKey = ""
            myRefresh = ""
            coll = New Collection

            If Not item.Equals("") Then

                Dim itemSplit As String()
                ' The parts are key, period label, period key and an optional refresh. At least
                ' three parts are needed, because itemSplit(2) is read without a check.
                itemSplit = Split(item, "_")

                myField = itemSplit(0)
                myDicoItem = GetDicoInfo(myField)
                myFieldDico = itemSplit(1)
                myPeriodKey = itemSplit(2)

                ' A "|" marks a Collection written by fillItemsCollection. The trailing "|" leaves
                ' an empty last element, which is dropped, so "A|B|" becomes a Collection of A and
                ' B.
                If myPeriodKey.Contains("|") Then
                    coll = New Collection
                    For Each element In Split(myPeriodKey, "|")
                        If Not element.Equals("") Then
                            coll.Add(element)
                        End If
                    Next
                End If

                If itemSplit.Count > 3 Then
                    myRefresh = itemSplit(3)
                End If

                ' Markers are turned back into CRLF, so a refresh saved with a lone LF comes back
                ' with CRLF.
                If myRefresh.Contains("|") Then
                    coll2 = New Collection
                    For Each element In Split(myRefresh, "|")
                        If Not element.Equals("") Then
                            coll2.Add(Replace(element, "[##]", vbCrLf))
                        End If
                    Next
                End If

                ' The third argument is the image key from GoodLegend. SubItems 1 to 3 hold the
                ' label and two blank cells whose tags carry the period key and the refresh. This
                ' is the layout that ItemsSelection_DoubleClick and fillItemsCollection use.
                Dim mytoto = ItemsSelection.Items.Add(myField, myDicoItem.NameLabel,
                              GoodLegend(myDicoItem))

                mytoto.SubItems.AddRange(
                    New String() {
                        myFieldDico,
                        "",
                        ""
                    }
                )
                If (myPeriodKey.Contains("|")) Then
                    mytoto.SubItems(2).Tag = coll
                Else

                    mytoto.SubItems(2).Tag = myPeriodKey

                End If
                If myRefresh.Contains("|") Then
                    mytoto.SubItems(3).Tag = coll2
                Else
                    mytoto.SubItems(3).Tag = Replace(myRefresh, "[##]", vbCrLf)
                End If


            End If

        Next

        If (myLine Is Nothing) Then Exit Do

    Loop
    reader.Close()
End Sub
Private Sub UnloadCustomTemplate()
    ItemsSelection.Items.Clear()
End Sub
Private Sub LoadTemplate_Click(sender As Object, e As EventArgs) Handles LoadTemplate.Click

End Sub

''' <summary>
''' Empties the selection and calls FilltxtSaveTemplate, as the Delete key handler does.
''' </summary>
Private Sub UnloadTemplate_Click(sender As Object, e As EventArgs)
    UnloadCustomTemplate()
    FilltxtSaveTemplate()
End Sub
''' <summary>
''' Adds each instrument code in the job's EfCodeList to UniverseSelection, reading indexes 1 to
''' Count as for a one-based VB Collection. Nothing is added when there is no job or the list is
''' empty. Errors are logged, not raised.
''' </summary>
Private Sub FillCompList()
    Try
        If IsNothing(myJob) = True Then Exit Sub

        If myJob.EfCodeList.Count = 0 Then Exit Sub

        ' Layout is suspended while adding, so the form is laid out once instead of after every
        ' instrument.
        SuspendLayout()

        For myindex As Integer = 1 To myJob.EfCodeList.Count
            Dim mycompid As String = myJob.EfCodeList(myindex)
            AddIntrumentToSelection(UniverseSelection, mycompid, 0, Nothing)

        Next
        ResumeLayout()
        ChangeTitleUniverseSelection()

    Catch ex As Exception
        Log.Error("FillCompList", ex)
    End Try
End Sub
''' <summary>
''' Rebuilds the selection list from the job: ColumnsList for QR_B_Column and RowsList for
''' QR_Q_column. The other formats leave the list empty. Both lists must be non-null before anything
''' is added, even though each format reads only one of them.
''' </summary>
Private Sub fillItemsList()
    Dim periodName As String
    Dim myitemKey As String

    ItemsSelection.Items.Clear()
    If IsNothing(myJob) = True Then Exit Sub

    If Not IsNothing(myJob.ColumnsList) And Not IsNothing(myJob.RowsList) Then

        If myQrOption.QrFormatReport = ModMain.QR_FORMAT.QR_B_Column Then
            For Each columnsListItem In myJob.ColumnsList
                Dim myQrStruct As ModMain.QR_STRUCT
                myQrStruct = columnsListItem
                Try
                    Dim myDicoItem = GetDicoInfo(myQrStruct.MyField.FieldID)
                    periodName = GetPeriod(myDicoItem.InterimFlag, myDicoItem.IsYearDependent)
                    ' The item Tag joins the dictionary entry's fields with "_" and ends with the
                    ' period category.
                    myitemKey = myDicoItem.FieldId & "_" & myDicoItem.NameLabel & "_" & myDicoItem.Family & "_" & myDicoItem.SourceProvider & "_" & myDicoItem.Comment & "_" & myDicoItem.CategWizard & "_" & periodName
                    Dim mylv = ItemsSelection.Items.Add(myQrStruct.FieldID,
                                       myQrStruct.MyField.FieldName,
                                       GoodLegend(ModDicoManagement.GetDicoInfo(myQrStruct.MyField.FieldID)))
                    mylv.Tag = myitemKey
                    If Not IsNothing(myQrStruct.PeriodCode) Then
                        ' Period codes containing "Time Series" or "\" show the Refresh value as
                        ' the label and store it in both tags. Other codes show the period code
                        ' and keep the refresh separately. A missing code is shown as "#Invalid
                        ' Period" with empty tags.
                        If myQrStruct.PeriodCode.Contains("Time Series") Or myQrStruct.PeriodCode.Contains("\") Then

                            mylv.SubItems.AddRange(
                                New String() {
                                    myQrStruct.Refresh,
                                    "",
                                    ""
                                }
                            )
                            mylv.SubItems(2).Tag = myQrStruct.Refresh
                            mylv.SubItems(3).Tag = myQrStruct.Refresh
                        Else


                            mylv.SubItems.AddRange(
                                New String() {
                                    myQrStruct.PeriodCode,
                                    "",
                                    ""
                                }
                            )

                            mylv.SubItems(2).Tag = myQrStruct.PeriodCode
                            mylv.SubItems(3).Tag = myQrStruct.Refresh

                        End If
                    Else
                        mylv.SubItems.AddRange(
                                New String() {
                                    "#Invalid Period",
                                    "",
                                    ""
                                }
                            )
                        mylv.SubItems(2).Tag = ""
                        mylv.SubItems(3).Tag = ""
                    End If

                Catch ex As Exception
                    ' The error is logged and the loop moves on to the next column.
                    Log.Error("fillItemsList (QrFormatReport=1)", ex)
                End Try
            Next
        ElseIf myQrOption.QrFormatReport = ModMain.QR_FORMAT.QR_B_Row Then

        ElseIf myQrOption.QrFormatReport = ModMain.QR_FORMAT.QR_Q_column Then
            ' Same handling as the column branch, but over RowsList.
            For Each rowsListItem In myJob.RowsList
                Dim myQrStruct As ModMain.QR_STRUCT
                myQrStruct = rowsListItem
                Try
                    Dim myDicoItem = GetDicoInfo(myQrStruct.MyField.FieldID)
                    periodName = GetPeriod(myDicoItem.InterimFlag, myDicoItem.IsYearDependent)
                    myitemKey = myDicoItem.FieldId & "_" & myDicoItem.NameLabel & "_" & myDicoItem.Family & "_" & myDicoItem.SourceProvider & "_" & myDicoItem.Comment & "_" & myDicoItem.CategWizard & "_" & periodName

                    Dim mylv = ItemsSelection.Items.Add(myQrStruct.FieldID,
                                myQrStruct.MyField.FieldName,
                                       GoodLegend(ModDicoManagement.GetDicoInfo(myQrStruct.MyField.FieldID)))
                    mylv.Tag = myitemKey

                    If Not IsNothing(myQrStruct.PeriodCode) Then
                        If myQrStruct.PeriodCode.Contains("Time Series") Or myQrStruct.PeriodCode.Contains("\") Then
                            mylv.SubItems.AddRange(
                                New String() {
                                    myQrStruct.Refresh,
                                    "",
                                    ""
                                }
                            )
                            mylv.SubItems(2).Tag = myQrStruct.Refresh
                            mylv.SubItems(3).Tag = myQrStruct.Refresh

                        Else
                            mylv.SubItems.AddRange(
                                New String() {
                                    myQrStruct.PeriodCode,
                                    "",
                                    ""
                                }
                            )
                            mylv.SubItems(2).Tag = myQrStruct.PeriodCode
                            mylv.SubItems(3).Tag = myQrStruct.Refresh

                        End If
                    Else

                        mylv.SubItems.AddRange(
                                New String() {
                                    "#Invalid Period",
                                    "",
                                    ""
                                }
                            )
                        mylv.SubItems(2).Tag = ""
                        mylv.SubItems(3).Tag = ""
                    End If

                Catch ex As Exception
                    Log.Error("fillItemsList (QrFormatReport=3)", ex)
                End Try
            Next
        ElseIf myQrOption.QrFormatReport = ModMain.QR_FORMAT.QR_Q_Row Then
        ElseIf myQrOption.QrFormatReport = ModMain.QR_FORMAT.QR_F_Column Then
        ElseIf myQrOption.QrFormatReport = ModMain.QR_FORMAT.QR_F_Row Then

        End If

        ' Called only when both job lists exist.
        FilltxtSaveTemplate()
    End If

End Sub

End Class
