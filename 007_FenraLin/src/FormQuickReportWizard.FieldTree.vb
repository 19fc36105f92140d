' Drives the keyboard handling, list filling and field-browser tree for a three-step report wizard
' form. Key presses go to WizardKeyDown, which sends them to the handler for the current step;
' those handlers move focus, run searches, change step or cancel the dialog. The field tree is
' built once from an XML resource by FillTree, AddNodeToTree and FoundKey, and each node keeps an
' id in its Tag. Selecting a node passes that id to FillInList, which filters the dictionary
' collections by category prefix. The free-text search goes instead through FilterListBySource,
' which can sort the results.
Imports System.ComponentModel
Imports System.IO
Imports System.Resources
Imports System.Xml
Imports Lantetix.Excel.Common
Imports Lantetix.Excel.Common.Utils

Partial Public Class FormQuickReportWizard
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Shared logger; FilterListBySource uses it to record failures it catches, so the form stays
    ''' usable.
    ''' </summary>
    Private Shared ReadOnly Log As log4net.ILog

    Private Sub lblTitre1_Click(sender As Object, e As EventArgs)
        GotoStepOne()
    End Sub

    Private Sub lblTitre2_Click(sender As Object, e As EventArgs)
        GotoStepTwo()
    End Sub

    Private Sub lblTitre3_Click(sender As Object, e As EventArgs)
        GotoStepThree()
    End Sub

    Private Sub CleanSelectedCompanies()
        UniverseSelection.Items.Clear()
        ChangeTitleUniverseSelection()
    End Sub

    Private Sub ButtonSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        FillAutoCompleteListView()
    End Sub


    ''' <summary>
    ''' The prompt text acts as a placeholder: it is cleared on focus only when the box still holds
    ''' exactly that prompt, so typed text is kept.
    ''' </summary>
    Private Sub CompNameSearch_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCompanySearch.GotFocus
        If txtCompanySearch.Text = "Enter a Company Name, Code, ISIN or Ticker" Then
            txtCompanySearch.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Puts the prompt back only when the box is empty or whitespace on leaving, so it pairs with
    ''' the GotFocus handler above.
    ''' </summary>
    Private Sub CompNameSearch_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCompanySearch.LostFocus
        If String.IsNullOrWhiteSpace(txtCompanySearch.Text) Then
            txtCompanySearch.Text = "Enter a Company Name, Code, ISIN or Ticker"
        End If
    End Sub

    Private Sub AutoCompleteListView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AutoCompleteListView.DoubleClick
        AddSelectedInstrument()
    End Sub

    Private Sub ButtonRemoveAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveAllInstruments.Click
        CleanSelectedCompanies()
    End Sub


    ''' <summary>
    ''' The tooltip is built on demand for the item under the cursor, looked up by the item's Name
    ''' key; any exception leaves the tooltip as it was.
    ''' </summary>
    Private Sub CompanyListView_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UniverseSelection.MouseMove
        UniverseSelection.ShowItemToolTips = True
        Try
            Dim myItem As ListViewItem = UniverseSelection.GetItemAt(e.X, e.Y)
            If Not IsNothing(myItem) Then
                myItem.ToolTipText = CompanyGetDetails(myItem.Name)
            End If
        Catch ex As Exception

        End Try
    End Sub


    Private Sub linkBrowseList_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkBrowseList.LinkClicked
        ShowBrowseList()
    End Sub

    Private Sub ShowBrowseList()
        TestShowDialogOk()
        ' The callback and list type must be set before ShowDialog, because the modal browse form
        ' runs until closed and adds companies through this delegate.
        FormBrowseLists.AddCompaniesFromList = AddressOf AddCompaniesFromMyList
        FormBrowseLists.TypeOfList = FormBrowseLists.TypeList.MyLists
        FormBrowseLists.ShowDialog(Me)
    End Sub

    Private Sub linkBrowseIndex_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkBrowseIndexConstituents.LinkClicked
        TestShowDialogOk()
        ' Same dialog as ShowBrowseList but with index constituents, so the picked list goes
        ' through AddIndexConstituents instead.
        FormBrowseLists.AddCompaniesFromList = AddressOf AddIndexConstituents
        FormBrowseLists.TypeOfList = FormBrowseLists.TypeList.IndexConstituents
        FormBrowseLists.ShowDialog(Me)
    End Sub

    Private Sub WizardKeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Only the handler for the current step sees the key, so the same shortcut (for example
        ' Alt+N) can mean a different action on each step.
        Select Case _wizardStep
            Case ModEnumHelper.WizardStep.One : StepOneKeyDown(sender, e)
            Case ModEnumHelper.WizardStep.Two : StepTwoKeyDown(sender, e)
            Case ModEnumHelper.WizardStep.Three : StepThreeKeyDown(sender, e)
        End Select
    End Sub

    Private Sub StepOneKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            If Me.ActiveControl.Equals(txtCompanySearch) Then
                CompanyNameSearch_KeyEnter()
                Exit Sub
            ElseIf Me.ActiveControl.Equals(AutoCompleteListView) Then
                AddSelectedInstrument()
            End If
        ElseIf e.KeyCode = Keys.Tab Then
            NextControl()
        ElseIf e.KeyCode = Keys.Escape Then
            ' Escape works in two stages: if the suggestion list is open it is only emptied and
            ' hidden; a second Escape sets DialogResult to Cancel, which closes the modal form.
            If AutoCompleteListView.Visible = True Then
                AutoCompleteListView.Items.Clear()
                AutoCompleteListView.Visible = False
                Exit Sub
            End If
            Me.DialogResult = DialogResult.Cancel
            Exit Sub
        ElseIf e.Modifiers = Keys.Alt Then
            If e.KeyCode = Keys.S Then
                ' Alt shortcuts: S focuses the search box, N goes to step two, L opens the list
                ' browser, X toggles the inactive-company filter, R clears the selection.
                txtCompanySearch.Select()
                Exit Sub
            ElseIf e.KeyCode = Keys.N Then
                GotoStepTwo()
                Exit Sub
            ElseIf e.KeyCode = Keys.L Then
                ShowBrowseList()
            ElseIf e.KeyCode = Keys.X Then
                chkExcludeInactive.Checked = Not chkExcludeInactive.Checked
                Exit Sub
            ElseIf e.KeyCode = Keys.R Then
                CleanSelectedCompanies()
                Exit Sub
            End If
        End If
    End Sub

    Private Sub StepTwoKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            ' Enter on the item group itself does nothing; in the field search box it runs the
            ' unsorted search.
            If Me.ActiveControl.Equals(ItemGroup) Then
                Exit Sub
            ElseIf Me.ActiveControl.Equals(txtFieldSearch) Then
                FilterListBySource()
                Exit Sub
            End If
        ElseIf e.KeyCode = Keys.Tab Then
            NextControl()
        ElseIf e.KeyCode = Keys.Escape Then
            ' Escape from an inner control first returns focus to the item group; only Escape
            ' while the group has focus cancels the wizard.
            If Me.ActiveControl.Equals(ItemGroup) Then
                Me.DialogResult = DialogResult.Cancel
                Exit Sub
            Else
                ItemGroup.Select()
                Exit Sub
            End If
        ElseIf e.Modifiers = Keys.Alt Then
            If e.KeyCode = Keys.N Then
                GotoStepThree()
                Exit Sub
            ElseIf e.KeyCode = Keys.P Then
                GotoStepOne()
                Exit Sub
            End If
        End If
    End Sub

    Private Sub StepThreeKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            ' On step three Enter always generates the report, whatever control has focus, after
            ' moving focus to the generate button.
            GenerateQR.Select()
            GenerateQuickReport()
            Exit Sub
        ElseIf e.KeyCode = Keys.Tab Then
            NextControl()
            Exit Sub
        ElseIf e.KeyCode = Keys.Escape Then
            ' Cancel is set only when the options group already has focus; otherwise this Escape
            ' just moves focus to the group.
            If Me.ActiveControl.Equals(OptionsGroup) Then Me.DialogResult = DialogResult.Cancel
            OptionsGroup.Select()
            Exit Sub
        ElseIf e.Modifiers = Keys.Alt Then
            If e.KeyCode = Keys.P Then
                GotoStepTwo()
                Exit Sub
            ElseIf e.KeyCode = Keys.G Then
                GenerateQuickReport()
                Exit Sub
            End If
        End If
    End Sub

    Private Sub CompanyNameSearch_KeyEnter()
        ' The focus handlers are detached while the search runs, so focus changes it causes do not
        ' put the placeholder in or take it out; they are attached again afterwards.
        RemoveHandler txtCompanySearch.GotFocus, AddressOf CompNameSearch_GotFocus
        RemoveHandler txtCompanySearch.LostFocus, AddressOf CompNameSearch_LostFocus
        FillAutoCompleteListView()
        AddHandler txtCompanySearch.LostFocus, AddressOf CompNameSearch_LostFocus
        AddHandler txtCompanySearch.GotFocus, AddressOf CompNameSearch_GotFocus
    End Sub

    Private Sub NextControl()
        Dim control As Control
        ' mapNextControl, keyed by control Name, overrides tab order for chosen controls; others
        ' fall back to SelectNextControl going forward over tab stops, into nested controls, with
        ' wrapping.
        If mapNextControl.ContainsKey(Me.ActiveControl.Name) Then
            control = mapNextControl.Item(Me.ActiveControl.Name)
            control.Select()
        Else
            Me.SelectNextControl(Me.ActiveControl, True, True, True, True)
        End If
    End Sub

    Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
        ' Returning False for Tab skips the base dialog-key handling, which would otherwise move
        ' focus; Tab movement is then left to NextControl through the step key handlers.
        If keyData = Keys.Tab Then
            Return False 'Return True if you want to avoid control leaving
        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function

    ' remplissage de la combo box titre du tableau
    Private Sub FillComboTableLabel()
        ' Existing bindings are cleared first because a second binding on the same property of a
        ' control throws.
        cmbHeaderContent.DataBindings.Clear()
        Dim myBind As Binding = ModEnumHelper.GetBinding(Of TableHeader)()
        cmbHeaderContent.DataBindings.Add(myBind)
        cmbHeaderContent.DataSource = myBind.DataSource
        cmbHeaderContent.DisplayMember = "Text"
        cmbHeaderContent.ValueMember = "Value"
    End Sub

    ' remplissage de la combo box comment display cell comment
    Private Sub FillComboCellComment()
        Dim oCol As New Collection()
        ' Each entry is an anonymous Value/Text pair; the Binding ties the combo's SelectedValue
        ' to the Boolean Value member, and DisplayMember shows Text.
        oCol.Add(New With {.Value = True, .Text = "Display cell comment with corresponding date"})
        oCol.Add(New With {.Value = False, .Text = "No cell comment"})
        Dim sourceBindingSource = New BindingSource()
        sourceBindingSource.DataSource = oCol
        Dim myBind As New Binding("SelectedValue", oCol, "Value", True)
        cmbTsComment.DataBindings.Clear()
        cmbTsComment.DataBindings.Add(myBind)
        ' remplissage de la combo box avec une collection de valuPair
        cmbTsComment.DataSource = myBind.DataSource
        cmbTsComment.DisplayMember = "Text"
        cmbTsComment.ValueMember = "Value"
    End Sub

    Private Sub FillComboMergeEfcode()
        CMBMergeEfcode.Items.Clear()
        CMBMergeEfcode.Items.Add("Display new code and remove company data")
        CMBMergeEfcode.Items.Add("Display previous code and company data")
        CMBMergeEfcode.Items.Add("Display new code and company data")
    End Sub

    Private Sub FillLastYPivot()
        cmbLastY.Items.Clear()
        cmbLastY.Items.Add("Default - Best Field")
        cmbLastY.Items.Add("WVB")
        cmbLastY.Items.Add("MorningStar")
        cmbLastY.Items.Add("S&P")
        cmbLastY.Items.Add("Lantetix Analytics")
    End Sub

    Private Sub UniverseSelection_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UniverseSelection.KeyDown
        If e.Modifiers = Keys.Control AndAlso e.KeyCode = Keys.A Then
            Dim i As Integer
            ' Ctrl+A marks every entry in the universe list as selected.
            For i = 0 To UniverseSelection.Items.Count - 1
                UniverseSelection.Items.Item(i).Selected = True
            Next
        ElseIf e.KeyCode = Keys.Delete Or e.KeyCode = Keys.Back Then
            Dim i As Integer
            ' The count is read once at loop start and each pass removes the current first
            ' selected item, because the selection shrinks as items go; with three selected, three
            ' passes each remove SelectedItems(0).
            For i = 0 To UniverseSelection.SelectedItems.Count - 1
                UniverseSelection.Items.Remove(UniverseSelection.SelectedItems.Item(0))
            Next
            ' Any manual removal turns off the list-activated flag and refreshes the title count.
            myQrOption.QRListActivated = False
            ChangeTitleUniverseSelection()
        End If
    End Sub

    Private Sub Init()
        ' annual /interim
        MyPeriod.InitAnnualInterim = False
        ' Resets the period state so the annual/interim, estimates and time-series sections start
        ' unset.
        MyPeriod.CheckedAnnual = False
        MyPeriod.CheckedInterim = False
        ' estimates - changed 18 08 2009
        MyPeriod.InitEstimates = False
        MyPeriod.SelectedEstimates = False
        ' timeservie
        MyPeriod.InitTS = False
    End Sub

    Private Sub createLstSelectField()
        ItemsSelection.View = System.Windows.Forms.View.Details
        ItemsSelection.LabelEdit = False
        ItemsSelection.AllowColumnReorder = False
        ItemsSelection.CheckBoxes = False
        ItemsSelection.FullRowSelect = True
        ItemsSelection.GridLines = False
    End Sub

    Private Sub updateTreeView()
        ' The tree is rebuilt from scratch each time from the embedded XML text, read through a
        ' StringReader.
        TreeView.Nodes.Clear()

        ' Lance le chargement du fichier XML dans l'objet XMLDocument 
        Dim MyXml As New XmlDocument
        MyXml.Load(New StringReader(My.Resources.FieldWizard))
        ' Affiche toutes les données récursivement 
        FillTree(MyXml.DocumentElement, TreeView.Nodes)
    End Sub


    Private Sub FillTree(ByVal node As XmlNode, ByVal parentnode As TreeNodeCollection)
        Dim ItemArray As Array = New String() {}
        Dim NewParentNode As TreeNodeCollection = Nothing
        Dim cn As XmlNode

        ' Text and CDATA nodes never become tree nodes; their text is read as the label of their
        ' parent element in CreateTreeNodeFromXmlNode.
        If node Is Nothing Or node.NodeType = XmlNodeType.Text Or node.NodeType = XmlNodeType.CDATA Then Return
        Try
            ' The product attribute lists permission codes joined by underscores. If it is
            ' missing, or the node has no attributes, the exception is swallowed and ItemArray
            ' stays empty, so the node is not added.
            ItemArray = Split(node.Attributes.GetNamedItem("product").Value, "_")
        Catch ex As Exception

        End Try

        For Each ItemKey In ItemArray
            ' A node is shown only when one of its codes matches EfPermission ignoring case, and
            ' its id passes the exclusion for the current profile switch.
            If UCase(ItemKey) = UCase(EfPermission) Then
                If (ModInit.UserProfile.GetSwitchRtoF()) Then
                    ' When the switch is on, ids containing SREUTERS are skipped; when off, the
                    ' listed SFACTSET ids and prefixes are skipped instead. Exit For without
                    ' adding leaves NewParentNode as Nothing.
                    If (UCase(node.Attributes.GetNamedItem("id").Value).Contains("SREUTERS")) Then
                        Exit For
                    End If
                Else
                    If (UCase(node.Attributes.GetNamedItem("id").Value).Equals("SFACTSETPR") _
                                        Or UCase(node.Attributes.GetNamedItem("id").Value).Equals("SFACTSETFH") _
                                        Or UCase(node.Attributes.GetNamedItem("id").Value).Equals("SFACTSETFST") _
                                        Or UCase(node.Attributes.GetNamedItem("id").Value).Contains("SFACTSETIS") _
                                        Or UCase(node.Attributes.GetNamedItem("id").Value).Contains("SFACTSETBSA") _
                                        Or UCase(node.Attributes.GetNamedItem("id").Value).Contains("SFACTSETBSL") _
                                        Or UCase(node.Attributes.GetNamedItem("id").Value).Contains("SFACTSETCF")) Then
                        Exit For
                    End If
                End If

                NewParentNode = AddNodeToTree(node, parentnode)
                Exit For
            End If
        Next
        For Each cn In node.ChildNodes
            ' Children of a skipped node get a Nothing parent collection; AddNodeToTree then
            ' builds their nodes without attaching them, so the whole branch under a skipped node
            ' stays out of the visible tree.
            FillTree(cn, NewParentNode)
        Next
    End Sub

    Private Function AddNodeToTree(ByVal node As XmlNode, ByVal parentnode As TreeNodeCollection) As TreeNodeCollection
        Dim nn As TreeNode

        ' The node label comes from the element's text and the Tag from its id attribute; the
        ' returned Nodes collection becomes the parent for the recursion into children.
        nn = CreateTreeNodeFromXmlNode(node, FoundKey(node))

        If Not nn Is Nothing Then
            If Not parentnode Is Nothing Then
                parentnode.Add(nn)
            End If
            AddNodeToTree = nn.Nodes
        Else
            Return parentnode
        End If
    End Function

    ' Create node object for xml node
    Private Function CreateTreeNodeFromXmlNode(ByVal node As XmlNode, ByVal key As String) As TreeNode
        Dim returnvalue As New TreeNode

        ' Value is non-Nothing only when the first child is text-like, so an element whose first
        ' child is another element gets a blank node with no Tag.
        If node.HasChildNodes AndAlso (Not node.FirstChild.Value Is Nothing) Then
            returnvalue = New TreeNode(node.FirstChild.Value.Trim)
            returnvalue.Tag = key
        End If

        Return returnvalue
    End Function

    Private Function FoundKey(ByVal node As XmlNode) As String
        Dim att As XmlAttribute
        Dim dir, produit As String

        ' Returns the raw id attribute, for example SABC, which later serves as the filter key; an
        ' element without id makes att Nothing and the Value read throws.
        att = CType(node.Attributes.GetNamedItem("id"), XmlAttribute)
        produit = att.Value
        dir = produit
        Return dir
    End Function


    Private Sub TreeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView.AfterSelect
        ' CheckTreeview suppresses the list reload while the tree selection is changed from code.
        If (CheckTreeview) Then Return
        lstfield.Items.Clear()
        Dim FamilyKey As String = TreeView.SelectedNode.Tag
        Dim FamilyKeyName As String = TreeView.SelectedNode.Text
        FillInList(FamilyKey, FamilyKeyName)
        Label13.Text = "Search Results (" & lstfield.Items.Count & " items)"
    End Sub

    Private Sub FillInList(ByVal key As String, ByVal KeyName As String)
        Dim Keywords As String
        Dim DicoField As ClsDicoItem
        Dim ImageName As String
        Dim MyMostPop As Boolean = False

        Dim myFullCategs As String
        ' A node whose label is exactly MP switches the source to the most-popular collection;
        ' every other node filters the full dictionary.
        If KeyName.Equals("MP") Then
            MyMostPop = True
        End If
        Dim products As Collection = ModDicoManagement.EfDictionaryCol

        If MyMostPop Then
            products = ModDicoManagement.EfMostPopularCol
        End If

        If IsNothing(products) Then Return
        Me.Cursor = Cursors.WaitCursor

        For Each DicoField In products

            Dim TrouveKeyWord As Boolean = False
            Dim ArrayKeyword As Object = Nothing

            ' exclusion des ZZZ field
            If (Not ModInit.UserProfile.IsZZZView) Then
                If DicoField.Category = "ZZZ" Then
                    Continue For
                End If
            End If

            myFullCategs = DicoField.CategWizard
            ' Ids starting with S and longer than two characters are source-qualified: the S is
            ' dropped and the provider is glued onto the categories. For example key SIN, provider
            ' IN and categories ABC DEF give keyword IN and tokens INABC and DEF.
            If (UCase(Mid(key, 1, 1)) = "S" And Len(key) > 2) Then
                Keywords = Mid(key, 2)
                myFullCategs = DicoField.SourceProvider & DicoField.CategWizard
            Else
                Keywords = key
            End If

            ArrayKeyword = Split(myFullCategs, " ")

            For Each ItemKey In ArrayKeyword
                'exclusion des ZZZ field
                If (Not ModInit.UserProfile.IsZZZView) Then
                    If DicoField.Category = "ZZZ" Then
                        Continue For
                    End If
                End If

                ' Matching is a prefix test in either direction, comparing only the length of the
                ' shorter string. Keyword FIN matches token FINRAT, and keyword FINRAT also
                ' matches token FIN.
                If Len(Keywords) < Len(ItemKey) Then
                    If UCase(Keywords) = Microsoft.VisualBasic.Left(UCase(ItemKey), Len(Keywords)) Then
                        TrouveKeyWord = True
                        Exit For
                    End If
                Else
                    If UCase(ItemKey) = Microsoft.VisualBasic.Left(UCase(Keywords), Len(ItemKey)) Then
                        TrouveKeyWord = True
                        Exit For
                    End If
                End If
            Next

            ' si le field n'est pas dans la categorie
            If (TrouveKeyWord = False) Then Continue For
            ImageName = "Field"

            ' Time-series fields (IsYearDependent 4) get the TS icon whatever their provider;
            ' otherwise the icon depends on the provider code, with Field as the default key.
            If (DicoField.IsYearDependent = 4) Then
                ImageName = "TS"
            ElseIf UCase(DicoField.SourceProvider) = "WVB" Then
                ImageName = "FieldW"
            ElseIf UCase(DicoField.SourceProvider) = "REUTERS" Or UCase(DicoField.SourceProvider) = "FACTSET" Or UCase(DicoField.SourceProvider) = "MORNINGSTAR" Then
                ImageName = "FieldM"
            ElseIf UCase(DicoField.SourceProvider) = "IN" Then
                ImageName = "FieldI"
            ElseIf UCase(DicoField.SourceProvider) = "S&P" Then
                ImageName = "FieldS"
            End If

            Try
                ' The list is keyed by FieldId, so a field found twice is listed once.
                If Not lstfield.Items.ContainsKey(DicoField.FieldId) Then
                    lstfield.Items.Add(DicoField.FieldId, DicoField.NameLabel, ImageName)
                End If

                ' Every 75 added items the form repaints and pumps messages, so a long fill stays
                ' responsive.
                If lstfield.Items.Count Mod 75 = 0 Then
                    Me.Refresh()
                    Application.DoEvents()
                End If
            Catch ex As Exception
            End Try
        Next

        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Maps the dictionary's period codes to labels. IsYearDependent 1 with InterimFlag 0 gives
    ''' Historic Annual, and with flag 1 or 3 gives Historic Annual and Interim; pairs not listed,
    ''' such as 1 with flag 2, return an empty string.
    ''' </summary>
    Public Function GetPeriod(ByVal InterimFlag As Integer, ByVal IsYearDependent As Integer) As String
        Dim period As String = ""

        If IsYearDependent = 0 Then
            period = "Current"
        ElseIf IsYearDependent = 1 And InterimFlag = 0 Then
            period = "Historic Annual"
        ElseIf IsYearDependent = 1 And (InterimFlag = 1 Or InterimFlag = 3) Then
            period = "Historic Annual and Interim"
        ElseIf IsYearDependent = 2 Then
            period = "Estimates"
        ElseIf IsYearDependent = 3 Then
            period = "Estimates or Historic"
        ElseIf IsYearDependent = 4 Then
            period = "Historical at Date (Time Series)"
        ElseIf IsYearDependent = 5 Then
            period = "Current/Forward"
        ElseIf IsYearDependent = 6 Then
            period = "Current/Last-Annual"
        ElseIf IsYearDependent = 7 Then
            period = "Current/LTM"
        End If
        Return period

    End Function


    Public Function GetSource(ByVal Sourceprovider As String) As String
        Select Case UCase(Sourceprovider)
            ' Provider codes compare in upper case; two codes share one display label, and unknown
            ' codes return an empty string.
            Case "IN"
                Return "Lantetix Analytics"
            Case "S&P"
                ' The doubled ampersand shows as a single literal ampersand in controls that treat
                ' & as a mnemonic prefix.
                Return "S&&P"
            Case "MORNINGSTAR", "FACTSET"
                Return "MorningStar"
            Case "WVB"
                Return "Wvb"
            Case Else
                Return ""
        End Select

    End Function

    Public Function GetFamily(ByVal Family As String) As String
        ' The abbreviations are replaced in order, every occurrence each time, so IND BAN becomes
        ' Industrial Bank.
        Family = Replace(Family, "IND", "Industrial")
        Family = Replace(Family, "BAN", "Bank")
        Family = Replace(Family, "INS", "Insurance")
        Family = Replace(Family, "FIN", "Financial")

        Return Family
    End Function

    Private Sub AddImageToList()
        Dim imgIn, imgFIn, imgW As Image
        Dim imgMs As Image
        Dim imgSan As Image
        Dim imgIcon As Image


        imgIn = BitmapExtension.getResourcesImage("FieldI")
        imgFIn = BitmapExtension.getResourcesImage("FieldF")
        imgW = BitmapExtension.getResourcesImage("FieldW")
        imgMs = BitmapExtension.getResourcesImage("FieldM")
        imgSan = BitmapExtension.getResourcesImage("FieldS")
        Dim imgTs As Image = BitmapExtension.getResourcesImage("TS")
        imgIcon = BitmapExtension.getResourcesImage("NEW_ICONE_32_I")

        ' These keys must match the image names chosen in FillInList for the list icons to show.
        ImageListField.Images.Add("FieldI", imgIn)
        ImageListField.Images.Add("FieldW", imgW)
        ImageListField.Images.Add("FieldF", imgFIn)
        ImageListField.Images.Add("FieldM", imgMs)
        ImageListField.Images.Add("FieldS", imgSan)
        ImageListField.Images.Add("TS", imgTs)
        ImageListField.Images.Add("myIcon", imgIcon)

    End Sub

    Private Sub FillInLegend()
        ' The reported-data legend entry and its checkbox are shown only to premium profiles; all
        ' source filters start checked.
        If (ModInit.UserProfile.IsPremium) Then
            PictBWReported.Visible = True
            ChkWVBReported.Visible = True
        Else
            ChkWVBReported.Visible = False
            PictBWReported.Visible = False
        End If
        ChkJaltarel.Checked = True
        ChkWvb.Checked = True
        ChkMorningStar.Checked = True
        ChkSandP.Checked = True
        ChkTS.Checked = True
    End Sub

    Private Sub FieldSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFieldSearch.Click
        ' The button search sorts results, while Enter in the search box calls FilterListBySource
        ' without sorting.
        FilterListBySource(True)
    End Sub

    Private Sub FilterListBySource(Optional ByVal sort As Boolean = False)
        If txtFieldSearch.Text.IsEmpty Then Return

        Me.Cursor = Cursors.WaitCursor

        Try

            If (lstfield.Items.Count > 0) Then
                Try
                    lstfield.Items.Clear()
                Catch ex As Exception
                    Log.Error("lstfield.Items.Clear()", ex)
                End Try

            End If
            Dim oList = KeywordSearch(txtFieldSearch.Text)
            ' Sorting by label length puts shorter, closer names first: a label of length 5 comes
            ' before one of length 9.
            If sort Then oList = oList.OrderBy(Function(item) item.NameLabel.Length).ToList()
            ' Results are limited to the categories of the current tab (myCateg) before
            ' RefreshListField fills the list.
            Dim collCategs As Collection = getallCategByOnglet(myCateg)
            RefreshListField(oList, collCategs)
        Catch ex As Exception
            Log.Error("FilterListBySource", ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
        Me.Refresh()
    End Sub

End Class
