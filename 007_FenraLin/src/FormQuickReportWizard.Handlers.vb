' Runs the quick report wizard's interactive side: category buttons build filter checkboxes,
' checking or unchecking them grows or prunes the field list, selecting a field shows its details,
' and saved templates, peer groups and indexes feed the wizard's selections. Data moves from the
' category captions, through code-to-label dictionaries, into lstfield as header rows followed by
' the rows FillInList adds. Header rows are created without a Name, while field rows carry a
' dictionary key in Name, and every handler that reads lstfield relies on that difference. Step
' navigation, tooltips and list reordering hand their work to shared helpers, and lstfield,
' ItemsSelection, UniverseSelection, myQrOption and myJob are the state these handlers share.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports Lantetix.Excel.Common.Business
Imports FenraLin.ModEnumHelper
Imports Lantetix.Excel.Common
Imports System.IO

Partial Public Class FormQuickReportWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Maps a numeric report format id to the text shown to the user. Ids 1 to 6 each have their
    ''' own label, and any other id falls back to the first label, so New QrFormat(7).ToString()
    ''' gives the same text as New QrFormat(1).ToString().
    ''' </summary>
    Private Class QrFormat
        Private Const FORMAT1 As String = "Multi-company table - Recommended" '1WB_MSF>
        Private Const FORMAT2 As String = "Company table 1 - Recommended" '1WB_CSF
        Private Const FORMAT3 As String = "Multi-company table - Transposed" '1WB_MST
        Private Const FORMAT4 As String = "Company table 2" '1WB_CST
        Private Const FORMAT5 As String = "Company table 3" '4WB>
        Private Const FORMAT6 As String = "Company table 4" '5WB>

        ''' <summary>
        ''' Read-only auto property; the constructor writes its backing field _Id directly because
        ''' the property has no setter.
        ''' </summary>
        Public ReadOnly Property Id As Integer

        Public Sub New(id As Integer)
            _Id = id
        End Sub

        Public Overrides Function ToString() As String
            Select Case Id
                Case 1
                    Return FORMAT1
                Case 2
                    Return FORMAT2
                Case 3
                    Return FORMAT3
                Case 4
                    Return FORMAT4
                Case 5
                    Return FORMAT5
                Case 6
                    Return FORMAT6
                Case Else
                    Return FORMAT1
            End Select
        End Function

        ''' <summary>
        ''' Two formats are equal when their ids match, whatever instance they are. Any object that
        ''' is not a QrFormat, including Nothing, compares as not equal because TypeOf Nothing Is
        ''' QrFormat is False.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            If TypeOf obj Is QrFormat Then Return Id.Equals(obj.Id)
            Return False
        End Function
    End Class

    ''' <summary>
    ''' How a company is labelled in the output table header; values start at 1 and each Description
    ''' attribute holds the display text.
    ''' </summary>
    Private Enum TableHeader
        <Description("Company Code")>
        Code = 1

        <Description("Company Name")>
        Name = 2

        <Description("Company Name + Code")>
        NameCode = 3
    End Enum

    ''' <summary>
    ''' MONO is the single-company format (QrFormat 2, "Company table 1"), whose rows hold the fields.
    ''' </summary>
    Private Enum OutputFormat
        ''' <summary>
        ''' Compared with myQrOption.QrFormatReport in IsEdithMono, so it must keep the same number
        ''' as format id 2.
        ''' </summary>
        MONO = 2
    End Enum

    'menu filter
    Private Sub createFilters(sender As Button)

        ' Rebuilds the filter checkboxes in GBFilter for the category button that was clicked.
        ' Each dictionary key becomes a checkbox Name and each value its Text, and the first
        ' limActiveSelectionNbr checkboxes start checked.
        Dim myListItems As New Dictionary(Of String, String)
        Dim myListProviders As New Dictionary(Of String, String)
        Dim myListFamilies As New Dictionary(Of String, String)
        Dim myPosY As Integer
        Dim limActiveSelectionNbr As Integer = 0
        Dim myfont As Drawing.Font
        Dim newposition As Point
        Dim index As Integer
        Dim myPosX As Integer

        ' Disposing a child control also removes it from GBFilter.Controls, so the count drops on
        ' every pass and the loop ends once the group box is empty.
        Do While GBFilter.Controls.Count > 0
            GBFilter.Controls(0).Dispose()
        Loop
        GBFilter.Controls.Clear()
        Refresh()

        ' The caption is upper-cased before matching. "MULTIPLES && RATIOS" doubles the ampersand
        ' because that is how the button text stores a literal &. A caption that matches no case
        ' leaves every dictionary empty, so no checkboxes are created.
        Select Case UCase(sender.Text)
            Case "COMPANY PROFILE"
                myListItems.Add("PR", "Company Profile")
                myListItems.Add("FH", "Labels")
                myListItems.Add("CO", "Company Officers")
                myListItems.Add("UE", "Upcoming Events")
                myListItems.Add("BB", "Business Segment")
                myListItems.Add("SS", "Shareholders Structure")
                myListProviders.Add("IN", "Lantetix Analytics")
                myListProviders.Add("WVB", "WVB")
                myListProviders.Add("MRS", "MorningStar")
                myListProviders.Add("SNP", "S&P")
                ' Company Profile preselects its first 3 items, PR, FH and CO. For Multiples &
                ' Ratios the limit of 7 is larger than its 6 items, so every box starts checked.
                limActiveSelectionNbr = 3
            Case "FINANCIAL STATEMENTS"
                myListItems.Add("IS", "Income statement")
                myListItems.Add("BSA", "Balance Sheet - Assets")
                myListItems.Add("BSL", "Balance Sheet - Liabilities")
                myListItems.Add("CF", "Cash Flow")
                myListProviders.Add("IN", "Lantetix Analytics")
                myListProviders.Add("WVB", "WVB")
                myListProviders.Add("MST", "WVB as Reported")
                myListProviders.Add("MRS", "MorningStar")
                myListProviders.Add("SNP", "S&P")
                myListFamilies.Add("IND", "Industrial")
                myListFamilies.Add("FIN", "Financial")
                myListFamilies.Add("BAN", "Bank")
                myListFamilies.Add("INS", "Insurance")
                limActiveSelectionNbr = 4
            Case "MARKET DATA"
                myListItems.Add("QUL", "Quotes Last")
                myListItems.Add("QUH", "Quotes History")
                myListItems.Add("CUL", "Forex Last")
                myListItems.Add("CUH", "Forex History")
                limActiveSelectionNbr = 1
            Case "ESTIMATES"
                myListItems.Add("ESC", "Consensus")
                myListItems.Add("ESH", "Consensus History")
                myListItems.Add("ESST", "Statistics")
                limActiveSelectionNbr = 1
            Case "MULTIPLES && RATIOS"
                myListItems.Add("ANP", "Profitability")
                myListItems.Add("ANC", "Capital Structure")
                myListItems.Add("ANV", "Market Multiples")
                myListItems.Add("BET", "Betas")
                myListItems.Add("ANG", "Growth")
                myListItems.Add("PERF", "Stock Performance")
                myListProviders.Add("IN", "Lantetix Analytics")
                myListProviders.Add("WVB", "WVB")
                limActiveSelectionNbr = 7
            Case "GPRV"
                myListItems.Add("GPRVSC", "Scores Company")
                myListItems.Add("GPRVVC", "Values Company")
                myListItems.Add("GPRVSP", "Scores Intl Peers")
                myListItems.Add("GPRVVP", "Values Intl Peers")
                myListItems.Add("GPRVA", "Aggregates")
                myListFamilies.Add("IND", "Industrial")
                myListFamilies.Add("BAN", "Bank")
                limActiveSelectionNbr = 4
            Case "MOST POPULAR ITEMS"
                myListItems.Add("PR", "Company Profile")
                myListItems.Add("IS", "Income statement")
                myListItems.Add("BSA", "Balance Sheet - Assets")
                myListItems.Add("BSL", "Balance Sheet - Liabilities")
                myListItems.Add("CF", "Cash Flow")
                myListItems.Add("ANV", "Market Multiples")
                myListItems.Add("BET", "Betas")
                myListItems.Add("PERF", "Stock Performance")
                myListItems.Add("QUL", "Quotes Last")
                myListItems.Add("QUH", "Quotes History")
                myListItems.Add("ESC", "Consensus")
                myListItems.Add("SS", "Shareholders Structure")
                myListItems.Add("CO", "Top5 Ownership")
                limActiveSelectionNbr = 13
        End Select

        ' Layout starts at the top-left of the group box, and the same bold-free Calibri 9 font
        ' object is shared by every checkbox.
        myPosY = 0
        myfont = New Drawing.Font("Calibri", 9, FontStyle.Regular)
        index = 1
        myPosX = 0

        For Each key As String In myListItems.Keys

            Dim mycheckbox As New CheckBox
            ' The checkbox is first added to the form and then reparented to GBFilter by setting
            ' Parent, which moves it into the group box's collection.
            Controls.Add(mycheckbox)
            With mycheckbox
                .Parent = GBFilter

                ' Columns hold six boxes spaced 20 pixels apart. Index 7 gives 7 Mod 6 = 1, so Y
                ' resets and X moves to 170, placing it at (180, 15). Index 13 moves X to 340 and
                ' then back by 50 to 290, placing it at (300, 15).
                If index > 6 Then
                    If index Mod 6 = 1 Then
                        myPosY = 0
                        myPosX = myPosX + 170
                        If index > 12 Then
                            myPosX = myPosX - 50
                        End If
                    End If
                End If

                newposition = New Point(10 + myPosX, 15 + myPosY)
                .Location = newposition
                .Name = key
                .Text = myListItems.Item(key)
                .Visible = True
                .AutoSize = True
                .Font = myfont
                ' Checked is set before the handler is attached below, so these preselected boxes
                ' do not raise categories_CheckedChanged and add no rows to lstfield here.
                If index <= limActiveSelectionNbr Then .Checked = True

            End With
            AddHandler mycheckbox.CheckedChanged, AddressOf categories_CheckedChanged

            myPosY = myPosY + 20 'increase Y position by 20
            index = index + 1
        Next

        Refresh()

    End Sub
    ''' <summary>
    ''' Keeps lstfield in step with one filter checkbox. Checking adds an upper-cased header row and
    ''' then the category's fields through FillInList, using the checkbox Name as the category code.
    ''' Unchecking removes both the header row and the fields. The count in Label13 includes header
    ''' rows.
    ''' </summary>
    Public Sub categories_CheckedChanged(sender As Object, e As EventArgs)

        Dim myCheckbox As CheckBox = CType(sender, CheckBox)
        Dim myfont As Font = New Font("Calibri", 9, FontStyle.Bold)

        If myCheckbox.Checked Then
            ' Items.Add(text, imageKey) leaves the row's Name empty, which marks it as a header
            ' row for removeItemsInList and lstfield_SelectedIndexChanged.
            Dim myLine As ListViewItem = lstfield.Items.Add(UCase(myCheckbox.Text), "myIcon")
            myLine.Focused = True
            myLine.Font = myfont
            myLine.BackColor = Color.FromArgb(3, 151, 183)
            FillInList(myCheckbox.Name, "")
        Else
            'Remove
            removeItemsInList(myCheckbox.Name, UCase(myCheckbox.Text))
        End If

        'count item
        Label13.Text = "Search Results (" & lstfield.Items.Count & " items)"

    End Sub
    ''' <summary>
    ''' Rows with a Name are fields, looked up with GetDicoInfo and removed when their CategWizard
    ''' equals categ. Rows without a Name are headers, matched on their text. Header text is stored
    ''' upper-cased, so callers must pass categName upper-cased, as categories_CheckedChanged does.
    ''' Neither ByRef argument is changed.
    ''' </summary>
    Private Sub removeItemsInList(ByRef categ As String, ByRef categName As String)
        Dim myItem As ClsDicoItem
        For Each item In lstfield.Items
            Dim myLine As ListViewItem = CType(item, ListViewItem)

            If Not String.Equals(myLine.Name, "") Then
                myItem = GetDicoInfo(myLine.Name)
                If myItem.CategWizard.Equals(categ) Then
                    myLine.Remove()
                End If
            Else
                'para extension
                If String.Equals(myLine.Text, categName) Then myLine.Remove()
            End If
        Next
    End Sub
    ''' <summary>
    ''' Clears lstfield and, for each category code of the clicked button, adds a header row
    ''' followed by the fields FillInList supplies. With init True only the leading codes are
    ''' loaded; for example, Company Profile then loads PR, FH and CO but not UE, BB or SS.
    ''' </summary>
    Private Sub loadItemsFromCategories(sender As Button, ByRef init As Boolean)

        Dim myList As New Dictionary(Of String, String)
        lstfield.Items.Clear()

        Select Case UCase(sender.Text)

            Case "COMPANY PROFILE"
                myList.Add("PR", "Company Profile")
                myList.Add("FH", "Labels")
                myList.Add("CO", "Company Officers")
                If Not init Then
                    myList.Add("UE", "Upcoming Events")
                    myList.Add("BB", "Business Segment")
                    myList.Add("SS", "Shareholders Structure")
                End If
            Case "FINANCIAL STATEMENTS"
                myList.Add("IS", "Income statement")
                myList.Add("BSA", "Balance Sheet - Assets")
                myList.Add("BSL", "Balance Sheet - Liabilities")
                myList.Add("CF", "Cash Flow")
                If Not init Then
                    myList.Add("ARIS", "Income statement")
                    myList.Add("ARBS", "Balance Sheet")
                    myList.Add("ARCF", "Cash Flow")
                End If
            Case "MARKET DATA"
                myList.Add("QUL", "Quotes Last")
                If Not init Then
                    myList.Add("QUH", "Quotes History")
                    myList.Add("CUL", "Forex Last")
                    myList.Add("CUH", "Forex History")
                End If
            Case "ESTIMATES"
                myList.Add("ESC", "Consensus")
                If Not init Then
                    myList.Add("ESH", "Consensus History")
                    myList.Add("ESST", "Statistics")
                End If
            Case "MULTIPLES && RATIOS"
                myList.Add("ANP", "Profitability")
                myList.Add("ANC", "Capital Structure")
                myList.Add("ANV", "Market Multiples")
                myList.Add("BET", "Betas")
                myList.Add("ANG", "Growth")
                myList.Add("PERF", "Stock Performance")
            Case "GPRV"
                myList.Add("GPRVSC", "Scores Company")
                myList.Add("GPRVSP", "Scores Intl Peers")
                myList.Add("GPRVVC", "Values Company")
                myList.Add("GPRVVP", "Values Intl Peers")
                If Not init Then
                    myList.Add("GPRVA", "Aggregates")
                End If
            Case "MOST POPULAR ITEMS"
            ' The "MOST POPULAR ITEMS" case above has an empty body, and Select Case in VB does
            ' not fall through, so only the "ALL ITEMS" caption reaches this list.
            Case "ALL ITEMS"
                myList.Add("PR", "Company Profile")
                myList.Add("IS", "Income statement")
                myList.Add("BSA", "Balance Sheet - Assets")
                myList.Add("BSL", "Balance Sheet - Liabilities")
                myList.Add("CF", "Cash Flow")
                myList.Add("ANV", "Market Multiples")
                myList.Add("BET", "Betas")
                myList.Add("PERF", "Stock Performance")
                myList.Add("QUL", "Quotes Last")
                myList.Add("QUH", "Quotes History")
                myList.Add("ESC", "Consensus")
                myList.Add("SS", "Shareholders Structure")
                myList.Add("CO", "Top5 Ownership")
        End Select

        If myList.Count > 0 Then
            Dim myfont As Font = New Font("Calibri", 9, FontStyle.Bold)
            For Each key As String In myList.Keys

                ' The header text is the upper-cased label, so the Financial Statements codes IS
                ' and ARIS both give an "INCOME STATEMENT" header.
                Dim myLine As ListViewItem = lstfield.Items.Add(UCase(myList.Item(key)), "myIcon")
                myLine.Font = myfont
                myLine.BackColor = Color.FromArgb(3, 151, 183)

                ' Rows loaded from btn_item_8 pass "MP" as FillInList's second argument, while
                ' every other button passes an empty string.
                If sender.Name.Equals("btn_item_8") Then
                    FillInList(key, "MP")
                Else
                    FillInList(key, "")
                End If

            Next
        End If


    End Sub
    'End Menu filter
    Private Sub ItemGroup_VisibleChanged(sender As Object, e As EventArgs) Handles ItemGroup.VisibleChanged

        'Start Loading Items from Dico
        btn_item_8.PerformClick()


        'show or hide selected item container
        If ItemsSelection.SelectedItems.Count = 0 Then
            ' The field detail panel (Label20 and GroupBox3) is shown only while ItemsSelection
            ' has a selected item. This runs after btn_item_8 has been clicked, on every
            ' visibility change, whether the group is being shown or hidden.
            Label20.Visible = False
            GroupBox3.Visible = False
        Else
            Label20.Visible = True
            GroupBox3.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Passes 1 to AddFromFieldList, which moves the chosen lstfield rows into the selection.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        AddFromFieldList(1)
    End Sub

    ''' <summary>
    ''' Empties ItemsSelection at once, with no confirmation.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles btnRemoveAllFields.Click
        ItemsSelection.Items.Clear() 'Remove all items
    End Sub
    Private Sub lstfield_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstfield.SelectedIndexChanged

        Try
            ' FocusedItem is Nothing when no row has focus, and the exception that follows falls
            ' into the Catch, which hides the detail panel. Any failure in the lookups below hides
            ' it in the same way.
            Dim myLine As ListViewItem = lstfield.Items(lstfield.FocusedItem.Index)

            GroupBox3.Visible = True
            Label20.Visible = True
            Dim dicoInfo = GetDicoInfo(myLine.Name)

            ' A Label treats & as a mnemonic prefix, so each one is doubled to show it literally;
            ' "R&D" becomes "R&&D".
            lblFieldName.Text = If(dicoInfo.NameLabel.Contains("&"), dicoInfo.NameLabel.Replace("&", "&&"), dicoInfo.NameLabel)
            lblFieldID.Text = dicoInfo.FieldId
            lblFieldProvider.Text = GetSource(dicoInfo.SourceProvider)
            lblFieldCategory.Text = GetCategory(dicoInfo.CategWizard)
            lblFieldPeriod.Text = GetPeriod(dicoInfo.InterimFlag, dicoInfo.IsYearDependent)
            lblFieldFamily.Text = GetFamily(dicoInfo.Family)

        Catch ex As Exception
            GroupBox3.Visible = False
            Label20.Visible = False
        End Try

    End Sub


    ''' <summary>
    ''' Fills UniverseSelection from the saved peer group, or from the saved index when there is no
    ''' peer group; only one source is ever used. Peer group members are added through
    ''' AddCompanyToSelection. Index rows are added directly, and both paths then update the title
    ''' through ChangeTitleUniverseSelection.
    ''' </summary>
    Private Sub GetCompaniesDynamic()
        Dim myId As String = ""
        Dim myCountry As String = ""
        Dim myTicker As String = ""
        Dim myList As Collection

        'init
        If Not String.IsNullOrWhiteSpace(myQrOption.QRListPeerGroup) Then
            Cursor = Cursors.WaitCursor
            myList = ModPeerGroup.GetMyListsConstituantsNew(myQrOption.QRListPeerGroup)
            For Each itm As ClsCompany In myList
                AddCompanyToSelection(UniverseSelection, itm, False)
            Next
            ChangeTitleUniverseSelection()
            Cursor = Cursors.Default
        ElseIf Not String.IsNullOrWhiteSpace(myQrOption.QRListIndex) Then
            Cursor = Cursors.WaitCursor
            Dim myIndexCompanies As Array
            myIndexCompanies = ModPeerGroup.GetMyIndexConstituants(myQrOption.QRListIndex)

            'populate listview
            For i = 0 To myIndexCompanies.GetLength(0) - 1
                ' The index result is a two-dimensional array: column 0 holds the id used as the
                ' item key, column 4 the text shown, and column 3 the value used to build the
                ' image key.
                myId = myIndexCompanies(i, 0).ToString
                ' If column 3 or 4 cannot be read, the row is still added with an empty country or
                ' ticker.
                myCountry = ""
                myTicker = ""
                Try
                    myCountry = myIndexCompanies(i, 4).ToString
                    myTicker = myIndexCompanies(i, 3).ToString
                Catch ex As Exception
                End Try
                ' The id is the ListView key, so a company already present, whether from an
                ' earlier load or a repeated row, is skipped rather than added twice.
                If Not UniverseSelection.Items.ContainsKey(myId) Then _
                    UniverseSelection.Items.Add(myId, myCountry, "drap_" & myTicker & ".png")
            Next
            Cursor = Cursors.Default
            ChangeTitleUniverseSelection()

        End If

    End Sub

    Private Sub cmdMyTemplate_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbMyTemplate.SelectedIndexChanged

        Label21.Visible = True
        GroupBox4.Visible = True

        ' The path is the template folder plus the selected name plus ".template";
        ' cmdDeleteTemplate builds the same path, so both act on the same file.
        Dim strFile As String = IO.Path.Combine(AppFolder.getFolder(AppFolder.folderTags.QRTemplate), cmbMyTemplate.SelectedItem & ".template")
        lblTemplateName.Text = CStr(cmbMyTemplate.SelectedItem)

        Dim fi As New FileInfo(strFile)
        lblTemplateCreation.Text = fi.CreationTime.ToString


        Cursor = Cursors.WaitCursor
        ' The combo stays disabled while the template loads, so the user cannot start another
        ' load. Errors from loading are reported to the user and the combo is re-enabled either way.
        cmbMyTemplate.Enabled = False

        ' FilltxtSaveTemplate runs only when loadCustomTemplate returns normally, and an exception
        ' from either one hides the template panel.
        Try
            loadCustomTemplate()
            FilltxtSaveTemplate()
        Catch ex As Exception
            Label21.Visible = False
            GroupBox4.Visible = False
            ShowNotifyError("Template """ & cmbMyTemplate.SelectedItem & """ could not be loaded!")
        End Try

        Cursor = Cursors.Default
        cmbMyTemplate.Enabled = True

    End Sub

    ''' <summary>
    ''' Deletes the selected template file, then clears the combo text and refills it so the deleted
    ''' name no longer appears. isInteractive defaults to True for the Click event; code that passes
    ''' False deletes without the confirmation message. FileInfo.Delete does not raise an error when
    ''' the file is already missing.
    ''' </summary>
    Private Sub cmdDeleteTemplate_Click(sender As Object, e As EventArgs, Optional isInteractive As Boolean = True) Handles cmdDeleteTemplate.Click

        'Template file location
        Dim strFile As String
        strFile = IO.Path.Combine(AppFolder.getFolder(AppFolder.folderTags.QRTemplate), cmbMyTemplate.SelectedItem & ".template")

        Dim fi As New FileInfo(strFile)
        fi.Delete()

        If isInteractive = True Then 'Only if button is pressed
            FormMain.InvoqueIfMessageBox("Template """ & cmbMyTemplate.SelectedItem & """ Deleted!", System.Windows.MessageBoxButton.OK, "", Nothing, False)
        End If
        cmbMyTemplate.ResetText()
        FillComboCustomTemplate()

        Label21.Visible = False
        GroupBox4.Visible = False

    End Sub

    ''' <summary>
    ''' Buttons and title links all route through GotoStepOne, GotoStepTwo and GotoStepThree, so any
    ''' rule for changing steps belongs in those three methods.
    ''' </summary>
    Private Sub ButtonGoToStepThree_Click(sender As Object, e As EventArgs) Handles btnGoToStepThree.Click
        GotoStepThree()
    End Sub

    Private Sub ButtonGoToStepTwo_Click(sender As Object, e As EventArgs) Handles btnGoToStepTwo.Click
        GotoStepTwo()
    End Sub

    Private Sub BackToStepOne_Click(sender As Object, e As EventArgs) Handles btnBackToStepOne.Click
        GotoStepOne()
    End Sub

    Private Sub BackToStepTwo_Click(sender As Object, e As EventArgs) Handles btnBackToStepTwo.Click
        GotoStepTwo()
    End Sub

    Private Sub Title1_Click(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkTitleOne.LinkClicked
        GotoStepOne()
    End Sub

    Private Sub Title2_Click(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkTitleTwo.LinkClicked
        GotoStepTwo()
    End Sub

    Private Sub Title3_Click(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkTitleThree.LinkClicked
        GotoStepThree()
    End Sub

    ''' <summary>
    ''' While the autocomplete list is open, the exclude-inactive checkbox and the browse-list link
    ''' are hidden, and both come back when it closes. The index-constituents link is hidden in both
    ''' cases.
    ''' </summary>
    Private Sub AutoCompleteListView_VisibleChanged(sender As Object, e As EventArgs) Handles AutoCompleteListView.VisibleChanged
        chkExcludeInactive.Visible = Not AutoCompleteListView.Visible
        linkBrowseList.Visible = chkExcludeInactive.Visible
        linkBrowseIndexConstituents.Visible = False
    End Sub

    ''' <summary>
    ''' The tooltip shows the description of the currency item looked up from the combo's selected
    ''' code, and is refreshed on every hover or click.
    ''' </summary>
    Private Sub InfoCurrency_MouseHover(sender As Object, e As EventArgs) Handles InfoCurrency.MouseHover, InfoCurrency.Click

        ToolTip1.SetToolTip(InfoCurrency, CurrencyItem.getCurrencyItemBycode(cmbCurrency.SelectedValue).description)

    End Sub

    ''' <summary>
    ''' Each hover handler sets the tooltip text again, so what is shown is always the text defined
    ''' in that handler.
    ''' </summary>
    Private Sub Info_MouseHover(sender As Object, e As EventArgs) Handles InfoHeader.MouseHover

        Dim tip As String = "Company identifier in the column or row header of the output table."
        ToolTip1.SetToolTip(InfoHeader, tip)

    End Sub

    Private Sub Infos2_MouseHover(sender As Object, e As EventArgs) Handles InfosComment.MouseHover

        Dim tip As String = "For historical time series data (data point at a specific date in time)," & vbCrLf &
            "choose whether or not to display a cell comment for each data point with the corresponding date." & vbCrLf &
            "On large data extracts, this could make the Excel file heavy."
        ToolTip1.SetToolTip(InfosComment, tip)

    End Sub

    Private Sub Infos1_MouseHover(sender As Object, e As EventArgs) Handles InfosCompanyCode.MouseHover

        Dim tip As String = "Output table's display when a company code has changed." & vbCrLf &
            "Default setting will display the new company code with a warning message within the column or row header and no data in the data items cells."
        ToolTip1.SetToolTip(InfosCompanyCode, tip)

    End Sub

    ''' <summary>
    ''' Acts only when the combo is left with no selected value; the fallback is then the currency
    ''' item looked up by the code "LOCAL".
    ''' </summary>
    Private Sub cmbCurrency_Leave(sender As Object, e As EventArgs) Handles cmbCurrency.Leave

        Dim value = cmbCurrency.SelectedValue
        If cmbCurrency.SelectedValue Is Nothing Then
            If Not currencies.Contains(value) Then
                cmbCurrency.SelectedValue = CurrencyItem.getCurrencyItemBycode("LOCAL")
            Else
                cmbCurrency.SelectedValue = value
            End If
        End If
    End Sub

    ''' <summary>
    ''' True only while an existing job is being edited and its report format id is 2, the
    ''' single-company format.
    ''' </summary>
    Private Function IsEdithMono() As Boolean
        Return myJob.OnEdit AndAlso myQrOption.QrFormatReport = OutputFormat.MONO
    End Function

    ''' <summary>
    ''' Runs every time the form becomes active, not only when it first opens, so any progress
    ''' indicator still running stops whenever the wizard regains focus.
    ''' </summary>
    Private Sub FormQuickReportWizard_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ModCircleBar.StopProgressBar(Nothing)
    End Sub

    Private Sub FormQuickReportWizard_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing


    End Sub

    ''' <summary>
    ''' The warning label is visible only while the chosen output location is the active worksheet,
    ''' and is hidden for every other choice.
    ''' </summary>
    Private Sub cmbOutputLocation_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbOutputLocation.SelectedIndexChanged

        'Active work sheet warning message
        If cmbOutputLocation.SelectedItem.Value = OutputLocation.ActiveWorkSheet Then
            lblWarningActiveSheet.Visible = True
        Else
            lblWarningActiveSheet.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Both selection lists are reordered by the same shared helper, whose Boolean argument is True
    ''' to move up and False to move down.
    ''' </summary>
    Private Sub ButtonUpUnivers_Click(sender As Object, e As EventArgs) Handles ButtonUpUnivers.Click

        'Move listview Item Up
        ModSettings.SortUpDown_listView(True, UniverseSelection)

    End Sub

    Private Sub ButtonDownUnivers_Click(sender As Object, e As EventArgs) Handles ButtonDownUnivers.Click

        'Move listview Item down
        ModSettings.SortUpDown_listView(False, UniverseSelection)

    End Sub

    Private Sub ButtonUpItems_Click(sender As Object, e As EventArgs) Handles ButtonUpItems.Click

        'Move listview Item Up
        ModSettings.SortUpDown_listView(True, ItemsSelection)

    End Sub

    Private Sub ButtonDownItems_Click(sender As Object, e As EventArgs) Handles ButtonDownItems.Click

        'Move listview Item down
        ModSettings.SortUpDown_listView(False, ItemsSelection)
    End Sub

End Class
