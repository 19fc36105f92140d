' Runs a three-step Quick Report wizard: step one builds a universe of companies, step two picks
' fields, and step three sets output options. The three step panels sit at the same spot, and the
' GotoStep methods show one at a time, so the form width follows the panel on show. The Load
' handler sets the layout, fills the option combos, loads the tree and XML resources, refills the
' universe and then picks the start step from edit mode and the saved report format. Search
' results live in CompanyItems and the AutoCompleteListView, while chosen companies go into
' UniverseSelection, with list-origin flags kept in myQrOption.
Imports System.Threading
Imports Lantetix.Excel.Common
Imports Lantetix.Excel.Common.Business
Imports Lantetix.Excel.Common.Utils

Partial Public Class FormQuickReportWizard
    Inherits System.Windows.Forms.Form

    Private WithEvents lblWarningActiveSheet As System.Windows.Forms.Label
    Private WithEvents gifWait As System.Windows.Forms.PictureBox
    Private WithEvents lblWarningDeprecated As System.Windows.Forms.Label

#Region "Constructors"
    ''' <summary>
    ''' Keeps the job and substitutes a fresh ClsQrOption when none is passed, so later code can
    ''' read myQrOption without a null check.
    ''' </summary>
    Sub New(ByVal job As ClsJob,
        ByVal qrOption As ClsQrOption)
        EfPermission = ""
        mapNextControl = New Dictionary(Of String, Control)
        ' The thread wraps FilterListBySource(True) and is only constructed here, not started.
        myKeywordSearchThread = New Thread(Sub()
                                               FilterListBySource(True)
                                           End Sub)
        myJob = job
        If qrOption Is Nothing Then
            myQrOption = New ClsQrOption
        Else
            myQrOption = qrOption
        End If

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' A Nothing job leaves the title set by the designer, while a job chooses between the edit
        ' and new titles.
        If IsNothing(job) Then
        Else
            If (job.OnEdit) Then
                Me.Text = "Quick Report - Edit mode"
            Else
                Me.Text = "Quick Report - New"
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Order matters: AdjustedLayout sets Me.Height before OnOpenWindows so a shrink can be
    ''' detected, and InitializeControls clears UniverseSelection before the universe is refilled
    ''' further down.
    ''' </summary>
    Private Sub FormQRWizard_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Applied to the Universe selection (EfList)
        currentListView = UniverseSelection
        AdjustedLayout()

        ' oldHeight is compared after OnOpenWindows, and if the window got shorter, each panel is
        ' widened by 20 scaled pixels (AlphaResolution 1.5 gives 30).
        Dim oldHeight = Me.Height
        OnOpenWindows(Me, myJob, True)

        If oldHeight > Me.Height Then

            'The Head of the window may be bigger than the current window
            Dim tooSmall As Integer = CInt(20 * ModLoad.AlphaResolution)
            FlpUniversGroup.Width += tooSmall
            FlpItemGroup.Width += tooSmall
            FlpOptionsGroup.Width += tooSmall

        End If
        ' Panels fill the form below their top edge minus a 41-pixel scaled bottom margin; for
        ' example, height 600, Y 50 and AlphaResolution 1 give 509.
        FlpUniversGroup.Height = Me.Height - FlpUniversGroup.Location.Y - CInt(41 * ModLoad.AlphaResolution)
        FlpItemGroup.Height = FlpUniversGroup.Height
        FlpOptionsGroup.Height = FlpUniversGroup.Height

        FillComboOutputLocation()
        FillComboMergeEfcode()
        FillLastYPivot()
        FillCurrencyComboBox()
        FillComboTableLabel()
        FillComboCellComment()
        FillInLegend()
        FillComboCustomTemplate()

        ' Width follows the universe panel here; each GotoStep method later resizes to its own
        ' panel.
        Me.Size = New Size(FlpUniversGroup.Width + PADDING_SIZE, Me.Height)

        Me.AutoCompleteListView.Size = New Size(AutoCompleteListView.Size.Width, 180)

        ' Recover ListBox's values
        If Not myJob.OnEdit Then myQrOption.RecoverLastOptions()

        ' The first matching profile wins, so a premium user who is also an analyst gets "PR";
        ' with no match, EfPermission keeps the empty value set in the constructor.
        If ModInit.UserProfile.IsPremium Then
            EfPermission = "PR"
        ElseIf ModInit.UserProfile.IsAdvisor Then
            EfPermission = "AD"
        ElseIf ModInit.UserProfile.IsAnalyst Then
            EfPermission = "AN"
        ElseIf ModInit.UserProfile.IsInvestorPlus Then
            EfPermission = "IN"
        End If

        ' Initialize TreeView
        Try
            ' Each resource load below logs its failure and rethrows a wrapping exception naming
            ' the file, which aborts the form load.
            updateTreeView()
        Catch ex As Exception
            Log.Error("updateTreeView", ex)
            Throw New ClsSydatixException(True, "LOAD FIELDWIZARD.XML FAILED")
        End Try

        ' Load Ef Alias
        Try
            ReadAliasXML()
        Catch ex As Exception
            Log.Error("ReadAliasXML", ex)
            Throw New ClsSydatixException(True, "LOAD EFALIAS.XML FAILED")
        End Try

        ' Load Ef Poids
        Try
            ReadPoidsXML()
        Catch ex As Exception
            Log.Error("ReadPoidsXML", ex)
            Throw New ClsSydatixException(True, "LOAD EFPOIDS.XML FAILED")
        End Try

        AddImageToList()
        createLstSelectField()
        Init()

        ' Unlike the resource loads, tree expansion failures (for example, an empty Nodes
        ' collection) are only logged and the load carries on.
        Try
            TreeView.ImageIndex = 0
            TreeView.SelectedImageIndex = 1
            TreeView.Nodes.Item(0).Expand()
            TreeView.Nodes.Item(0).ImageIndex = 1
            TreeView.Nodes.Item(0).FirstNode.Expand()
        Catch ex As Exception
            Log.Error("TreeView", ex)
        End Try

        fillItemsList()

        fillGeneralOptions()
        CheckForIllegalCrossThreadCalls = False
        'Browse dico

        GetEfDictionaryCol()

        'Default on Field Wizard
        btn_item_1.PerformClick()

        ' Resets the search prompt and empties UniverseSelection, so the refill just below starts
        ' from nothing.
        InitializeControls()
        LoadMapNextControl()

        ' A selection that came from a saved list is rebuilt through GetCompaniesDynamic;
        ' otherwise FillCompList restores it.
        If myQrOption.QRListActivated Then
            GetCompaniesDynamic()
        Else
            FillCompList()
        End If

        ' In edit mode, formats other than FunctionBlock and TimeSeries skip step one: sheet and
        ' block formats open step two with its back button disabled, CustomTemplate opens step
        ' three, and any other format leaves the steps unchanged.
        Dim qrOnedit As Integer = myQrOption.QrFormatReport
        If myJob.OnEdit AndAlso (qrOnedit <> ModEnumHelper.OptionFormat.FunctionBlock AndAlso qrOnedit <> ModEnumHelper.OptionFormat.TimeSeries) Then
            Select Case qrOnedit
                Case ModEnumHelper.OptionFormat.ActivSheet,
                    ModEnumHelper.OptionFormat.MultipleBlocks,
                    ModEnumHelper.OptionFormat.MultipleSheets
                    GotoStepTwo()
                    btnBackToStepOne.Enabled = False
                Case ModEnumHelper.OptionFormat.CustomTemplate
                    GotoStepThree()
                    btnBackToStepTwo.Enabled = False
                Case Else
            End Select


        Else
            GotoStepOne()
            btnBackToStepOne.Enabled = True
        End If

        ' Raised to full opacity only after every step above has run.
        Me.Opacity = 1

    End Sub

    ''' <summary>
    ''' Sizes each panel to its inner group plus a small padding of CInt(6 × AlphaResolution) + 1,
    ''' which is 7 at AlphaResolution 1 and 10 at 1.5.
    ''' </summary>
    Private Sub AdjustedLayout()
        Dim smallPadding As Integer = CInt(6 * ModLoad.AlphaResolution) + 1
        FlpUniversGroup.Width = UniversGroup.Width + smallPadding
        FlpUniversGroup.Height = UniversGroup.Height + smallPadding
        FlpItemGroup.Width = ItemGroup.Width + smallPadding
        FlpItemGroup.Height = FlpUniversGroup.Height
        FlpOptionsGroup.Width = OptionsGroup.Width + smallPadding
        FlpOptionsGroup.Height = FlpUniversGroup.Height

        ' All three panels share this point, 4 pixels below the first title link, so they overlay
        ' and only visibility tells them apart.
        Dim LocationFlp As Integer = LinkTitleOne.Location.Y + LinkTitleOne.Height + 4

        FlpUniversGroup.Location = New System.Drawing.Point(8, LocationFlp)
        FlpItemGroup.Location = New System.Drawing.Point(8, (LocationFlp))
        FlpOptionsGroup.Location = New System.Drawing.Point(8, LocationFlp)

        ' Uses the same 41-pixel scaled bottom margin as the Load handler.
        Me.Height = LocationFlp + FlpUniversGroup.Height + CInt(41 * ModLoad.AlphaResolution)

        ' Type columns are scaled only when the list is wider than 340; otherwise they stay at a
        ' fixed 73.
        If AutoCompleteListView.Width > 340 Then
            ColType.Width = CInt(73 * ModLoad.AlphaResolution)
            colUnivType.Width = CInt(73 * ModLoad.AlphaResolution)
        Else
            ColType.Width = 73
            colUnivType.Width = 73
        End If

        ' The scaled 22 is taken off so the name columns and tile width fill what remains beside
        ' the type column and scroll area.
        Dim DeductScroll As Integer = CInt(22 * ModLoad.AlphaResolution)

        'Adjustment according to autoCompleteSize
        colUnivName.Width = UniverseSelection.Width - colUnivType.Width - DeductScroll
        colName.Width = AutoCompleteListView.Width - ColType.Width - DeductScroll
        lstfield.TileSize = New Size(lstfield.Width - DeductScroll, lstfield.TileSize.Height)

    End Sub


    ''' <summary>
    ''' Maps a control name to the control that should come next, forming one cycle per step: step
    ''' one loops back to txtCompanySearch, step two to txtFieldSearch, and step three to
    ''' GenerateQR. The early return matters because Dictionary.Add throws on a duplicate key if
    ''' this runs twice.
    ''' </summary>
    Private Sub LoadMapNextControl()
        If mapNextControl.Count > 0 Then Return
        mapNextControl.Add(UniversGroup.Name, txtCompanySearch)
        mapNextControl.Add(txtCompanySearch.Name, btnSearch)

        mapNextControl.Add(btnSearch.Name, chkExcludeInactive)
        mapNextControl.Add(chkExcludeInactive.Name, linkBrowseList)
        mapNextControl.Add(linkBrowseList.Name, linkBrowseIndexConstituents)

        mapNextControl.Add(linkBrowseIndexConstituents.Name, UniverseSelection)
        mapNextControl.Add(UniverseSelection.Name, btnRemoveAllInstruments)
        mapNextControl.Add(btnRemoveAllInstruments.Name, btnGoToStepTwo)
        mapNextControl.Add(btnGoToStepTwo.Name, txtCompanySearch)

        '' Export on Field Wizard back to Step one but tab stay on Step tow
        mapNextControl.Add(btn_item_8.Name, txtFieldSearch)

        mapNextControl.Add(txtFieldSearch.Name, btnFieldSearch)
        'avoid export field wizard on Step1 if user Press several times on tab
        mapNextControl.Add(btnFieldSearch.Name, lstfield)
        mapNextControl.Add(lstfield.Name, btnAddField)
        mapNextControl.Add(btnAddField.Name, cmbMyTemplate)
        mapNextControl.Add(cmbMyTemplate.Name, txtSaveTemplate)
        mapNextControl.Add(txtSaveTemplate.Name, SaveTemplate)
        mapNextControl.Add(SaveTemplate.Name, btnRemoveAllFields)
        mapNextControl.Add(btnRemoveAllFields.Name, btnRemoveField)
        mapNextControl.Add(btnRemoveField.Name, btnGoToStepThree)
        mapNextControl.Add(btnGoToStepThree.Name, btnBackToStepOne)
        mapNextControl.Add(btnBackToStepOne.Name, txtFieldSearch)

        mapNextControl.Add(GenerateQR.Name, cmbCurrency)
        mapNextControl.Add(cmbCurrency.Name, cmbDataUnit)
        mapNextControl.Add(cmbDataUnit.Name, txtNAValue)
        mapNextControl.Add(txtNAValue.Name, cmbFormat)
        mapNextControl.Add(cmbFormat.Name, cmbOutputLocation)
        mapNextControl.Add(cmbOutputLocation.Name, cmbHeaderContent)
        mapNextControl.Add(cmbHeaderContent.Name, cmbLastY)
        mapNextControl.Add(cmbLastY.Name, CMBMergeEfcode)
        mapNextControl.Add(CMBMergeEfcode.Name, cmbTsComment)
        mapNextControl.Add(cmbTsComment.Name, btnBackToStepTwo)
        mapNextControl.Add(btnBackToStepTwo.Name, GenerateQR)
    End Sub


    ''' <summary>
    ''' The prompt text set here is repeated verbatim wherever the search box is reset after an add.
    ''' </summary>
    Private Sub InitializeControls()
        AutoCompleteListView.Visible = False
        txtCompanySearch.Text = "Enter a Company Name, Code, ISIN or Ticker"
        UniverseSelection.Items.Clear()
    End Sub

    ' Use embedded flags images
    Private Sub FillCurrencyComboBox()
        ' Runs once per form; later calls return because currencies is already set.
        If Not IsNothing(currencies) Then Return

        currencies = New Dictionary(Of String, CurrencyItem)
        currencies = GetListCurrency()

        Dim dtcurrency As New DataTable
        dtcurrency.Columns.Add("flag_col", GetType(Bitmap))
        dtcurrency.Columns.Add("cuur_code_col")
        dtcurrency.Columns.Add("curr_name_col")

        For Each entry As KeyValuePair(Of String, CurrencyItem) In currencies
            ' The "LOC" entry is left out of the combo.
            If entry.Key.EqualsIgnoreCase("LOC") Then Continue For
            dtcurrency.Rows.Add(entry.Value.flagIcon, entry.Key, entry.Value.Name)
        Next

        ' The value is the currency code and the text is its name, and DropDownList stops free
        ' typing so only listed codes can be chosen.
        cmbCurrency.DataSource = dtcurrency
        cmbCurrency.ValueMember = "cuur_code_col"
        cmbCurrency.DisplayMember = "curr_name_col"
        cmbCurrency.DropDownStyle = ComboBoxStyle.DropDownList

    End Sub

    ''' <summary>
    ''' Each entry is an anonymous object with Value and Text, and the active-sheet text shows the
    ''' job's target cell, e.g. "(Cell: B2)".
    ''' </summary>
    Private Sub FillComboOutputLocation()

        Dim outputLocations As New Collection
        outputLocations.Add(New With {.Value = ModEnumHelper.OutputLocation.NewWorkbook,
                            .Text = GetEnumDescription(ModEnumHelper.OutputLocation.NewWorkbook)})

        outputLocations.Add(New With {.Value = ModEnumHelper.OutputLocation.NewWorkSheet,
                            .Text = GetEnumDescription(ModEnumHelper.OutputLocation.NewWorkSheet)})
        outputLocations.Add(New With {.Value = ModEnumHelper.OutputLocation.ActiveWorkSheet,
                            .Text = GetEnumDescription(ModEnumHelper.OutputLocation.ActiveWorkSheet) & " (Cell: " & myJob.Cell & ")"})

        Dim bindingSource As New BindingSource
        bindingSource.DataSource = outputLocations
        Dim b As New Binding("SelectedValue", outputLocations, "Value", True)

        ' Existing bindings are cleared first because a control cannot hold two bindings on the
        ' same SelectedValue property.
        cmbOutputLocation.DataBindings.Clear()
        cmbOutputLocation.DataBindings.Add(b)
        cmbOutputLocation.DataSource = b.DataSource
        cmbOutputLocation.DisplayMember = "Text"
        cmbOutputLocation.ValueMember = "Value"
    End Sub


    ' Remplis le tableau avec les instruments après le search de la companie
    Private Sub FillAutoCompleteListView()
        ' Previous results are dropped before anything else, so a blank search returns with an
        ' empty, stale-free list.
        CompanyItems = Nothing
        AutoCompleteListView.Items.Clear()
        Dim companyName As String = txtCompanySearch.Text
        If String.IsNullOrWhiteSpace(companyName) Then Return
        Try
            CompanyItems = SearchJaltarelInstrument(companyName, False)

            ' With no results, the typed text itself is added to UniverseSelection under its own
            ' key and marked UNKNOWN, and the search box is reset.
            If Not IsNothing(CompanyItems) AndAlso CompanyItems.Count > 0 Then
                For Each insItem As ClsCompany In CompanyItems
                    InsertCompanyInAutoComplete(insItem)
                Next
            Else
                ' Manage query whitout results (unknow companies) 
                UniverseSelection.Items.Add(companyName, "[" + companyName + "]   UNKNOWN !", 0)

                AutoCompleteListView.Visible = False
                txtCompanySearch.Text = "Enter a Company Name, Code, ISIN or Ticker"
                ChangeTitleUniverseSelection()
                Return
            End If

            ' Results can all be filtered out by InsertCompanyInAutoComplete, leaving no rows;
            ' then the list stays hidden and a beep signals it.
            If AutoCompleteListView.Items.Count > 0 Then
                AutoCompleteResize()
                ' Select the first item
                AutoCompleteListView.Items(0).Selected = True

                AutoCompleteListView.Visible = True
                'give focus on the AutoCompleteListView
                AutoCompleteListView.Select()
                AutoCompleteListView.Items(0).Focused = True
                'add automatically the instrument if it's the only one
                If AutoCompleteListView.Items.Count = 1 Then
                    ' A single match is added at once without waiting for the user.
                    AddSelectedInstrument()

                End If
            Else
                AutoCompleteListView.Visible = False
                Beep()
            End If

        Catch ex As Exception
            Log.Error("FillAutoCompleteListView", ex)
        End Try

    End Sub


    ''' <summary>
    ''' insert company 
    ''' </summary>
    ''' <param name="company"></param>
    ''' <remarks></remarks>
    Private Sub InsertCompanyInAutoComplete(ByVal company As ClsCompany)
        ' Rows are keyed by company code, so a repeated code is skipped, and inactive companies
        ' are dropped when chkExcludeInactive is checked or else shown in gray.
        If AutoCompleteListView.Items.ContainsKey(company.Code) Then Return
        If Not company.IsActive AndAlso chkExcludeInactive.Checked Then
            Return
        End If

        Dim insItem As ListViewItem
        Dim imgKey = "myIcon"
        ' The flag image key is built from the country code, with "myIcon" used when the country
        ' is empty.
        If Not String.IsNullOrEmpty(company.Country) Then
            imgKey = "drap_" + company.Country + ".png"
        End If
        ' Code ABC with name Foo gives "[ABC]  Foo".
        Dim title As String = String.Format("[{0}]  {1}", company.Code, company.Name)
        If Not company.IsActive Then
            insItem = AutoCompleteListView.Items.Add(company.Code, title, imgKey)
            insItem.ForeColor = Color.Gray

        Else
            If String.IsNullOrWhiteSpace(company.LantetixFeedName) Then
                insItem = AutoCompleteListView.Items.Add(company.Code, title, imgKey)
            Else
                ' Removing both image lists affects every row already in the list, not just this
                ' one, so they are put back once this row is added.
                Dim smallImages As ImageList = AutoCompleteListView.SmallImageList
                Dim largeImages As ImageList = AutoCompleteListView.LargeImageList
                AutoCompleteListView.SmallImageList = Nothing
                AutoCompleteListView.LargeImageList = Nothing

                insItem = AutoCompleteListView.Items.Add(company.Code,
                    title, "")
                AutoCompleteListView.SmallImageList = smallImages
                AutoCompleteListView.LargeImageList = largeImages
                ' The feed name is added as the first subitem of this row, ahead of the "Company"
                ' and "1" subitems added below.
                insItem.SubItems.AddRange({company.LantetixFeedName})
            End If

        End If
        insItem.SubItems.Add("Company")
        insItem.SubItems.Add(CStr(1))
    End Sub

    ''' <summary>
    ''' Height is 20 per row plus 20, clamped to 100..400: 3 rows give 80, raised to 100; 10 rows
    ''' give 220; 25 rows give 520, cut to 400.
    ''' </summary>
    Private Sub AutoCompleteResize()
        Dim size As Integer

        'DefaultMaxSize = 400 so < 6 items without border
        size = AutoCompleteListView.Items.Count * 20 + 20
        If size < 100 Then
            size = 100
        ElseIf size > 400 Then
            size = 400
        End If
        AutoCompleteListView.Size = New Size(AutoCompleteListView.Size.Width, size)
    End Sub


    ' Sub function for insert selected (click or cr) Instrument into UniverseSelection
    Private Sub AddSelectedInstrument()
        ' Needs a selected row whose key, the company code, is also a key in CompanyItems;
        ' otherwise nothing is added.
        If AutoCompleteListView.SelectedItems.Count = 0 Then Return
        Dim company As ListViewItem = AutoCompleteListView.SelectedItems(0)
        If Not CompanyItems.Contains(company.Name) Then Return
        Cursor = Cursors.WaitCursor
        Dim comp As ClsCompany = CompanyItems.Item(company.Name)

        AddSelectedCompany(comp)
        ' A hand-picked company means the selection no longer matches a saved list, so the list
        ' flag is turned off.
        myQrOption.QRListActivated = False
        Cursor = Cursors.Default
        AutoCompleteListView.Visible = False
        txtCompanySearch.Text = "Enter a Company Name, Code, ISIN or Ticker"
        ChangeTitleUniverseSelection()

        If UniverseSelection.Items.Count > 0 Then
            'Experimental for the moment
            btnGoToStepTwo.Select()
        End If

    End Sub


    ''' <summary>
    ''' Adds the company to the universe selection
    ''' </summary>
    ''' <param name="comp"></param>
    ''' <remarks></remarks>
    Private Sub AddSelectedCompany(ByVal comp As ClsCompany)

        ' Companies are keyed by code, so adding the same code twice has no effect.
        If UniverseSelection.Items.ContainsKey(comp.Code) Then
            Exit Sub
        End If
        Dim LvI As Object = UniverseSelection.Items.Add(comp.Code, comp.Name, "drap_" & comp.Country & ".png")
        LvI.SubItems.AddRange({"Company"})

        RefreshUniverse(comp)

    End Sub

    'Obsolete if universe is shared and if Jaltarel Feed new Company immediately
    Private Sub RefreshUniverse(ByVal comp As ClsCompany)

        Dim RefreshLaunch As New Thread(Sub()
                                        End Sub)
        RefreshLaunch.Start()
    End Sub

    ''' <summary>
    ''' Examples: 1 item gives "My Selection - 1 Company", 3 give "My Selection - 3 Companies", and
    ''' 0 gives "My Selection".
    ''' </summary>
    Private Sub ChangeTitleUniverseSelection()
        lblUniverseSelection.Text = ""
        If UniverseSelection.Items.Count > 0 Then
            lblUniverseSelection.Text = "My Selection - " & CStr(UniverseSelection.Items.Count)
            If UniverseSelection.Items.Count = 1 Then
                lblUniverseSelection.Text &= " Company"
            Else
                lblUniverseSelection.Text &= " Companies"
            End If
        Else
            lblUniverseSelection.Text = "My Selection"
        End If
    End Sub


    ''' <param name="listName">Investorlists name as string (fr_dax30)</param>
    ''' <remarks></remarks>
    Friend Sub AddCompaniesFromMyList(ByVal listName As String)
        ' The counter drives the periodic refresh below; the spinner is shown while constituents
        ' load.
        Dim index As Integer = 0

        gifWait.Visible = True
        Dim investorDtList As Collection = GetMyListsConstituantsNew(listName)
        ' The list counts as the active source only if the selection was empty beforehand, and its
        ' name is then kept as the peer group; adding to an existing selection makes it mixed.
        If UniverseSelection.Items.Count < 1 Then
            Me.myQrOption.QRListActivated = True
            myQrOption.QRListPeerGroup = listName
        Else
            myQrOption.QRListActivated = False
        End If

        For Each company As ClsCompany In investorDtList
            AddCompanyToSelection(UniverseSelection, company, False)
            gifWait.Refresh()
            ' The spinner repaints on every item, but the selection list only at items 0, 250, 500
            ' and so on.
            If index Mod 250 = 0 Then UniverseSelection.Refresh()
            index += 1
        Next
        gifWait.Visible = False
        ChangeTitleUniverseSelection()

    End Sub


    ''' <summary>
    ''' USE from textbox="efOldRef"
    ''' </summary>
    ''' <param name="indexName"></param>
    ''' <remarks></remarks>
    Friend Sub AddIndexConstituents(ByVal indexName As String)
        ' Each row of the two-dimensional result holds the code in column 0, the country in column
        ' 3 and the name in column 4.
        gifWait.Visible = True
        Dim myListArray As Array = GetMyIndexConstituants(indexName)

        For index As Integer = 0 To myListArray.GetLength(0) - 1
            Dim company As New ClsCompany
            company.Code = myListArray(index, 0).ToString
            company.Name = myListArray(index, 4).ToString
            company.Country = myListArray(index, 3).ToString
            AddCompanyToSelection(UniverseSelection, company, False)

            gifWait.Refresh()
            If index Mod 250 = 0 Then UniverseSelection.Refresh()
        Next
        gifWait.Visible = False
        ' Index constituents never count as an active list, whatever the selection held before.
        myQrOption.QRListActivated = False
        ChangeTitleUniverseSelection()
    End Sub


    ''' <summary>
    ''' Does nothing when IsEdithMono is true; otherwise it shows only the universe panel,
    ''' highlights the first title link and records the step.
    ''' </summary>
    Private Sub GotoStepOne()
        If IsEdithMono() Then
            Return
        End If
        FlpUniversGroup.Visible = True
        FlpItemGroup.Visible = False
        FlpOptionsGroup.Visible = False
        lblWarningNoComp.Visible = False
        Me.Size = New Size(FlpUniversGroup.Width + PADDING_SIZE, Me.Height)
        LinkTitleOne.LinkColor = Color.White
        LinkTitleTwo.LinkColor = Color.LightGray
        LinkTitleThree.LinkColor = Color.LightGray
        UniversGroup.Select()
        _wizardStep = ModEnumHelper.WizardStep.One

    End Sub

    Private Sub GotoStepTwo()
        If IsEdithMono() Then
            Return
        End If

        ' Step two needs at least one company; otherwise a warning is shown and the wizard stays
        ' on its current panel.
        If UniverseSelection.Items.Count = 0 Then
            lblWarningNoComp.Visible = True
        Else
            lblWarningNoItems.Visible = False
            FlpUniversGroup.Visible = False
            FlpItemGroup.Visible = True
            FlpOptionsGroup.Visible = False

            Me.Size = New Size(FlpItemGroup.Width + PADDING_SIZE, Me.Height)
            LinkTitleOne.LinkColor = Color.LightGray
            LinkTitleTwo.LinkColor = Color.White
            LinkTitleThree.LinkColor = Color.LightGray
            ItemGroup.Select()
            _wizardStep = ModEnumHelper.WizardStep.Two
        End If

    End Sub

    Private Sub GotoStepThree()
        ' Outside IsEdithMono, step three needs both a non-empty universe and at least one chosen
        ' item, and shows the matching warning when either is missing; in IsEdithMono mode both
        ' checks are skipped.
        If Not IsEdithMono() AndAlso UniverseSelection.Items.Count = 0 Then
            lblWarningNoComp.Visible = True
        Else
            If IsEdithMono() OrElse ItemsSelection.Items.Count > 0 Then
                lblWarningNoItems.Visible = False
            Else
                lblWarningNoItems.Visible = True
                Return
            End If
            FlpUniversGroup.Visible = False
            FlpItemGroup.Visible = False
            FlpOptionsGroup.Visible = True
            Me.Size = New Size(FlpOptionsGroup.Width + PADDING_SIZE, Me.Height)
            LinkTitleOne.LinkColor = Color.LightGray
            LinkTitleTwo.LinkColor = Color.LightGray
            LinkTitleThree.LinkColor = Color.White
            GenerateQR.Select()
            _wizardStep = ModEnumHelper.WizardStep.Three
        End If

    End Sub

End Class
