' Lets the user browse a field dictionary, pick fields and assign each a period, through a
' category tree, a keyword search and provider checkboxes. Load builds the tree from an XML file,
' showing only nodes whose product list holds the user's permission code. A tree selection fills
' lstfield through FillInList, and a search fills it through FilterListBySource. Each lstfield
' item carries an underscore-joined Tag of seven parts (id, name, family, provider, comment,
' wizard category, period label), which GetDetails and the period logic read back by position.
' AddFromFieldList copies items into lstSelectField and asks period dialogs, with MyPeriod
' remembering answers so later fields can reuse them. RefreshCountCol checks the total output
' columns against the sheet limit.
Imports System.ComponentModel
Imports System.Threading
Imports Lantetix.Excel.Common
Imports System.Xml
Imports Newtonsoft.Json
Imports System.Web
Imports System.IO
Public Class FormFieldWizard

    ''' <summary>
    ''' Guards FormFieldWizard_Activated so that its work runs only on the first activation, not
    ''' each time the form regains focus.
    ''' </summary>
    Public InitCompleted As Boolean
    Const FieldWizardXML As String = "FieldWizard.xml"
    Const AliasXML As String = "EfAlias.xml"
    Const PoidsXML As String = "EfPoids.xml"
    ''' <summary>
    ''' Period choices shared by every field added in this session. The Init* flags record whether a
    ''' dialog has already been answered, so only the first field of a kind prompts and the rest
    ''' reuse the stored strings and keys.
    ''' </summary>
    Public MyPeriod As FormYearAndPeriod.PERIOD_STRUCT
    ''' <summary>
    ''' Must be assigned before Load. RefreshCountCol reads ExcelVersion and Col outside its Try,
    ''' and the Closing handler calls OutputCancel on it.
    ''' </summary>
    Public myJob As ClsJob
    ''' <summary>
    ''' When True, TreeView_AfterSelect returns at once, so a change of tree selection leaves
    ''' lstfield as it is.
    ''' </summary>
    Public CheckTreeview As Boolean
    ''' <summary>
    ''' Category captions that GetCategory puts into the item tooltips.
    ''' </summary>
    Const ProfileLabel As String = "Profile : company description,ID and sector codes"
    Const HeaderLabel As String = "Labels : currency,year end and report type"
    Const AnalyticsLabel As String = "Market Multiples, Analytics and Ratios"
    Const StandardisedLabel As String = "Fundamentals Standardised"
    ''' <summary>
    ''' Two-letter code matched case-insensitively against the tree XML "product" attribute. The
    ''' profile checks run in a fixed order and the first one that holds wins; if none holds, the
    ''' code stays empty.
    ''' </summary>
    Public EfPermission As String = ""

    ''' <summary>
    ''' Runs Init once more after Load and turns on dropping for both lists, then stops the progress
    ''' display.
    ''' </summary>
    Private Sub FormFieldWizard_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        If InitCompleted Then
            Exit Sub
        End If
        Init()
        InitCompleted = True
        Me.Activate()
        Try
            Me.lstSelectField.AllowDrop = True
            Me.lstfield.AllowDrop = True
        Catch ex As Exception

        End Try
        StopProgressBar(Nothing)
    End Sub

    Private Sub FieldWizard_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' All three XML files are read from the same wizard folder that AppFolder.getFolder
        ' returns.
        Dim FieldWizardXMLPath As String = IO.Path.Combine(Business.AppFolder.getFolder(Business.AppFolder.folderTags._WIZ), FieldWizardXML)
        Dim AliasXMLPath As String = IO.Path.Combine(Business.AppFolder.getFolder(Business.AppFolder.folderTags._WIZ), AliasXML)
        Dim PoidsXMLPath As String = IO.Path.Combine(Business.AppFolder.getFolder(Business.AppFolder.folderTags._WIZ), PoidsXML)
        OnOpenWindows(Me, myJob, True)
        ' The permission code has to be set before updateTreeView, because FillTree drops every
        ' node whose product list lacks it.
        If UserProfile.IsPremium Then
            EfPermission = "PR"
        ElseIf UserProfile.IsAdvisor Then
            EfPermission = "AD"
        ElseIf UserProfile.IsAnalyst Then
            EfPermission = "AN"
        ElseIf UserProfile.IsInvestorPlus Then
            EfPermission = "IN"
        End If
        ' Each XML load failure is rethrown as a ClsSydatixException naming the file. The inner
        ' exception is not passed on.
        Try
            updateTreeView(FieldWizardXMLPath)
        Catch ex As Exception
            Throw New ClsSydatixException(True, "LOAD FIELDWIZARD.XML FAILED")
        End Try

        Try
            ReadAliasXML()
        Catch ex As Exception
            Throw New ClsSydatixException(True, "LOAD EFALIAS.XML FAILED")
        End Try

        Try
            ReadPoidsXML()
        Catch ex As Exception
            Throw New ClsSydatixException(True, "LOAD EFPOIDS.XML FAILED")
        End Try


        ' Image 0 marks unselected tree nodes and image 1 marks the selected node.
        TreeView.ImageIndex = 0
        TreeView.SelectedImageIndex = 1
        FillInLegend()
        AddImageToList()
        ' Builds the four lstSelectField columns. It must run before any item gets subitems, and
        ' it runs only here, since a second call would append duplicate columns.
        createLstSelectField()
        Init()
        ' Assumes the filtered tree has at least one root node with a child. If permission
        ' filtering leaves it empty, Nodes(0) or FirstNode.Expand throws.
        TreeView.Nodes(0).Expand()
        TreeView.Nodes(0).ImageIndex = 1
        TreeView.Nodes(0).FirstNode.Expand()
        Me.txtsearch.Focus()
        Me.txtsearch.Select()
        ' This is a shared static property, so it turns off the cross-thread access checks for
        ' every form in the process, not just this one.
        System.Windows.Forms.Form.CheckForIllegalCrossThreadCalls = False

        RefreshCountCol()
        GetEfDictionaryCol()

        ' The reported-variant checkbox and its legend picture are shown only to premium profiles.
        ' Other profiles can't turn on the ByMST filter.
        If UserProfile.IsPremium Then
            PictBWReported.Visible = True
            ChkWVBReported.Visible = True
        Else
            ChkWVBReported.Visible = False
            PictBWReported.Visible = False
        End If
        ' If the value changes, this raises ChkSelectAll_CheckedChanged, which sets each provider
        ' box and so triggers FilterListBySource several times. Those calls do nothing while the
        ' search text is empty.
        ChkSelectAll.Checked = True
    End Sub

    ''' <summary>
    ''' Clears the "already asked" flags and the annual/interim choice, so the next field of each
    ''' kind opens its dialog again. The stored period strings and InitMultiples are left untouched.
    ''' </summary>
    Private Sub Init()
        MyPeriod.InitAnnualInterim = False
        MyPeriod.CheckedAnnual = False
        MyPeriod.CheckedInterim = False
        MyPeriod.InitEstimates = False
        MyPeriod.SelectedEstimates = False
        MyPeriod.InitTS = False

    End Sub

    ''' <summary>
    ''' Empties the selection, hides the item count and recounts columns, which gives 0.
    ''' </summary>
    Private Sub cmdClearSelect_Click(sender As Object, e As EventArgs) Handles cmdClearSelect.Click
        lstSelectField.Items.Clear()
        lblCountItem.Visible = False
        RefreshCountCol()
    End Sub

    ''' <summary>
    ''' The search button is enabled on any edit. A text of one character only enables it, and two
    ''' or more characters start an automatic search.
    ''' </summary>
    Private Sub txtsearch_TextChanged(sender As Object, e As EventArgs) Handles txtsearch.TextChanged
        cmdSearch.Enabled = True

        If Me.txtsearch.TextLength > 1 Then
            Dim thrKeyWord As System.Threading.Thread
            ' The thread body only marshals FilterListBySource back to the UI thread with Invoke,
            ' so the search itself always runs on the UI thread.
            thrKeyWord = New Thread(New ParameterizedThreadStart(AddressOf FillListResultDynamic))
            Select Case thrKeyWord.ThreadState
                Case System.Threading.ThreadState.Running
                    thrKeyWord.Abort()
                    thrKeyWord = New Thread(New ParameterizedThreadStart(AddressOf FillListResultDynamic))
                Case System.Threading.ThreadState.Stopped
                    thrKeyWord = New Thread(New ParameterizedThreadStart(AddressOf FillListResultDynamic))
            End Select
            thrKeyWord.Start()
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the tree from scratch. A load or parse error propagates to the Catch in Load, which
    ''' rethrows it with the file name.
    ''' </summary>
    Private Sub updateTreeView(ByVal filename As String)
        Me.TreeView.Nodes.Clear()
        Dim xmlDoc As New XmlDocument
        xmlDoc.Load(filename)
        FillTree(xmlDoc.DocumentElement, Me.TreeView.Nodes)
    End Sub

    ''' <summary>
    ''' Walks the XML recursively. An element is shown only if its underscore-separated product list
    ''' holds EfPermission; for example, product "PR_AD" with EfPermission "AD" splits to
    ''' {"PR","AD"} and matches. When a node isn't added, tree stays Nothing and its children are
    ''' visited with a Nothing parent, so AddNodeToTree attaches them nowhere and the whole subtree
    ''' is hidden.
    ''' </summary>
    Private Sub FillTree(ByVal node As XmlNode,
             ByVal parentnode As TreeNodeCollection)
        Dim arrkeyname As Array = Nothing
        Dim tree As TreeNodeCollection = Nothing

        ' Text and CDATA children are skipped because their content is the caption of the parent
        ' element, which CreateTreeNodeFromXmlNode reads.
        If node Is Nothing Or _
            node.NodeType = XmlNodeType.Text Or _
            node.NodeType = XmlNodeType.CDATA Then Exit Sub

        ' A failed attribute read is swallowed, so arrkeyname is left empty and the node is not shown.
        Try
            arrkeyname = Split(node.Attributes.GetNamedItem("product").Value, "_")
        Catch ex As Exception
            arrkeyname = New String() {}
        End Try
        For Each k In arrkeyname
            If UCase(k) = UCase(EfPermission) Then
                ' When GetSwitchRtoF is set, nodes whose id contains one provider's source marker
                ' are hidden. Otherwise a fixed set of another provider's source ids is hidden,
                ' some by exact match and some by substring. Either way Exit For leaves tree as
                ' Nothing, so the node and all its descendants disappear.
                If UserProfile.GetSwitchRtoF Then
                    If UCase(node.Attributes.GetNamedItem("id").Value).Contains("SREUTERS") Then
                        Exit For
                    End If
                Else
                    If UCase(node.Attributes.GetNamedItem("id").Value).Equals("SFACTSETPR") Or UCase(node.Attributes.GetNamedItem("id").Value).Equals("SFACTSETFH") Or UCase(node.Attributes.GetNamedItem("id").Value).Equals("SFACTSETFST") _
                        Or UCase(node.Attributes.GetNamedItem("id").Value).Contains("SFACTSETIS") Or UCase(node.Attributes.GetNamedItem("id").Value).Contains("SFACTSETBSA") _
                        Or UCase(node.Attributes.GetNamedItem("id").Value).Contains("SFACTSETBSL") Or UCase(node.Attributes.GetNamedItem("id").Value).Contains("SFACTSETCF") Then
                        Exit For
                    End If
                End If

                ' Returns the collection that this node's children should go into, which is the
                ' new node's own Nodes.
                tree = AddNodeToTree(node, parentnode)
                Exit For
            End If
        Next


        ' Recursion always goes on into the children, even for a node that wasn't added; whether
        ' they become visible depends on the collection passed down.
        For Each child As XmlNode In node.ChildNodes
            FillTree(child, tree)
        Next

    End Sub

    ''' <summary>
    ''' Appends the built node to parentnode only when that collection exists, using the
    ''' null-conditional call. With a Nothing parent the node is built but stays detached, and its
    ''' Nodes collection is still returned, so descendants attach to an invisible node.
    ''' </summary>
    Private Function AddNodeToTree(ByVal node As XmlNode,
                                    ByVal parentnode As TreeNodeCollection) As TreeNodeCollection
        Dim newNode As TreeNode =
            CreateTreeNodeFromXmlNode(node, FoundKey(node))

        If newNode Is Nothing Then
            Return parentnode
        Else
            parentnode?.Add(newNode)
            Return newNode.Nodes
        End If

    End Function

    ''' <summary>
    ''' Uses the trimmed first-child text as the caption and the id as the Tag. For example, an
    ''' element with id "SIS" and text "  Income Statement " gives the caption "Income Statement"
    ''' and the Tag "SIS". When the first child is an element rather than text, its Value is Nothing
    ''' and the result is a blank node with no Tag.
    ''' </summary>
    Private Function CreateTreeNodeFromXmlNode(ByVal node As XmlNode, _
                                    ByVal key As String) As TreeNode

        Dim n As New TreeNode

        If node.HasChildNodes And node.FirstChild.Value IsNot Nothing Then

            n = New TreeNode(node.FirstChild.Value.Trim)

            n.Tag = key
        End If

        Return n
    End Function

    ''' <summary>
    ''' Throws NullReferenceException when the element has no id attribute, because GetNamedItem
    ''' then returns Nothing. That exception ends the whole tree load.
    ''' </summary>
    Private Function FoundKey(ByVal node As XmlNode)
        Dim idAttribute As XmlAttribute = node.Attributes.GetNamedItem("id")
        Dim myKey As String = idAttribute.Value

        Return myKey
    End Function

    Private Sub TreeView_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles TreeView.AfterSelect
        If CheckTreeview = True Then
            Exit Sub
        End If
        Me.lstfield.Items.Clear()
        ' The node Tag, which is the XML id, becomes the search key for FillInList, and the
        ' caption becomes the list title.
        Dim key As String = TreeView.SelectedNode.Tag
        Dim KeyName As String = TreeView.SelectedNode.Text
        SetSelectionTitle(KeyName)
        FillInList(key, KeyName)
    End Sub

    ''' <summary>
    ''' Scans the whole dictionary and lists each field whose wizard category words match the tree
    ''' key. The shorter of key and word must be a prefix of the longer: key "AN" matches word
    ''' "ANP", and key "ANP" also matches word "AN". Words of equal length must match exactly,
    ''' ignoring case.
    ''' </summary>
    Private Sub FillInList(key As String, KeyName As String)
        Me.Cursor = Windows.Forms.Cursors.WaitCursor
        For Each Field As ClsDicoItem In EfDictionaryCol
            Dim Searchkeyword As String
            Dim GoodLegendValue As String
            Dim GoodItem As Boolean = False
            Dim arrsource As Object = Nothing
            If UserProfile.IsZZZView = False Then
                If Field.Category = "ZZZ" Then
                    Continue For
                End If
            End If

            Dim CategWizard As String = Field.CategWizard
            ' A key that starts with "S" and is longer than two characters selects by source. The
            ' "S" is stripped and the provider is glued, with no space, onto the front of the
            ' category string. For example, key "SXYZIS" searches "XYZIS", and provider "XYZ" with
            ' CategWizard "IS BS" gives the words "XYZIS" and "BS", so the first word matches.
            If UCase(Mid(key, 1, 1)) = "S" And Len(key) > 2 Then ' Case Source Selection
                Searchkeyword = Mid(key, 2)
                CategWizard = Field.SourceProvider & Field.CategWizard
            Else
                Searchkeyword = key
            End If
            arrsource = Split(CategWizard, " ")
            For Each kc In arrsource
                If UserProfile.IsZZZView = False Then
                    If Field.Category = "ZZZ" Then
                        GoTo Nexti
                    End If
                End If
                If Len(Searchkeyword) < Len(kc) Then
                    If UCase(Searchkeyword) = Strings.Left(UCase(kc), Len(Searchkeyword)) Then
                        GoodItem = True
                        Exit For
                    End If
                Else
                    If UCase(kc) = Strings.Left(UCase(Searchkeyword), Len(kc)) Then
                        GoodItem = True
                        Exit For
                    End If
                End If
            Next
            If GoodItem = False Then
                Continue For
            End If

            ' Picks the image key in ImageListField using the same mapping as GoodLegend; the two
            ' have to be changed together. A year-dependence value of "4" takes precedence over
            ' any provider.
            GoodLegendValue = "Field"
            If Field.IsYearDependent = "4" Then 'Is TS
                GoodLegendValue = "TS"
            ElseIf UCase(Field.SourceProvider) = "WVB" Then
                GoodLegendValue = "FieldW"
            ElseIf UCase(Field.SourceProvider) = "REUTERS" Or UCase(Field.SourceProvider) = "FACTSET" Or UCase(Field.SourceProvider) = "MORNINGSTAR" Then
                GoodLegendValue = "FieldM"
            ElseIf UCase(Field.SourceProvider) = "IN" Then
                GoodLegendValue = "FieldI"
            ElseIf UCase(Field.SourceProvider) = "S&P" Then
                GoodLegendValue = "FieldS"
            End If

            Dim PeriodLabel As String

            Try
                PeriodLabel = GetPeriod(Field.InterimFlag, Field.IsYearDependent)
                ' The order of these seven parts is read by position in GetDetails (indexes 0 to
                ' 6), in AddFromFieldList and in lstSelectField_DoubleClick, where index 6 is the
                ' period. A part containing "_" would shift every later position.
                Dim SourceKey As String = Field.FieldId & "_" & Field.GetFieldName & "_" & Field.Family & "_" & Field.SourceProvider & "_" & Field.Comment & "_" & Field.CategWizard & "_" & PeriodLabel
                ' FieldId is used as the item's Name key. FilterListBySource relies on this key in
                ' its ContainsKey checks to avoid listing the same field twice.
                With Me.lstfield.Items.Add(Field.FieldId, Field.GetFieldName, GoodLegendValue)
                    .Tag = SourceKey
                End With
                ' Every 75 added items the form repaints and pumps messages, so the title shows
                ' the running count during a long fill.
                If Me.lstfield.Items.Count Mod 75 = 0 Then
                    Me.Refresh()
                    Application.DoEvents()
                    SetSelectionTitle(KeyName & " (" & lstfield.Items.Count & " Fields)")
                End If
            Catch ex As Exception
                ' A bad dictionary entry is logged and skipped, and the loop goes on with the next
                ' field.
                EfInternalError(4512, "Dictionary error on Field " & Field.FieldId & "!" & vbCrLf & ex.StackTrace, False)
            End Try

Nexti:

        Next
        Me.Cursor = Windows.Forms.Cursors.Default
        SetSelectionTitle(KeyName & " (" & lstfield.Items.Count & " Fields)")

    End Sub

    ''' <summary>
    ''' Maps the dictionary flags to the period label stored at Tag index 6. Value 4 (time series)
    ''' and any unlisted pair, such as 1 with InterimFlag 2, give "". AddFromFieldList treats an
    ''' empty label as an error unless the item's image is "TS".
    ''' </summary>
    Function GetPeriod(ByVal InterimFlag As Integer, ByVal IsYearDependent As Integer) As String
        Dim PeriodLabel As String = ""
        If IsYearDependent = 0 Then
            PeriodLabel = "Current"
        ElseIf IsYearDependent = 1 And InterimFlag = 0 Then
            PeriodLabel = "Historic Annual"
        ElseIf IsYearDependent = 1 And (InterimFlag = 1 Or InterimFlag = 3) Then
            ' on suppose qu'un champs interimFlag=1 ou 3 signifie quil est accésible par QR en interim aussi.
            PeriodLabel = "Historic Annual and Interim"
        ElseIf IsYearDependent = 2 Then
            PeriodLabel = "Estimates"
        ElseIf IsYearDependent = 3 Then
            PeriodLabel = "Estimates or Historic"
        ElseIf IsYearDependent = 5 Then
            PeriodLabel = "Current/Forward"
        ElseIf IsYearDependent = 6 Then
            PeriodLabel = "Current/Last-Annual"
        ElseIf IsYearDependent = 7 Then
            PeriodLabel = "Current/LTM"
        End If
        Return PeriodLabel
    End Function

    ''' <summary>
    ''' Registers the images under string keys. These keys must match the values produced by
    ''' GoodLegend and FillInList, because items look up their image by key.
    ''' </summary>
    Private Sub AddImageToList()
        Dim ImgI As Image = Utils.BitmapExtension.getResourcesImage("fieldI")
        Dim ImgF As Image = Utils.BitmapExtension.getResourcesImage("FieldF")
        Dim ImgS As Image = Utils.BitmapExtension.getResourcesImage("FieldS")
        Dim ImgM As Image = Utils.BitmapExtension.getResourcesImage("FieldM")
        Dim Imgw As Image = Utils.BitmapExtension.getResourcesImage("FieldW")
        Dim Imgts As Image = Utils.BitmapExtension.getResourcesImage("TS")
        ImageListField.Images.Add("FieldI", ImgI)
        ImageListField.Images.Add("FieldW", Imgw)
        ImageListField.Images.Add("FieldF", ImgF)
        ImageListField.Images.Add("FieldS", ImgS)
        ImageListField.Images.Add("FieldM", ImgM)
        ImageListField.Images.Add("TS", Imgts)
    End Sub

    ''' <summary>
    ''' Uses fixed positions in ImageList, which is a different list from ImageListField, so
    ''' reordering ImageList changes these legend pictures.
    ''' </summary>
    Private Sub FillInLegend()
        PictBW.Image = ImageList.Images(5)
        PictBWReported.Image = ImageList.Images(5)
        PictBI.Image = ImageList.Images(3)
        PictBR.Image = ImageList.Images(7)
        PictBM.Image = ImageList.Images(7)
        PictBTS.Image = ImageList.Images(6)
    End Sub
    ''' <summary>
    ''' Reopens the period dialog for a chosen field. The branch is picked from Tag index 6, which
    ''' is the original dictionary label, not the period chosen later; so a field labelled
    ''' "Estimates or Historic" always reaches the annual/interim branch here. It assumes at least
    ''' one item is selected.
    ''' </summary>
    Private Sub lstSelectField_DoubleClick(sender As Object, e As EventArgs) Handles lstSelectField.DoubleClick
        Dim Tag As String
        Dim FieldPeriod As String
        Dim NewPeriod As String = ""
        Dim mykey As Object = Nothing
        Dim RefreshMode As Object = Nothing
        Tag = lstSelectField.SelectedItems(0).Tag
        FieldPeriod = Split(Tag, "_")(6)
        If FieldPeriod = "Current" Then
        ElseIf lstSelectField.SelectedItems(0).ImageKey = "TS" Then
            FormDataParameter.txtkey.Text = lstSelectField.SelectedItems(0).Name
            ' If the modal ShowDialog throws, the form is shown modeless instead.
            Try
                TestShowDialogOk()
                FormDataParameter.ShowDialog()
            Catch ex As Exception
                FormDataParameter.Show()
            End Try
            Try
                lstSelectField.SelectedItems(0).SubItems(1).Text.Remove(1)
            Catch ex As Exception

            End Try
            ' Whatever the dialog returned, the new values are read from MyPeriod once it closes.
            lstSelectField.SelectedItems(0).SubItems(1).Text = MyPeriod.TSPeriod
            lstSelectField.SelectedItems(0).SubItems(2).Tag = MyPeriod.TSKeyPeriod
            lstSelectField.SelectedItems(0).SubItems(3).Tag = MyPeriod.TSRefresh

        ElseIf FieldPeriod = "Estimates" Then
            Try
                TestShowDialogOk()
                FormEstimates.ShowDialog()
            Catch ex As Exception
                FormEstimates.Show()
            End Try
            Try
                lstSelectField.SelectedItems(0).SubItems(1).Text.Remove(1)
            Catch ex As Exception

            End Try
            ' Joins the dates of the chosen estimate years, each set flag adding a space and its
            ' date. For example, with only FY0 and FY1 set the text becomes "Estimates - "
            ' followed by " " and DateFY0, then " " and DateFY1, which gives a double space after
            ' the dash.
            Dim DateFY0Formatted As String = ""
            If MyPeriod.FY01 Then
                DateFY0Formatted = FormEstimates.DateFY01
            End If
            If MyPeriod.FY0 Then
                DateFY0Formatted = DateFY0Formatted & " " & FormEstimates.DateFY0
            End If
            If MyPeriod.FY1 Then
                DateFY0Formatted = DateFY0Formatted & " " & FormEstimates.DateFY1
            End If
            If MyPeriod.FY2 Then
                DateFY0Formatted = DateFY0Formatted & " " & FormEstimates.DateFY2
            End If
            If MyPeriod.FY3 Then
                DateFY0Formatted = DateFY0Formatted & " " & FormEstimates.DateFY3
            End If
            NewPeriod = "Estimates - " & DateFY0Formatted

            mykey = FormEstimates.NbYearsEstimates
            RefreshMode = FormEstimates.NbYearsEstimatesRefresh
            lstSelectField.SelectedItems(0).SubItems(1).Text = NewPeriod
            lstSelectField.SelectedItems(0).SubItems(2).Tag = mykey
            lstSelectField.SelectedItems(0).SubItems(3).Tag = RefreshMode
        ElseIf FieldPeriod = "Current/Forward" Or FieldPeriod = "Current/Last-Annual" Or FieldPeriod = "Current/LTM" Then
            FormChampsPrecalcules.txtkey.Text = lstSelectField.SelectedItems(0).Name
            If FieldPeriod.Equals("Current/Forward") = False Then
                FormChampsPrecalcules.GBPeriod.Enabled = False
            Else
                FormChampsPrecalcules.GBPeriod.Enabled = True
            End If
            Try
                TestShowDialogOk()
                FormChampsPrecalcules.ShowDialog()
            Catch ex As Exception
                FormChampsPrecalcules.Show()
            End Try
            Try
                lstSelectField.SelectedItems(0).SubItems(1).Text.Remove(1)
            Catch ex As Exception

            End Try
            lstSelectField.SelectedItems(0).SubItems(1).Text = MyPeriod.MultiplesPeriod
            lstSelectField.SelectedItems(0).SubItems(2).Tag = MyPeriod.MultiplesKeyPeriod
            lstSelectField.SelectedItems(0).SubItems(3).Tag = MyPeriod.MultiplesRefresh

        Else
            ' The current choices are passed in and copied back only on OK, and then applied to
            ' every selected item. Only annual or interim values are written here: if annual isn't
            ' checked, the interim strings are used.
            FormYearAndPeriod.MyPeriod = MyPeriod
            TestShowDialogOk()
            If FormYearAndPeriod.ShowDialog() = DialogResult.OK Then
                MyPeriod = FormYearAndPeriod.MyPeriod
                Try
                    For Each item In lstSelectField.SelectedItems
                        If MyPeriod.CheckedAnnual Then
                            item.SubItems(1).Text = MyPeriod.AnnualPeriod
                            item.SubItems(2).Tag = MyPeriod.AnnualKeyPeriod
                            item.SubItems(3).Tag = MyPeriod.AnnualRefresh
                        Else
                            item.SubItems(1).Text = MyPeriod.InterimPeriod
                            item.SubItems(2).Tag = MyPeriod.InterimKeyPeriod
                            item.SubItems(3).Tag = MyPeriod.InterimRefresh
                        End If
                    Next
                Catch ex As Exception

                End Try
            End If
        End If
        ' Recounts the columns, since a new period may change how many keys an item carries.
        RefreshCountCol()
    End Sub

    Private Sub lstfield_DoubleClick(sender As Object, e As EventArgs) Handles lstfield.DoubleClick
        AddFromFieldList(0)
    End Sub

    ''' <summary>
    ''' Packs all selected items into an array under a custom format name. The DragEnter handler
    ''' accepts only that format, and the drop handlers look only at the source list of the first
    ''' item.
    ''' </summary>
    Private Sub ListView_ItemDrag(sender As Object, e As ItemDragEventArgs) Handles lstfield.ItemDrag, lstSelectField.ItemDrag
        Dim lvi As ListViewItem
        Dim DragData() As ListViewItem ' the data object containing the ListViewItem objects
        ReDim DragData(sender.SelectedItems.Count - 1)
        Dim i As Integer

        ' fill in the DragData array with data that indicates the ListViewItem to drag 
        For Each lvi In sender.SelectedItems
            DragData(i) = lvi
            i = i + 1
        Next lvi

        ' Initiate the drag and drop operation
        sender.DoDragDrop(New DataObject("System.Windows.Forms.ListViewItem()", DragData), DragDropEffects.Move)
    End Sub

    Private Sub ListView_DragEnter(ByVal sender As Object, ByVal e As DragEventArgs) Handles lstSelectField.DragEnter, lstfield.DragEnter
        If e.Data.GetDataPresent("System.Windows.Forms.ListViewItem()") Then
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' A drop on lstfield removes the current selection of lstSelectField when the drag came from
    ''' lstSelectField. The drag payload is read only to find its source list.
    ''' </summary>
    Private Sub ListView_DragDrop2(ByVal sender As Object, ByVal e As DragEventArgs) Handles lstfield.DragDrop
        Dim DroppedItems() As ListViewItem = CType(e.Data.GetData("System.Windows.Forms.ListViewItem()"), ListViewItem())
        ' A drop on the list the drag started from does nothing, because the source-list test
        ' fails.
        If DroppedItems IsNot Nothing AndAlso DroppedItems.Length > 0 AndAlso DroppedItems(0).ListView Is lstSelectField Then
            cmdRemove_Click(sender, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' A drop on lstSelectField adds the current selection of lstfield when the drag came from
    ''' lstfield. The drag payload is read only to find its source list.
    ''' </summary>
    Private Sub ListView_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles lstSelectField.DragDrop
        Dim DroppedItems() As ListViewItem = CType(e.Data.GetData("System.Windows.Forms.ListViewItem()"), ListViewItem())
        If DroppedItems IsNot Nothing AndAlso DroppedItems.Length > 0 AndAlso DroppedItems(0).ListView Is lstfield Then
            AddFromFieldList(0)
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds a tooltip from the seven Tag parts and throws if the Tag has fewer. For example,
    ''' "F1_Sales_Fam_XYZ_#NA_IS_Historic Annual" gives Name Sales, Code F1, Provider XYZ, Period
    ''' Historic Annual, Category "Fundamentals Standardised : Income Statement" and an empty
    ''' comment. A category holding several words such as "IS BS" matches no code and shows blank.
    ''' </summary>
    Private Function GetDetails(ByVal lvi As ListViewItem) As String
        Dim sKey As String = Split(lvi.Tag, "_")(0)
        Dim FieldName As String = Split(lvi.Tag, "_")(1)
        Dim Family As String = Split(lvi.Tag, "_")(2)
        Dim source As String = Split(lvi.Tag, "_")(3)
        Dim period As String = Split(lvi.Tag, "_")(6)
        Dim comment As String = Split(lvi.Tag, "_")(4)
        Dim Category As String = GetCategory(Split(lvi.Tag, "_")(5))
        ' "#NA" marks a missing comment and shows as blank. Provider "IN" is shown as Jaltarel.
        If comment = "#NA" Then comment = ""
        If source = "IN" Then
            source = "Jaltarel"
        End If


        Dim details = "Name : " & FieldName & vbCrLf & "Code : " & sKey & vbCrLf & "Family : " & Family & vbCrLf & _
        "Provider : " & source & vbCrLf & "Period : " & period & vbCrLf & "Category : " & Category & vbCrLf & "Comment : " & comment
        details = details
        Return details

    End Function
    ''' <summary>
    ''' Recomputes the tooltip of the item under the pointer on every mouse move. Empty space gives
    ''' Nothing, and then no tooltip is set.
    ''' </summary>
    Private Sub lstfield_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstfield.MouseMove
        lstfield.ShowItemToolTips = True
        Dim lvi As ListViewItem = Nothing
        Try
            lvi = lstfield.GetItemAt(e.X, e.Y)
        Catch ex As Exception

        End Try

        If Not IsNothing(lvi) Then
            lvi.ToolTipText = GetDetails(lvi)
        End If

    End Sub

    ''' <summary>
    ''' Same as the lstfield handler, but GetItemAt is called without a guard.
    ''' </summary>
    Private Sub lstSelectField_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstSelectField.MouseMove
        lstSelectField.ShowItemToolTips = True
        Dim lvi As ListViewItem = lstSelectField.GetItemAt(e.X, e.Y)
        If Not IsNothing(lvi) Then
            lvi.ToolTipText = GetDetails(lvi)
        End If
    End Sub

    ''' <summary>
    ''' Exact, case-sensitive match on a single category code. Any other code, including lowercase
    ''' or space-separated lists, returns an empty string.
    ''' </summary>
    Function GetCategory(ByVal Code As String) As String
        Dim Category As String = ""
        If Code = "FH" Then
            Category = "Fundamentals Standardised : " & HeaderLabel
        ElseIf Code = "IS" Then
            Category = "Fundamentals Standardised : Income Statement"
        ElseIf Code = "BS" Then
            Category = "Fundamentals Standardised : Balance Sheet"
        ElseIf Code = "CF" Then
            Category = "Fundamentals Standardised : Cash Flow"
        ElseIf Code = "ANP" Then
            Category = "Market Multiples, Analytics and Ratios : Profitability"
        ElseIf Code = "ANC" Then
            Category = "Market Multiples, Analytics and Ratios : Capital Structure"
        ElseIf Code = "ANM" Then
            Category = "Market Multiples, Analytics and Ratios : Management effectiveness"
        ElseIf Code = "ANV" Then
            Category = "Market Multiples, Analytics and Ratios : Market Multiples"
        ElseIf Code = "ANG" Then
            Category = "Market Multiples, Analytics and Ratios : Growth"
        ElseIf Code = "ARIS" Then
            Category = "Fund As Reported : Income Statement"
        ElseIf Code = "ARBS" Then
            Category = "Fund As Reported : Balance Sheet"
        ElseIf Code = "ARCF" Then
            Category = "Fund As Reported : Cash Flow"
        ElseIf Code = "PR" Then
            Category = ProfileLabel
        ElseIf Code = "BB" Then
            Category = "Business Break Down"
        ElseIf Code = "QUO" Then
            Category = "Quotes"
        ElseIf Code = "QUL" Then
            Category = "Quotes : Last"
        ElseIf Code = "QUH" Then
            Category = "Quotes : History"
        ElseIf Code = "CUF" Then
            Category = "Forex"
        ElseIf Code = "CUL" Then
            Category = "Forex : Last"
        ElseIf Code = "CUH" Then
            Category = "Forex : History"
        ElseIf Code = "VA" Then
            Category = "Valuation"
        ElseIf Code = "QM" Then
            Category = "Other"
        ElseIf Code = "SS" Then
            Category = "Shareholder Structure"
        ElseIf Code = "CR" Then
            Category = "Credit Rating"
        ElseIf Code = "ESC" Then
            Category = "Consensus"
        ElseIf Code = "ESH" Then
            Category = "Consensus History"
        ElseIf Code = "ED" Then
            Category = "Detailed"
        ElseIf Code = "GPRVS" Then
            Category = "GPRV Score"
        ElseIf Code = "GPRVV" Then
            Category = "GPRV Value"
        End If

        Return Category
    End Function

    Private Sub cmdSearch_Click(sender As Object, e As EventArgs) Handles cmdSearch.Click
        FilterListBySource()

    End Sub

    ''' <summary>
    ''' Delete and Backspace both remove the selection. The loop bound is fixed at the starting
    ''' count, and each pass removes the current first selected item because the collection shrinks:
    ''' with 3 selected, three passes each remove SelectedItems(0).
    ''' </summary>
    Private Sub lstSelectField_KeyDown(sender As Object, e As KeyEventArgs) Handles lstSelectField.KeyDown
        If lstSelectField.SelectedItems.Count = 0 Then
            Exit Sub
        End If
        If e.KeyCode = Keys.Delete Or e.KeyCode = Keys.Back Then
            Dim i As Integer
            For i = 0 To lstSelectField.SelectedItems.Count - 1
                lstSelectField.Items.Remove(lstSelectField.SelectedItems.Item(0))
            Next
            RefreshStatus()
            RefreshCountCol()
        End If
    End Sub

    ''' <summary>
    ''' An empty selection keeps the dialog open with a message and a sound. Otherwise setting
    ''' DialogResult closes the modal form and flags FormEditQr that the fields came from this
    ''' wizard.
    ''' </summary>
    Private Sub cmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click
        If lstSelectField.Items.Count = 0 Then
            EfMsgBox("Please select at least one field", MsgBoxStyle.OkOnly, True, False, False, False, False)
            SoundAlert()
        Else
            FormEditQr.FromFieldWizard = True
            lblCountItem.Visible = False
            DialogResult = DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Columns 3 and 4 have zero width, so they are hidden. The Tags of SubItems(2) and SubItems(3)
    ''' carry the period key and refresh mode that RefreshCountCol and the callers read.
    ''' </summary>
    Private Sub createLstSelectField()
        Me.lstSelectField.View = System.Windows.Forms.View.Details
        Me.lstSelectField.LabelEdit = False
        Me.lstSelectField.AllowColumnReorder = False
        Me.lstSelectField.CheckBoxes = False
        Me.lstSelectField.FullRowSelect = True
        Me.lstSelectField.GridLines = False
        Me.lstSelectField.Columns.Add("col1", "Name", 150)
        Me.lstSelectField.Columns.Add("col2", "Period", 245)
        Me.lstSelectField.Columns.Add("col3", "KeyPeriod", 0)
        Me.lstSelectField.Columns.Add("col4", "Refresh", 0)

    End Sub

    ''' <summary>
    ''' Uses the same shrinking-selection removal as the KeyDown handler. ListView_DragDrop2 also
    ''' calls it, passing Nothing for the event args.
    ''' </summary>
    Private Sub cmdRemove_Click(sender As Object, e As EventArgs) Handles cmdRemove.Click
        Dim i As Integer = 0

        For i = 0 To lstSelectField.SelectedItems.Count - 1
            lstSelectField.Items.Remove(lstSelectField.SelectedItems.Item(0))
        Next
        RefreshStatus()
        RefreshCountCol()
    End Sub

    Private Sub cmdAddAll_Click(sender As Object, e As EventArgs) Handles cmdAddAll.Click
        AddFromFieldList(1)
    End Sub
    Private Sub cmdAdd_Click(sender As Object, e As EventArgs) Handles cmdAdd.Click
        AddFromFieldList(0)
    End Sub

    ''' <summary>
    ''' Mode 0 copies only the selected lstfield items and mode 1 copies all of them. Each item is
    ''' added to lstSelectField before its period is settled so that a cancelled dialog can remove
    ''' it again. NewPeriod, mykey and RefreshMode are declared outside the loop, so when a branch
    ''' assigns nothing or its Try fails, the previous field's values are reused.
    ''' </summary>
    Sub AddFromFieldList(ByVal mode As Integer)
        Dim i As Integer = 0, iFirstSlash As Integer = 0, n As Integer
        Dim key As String, FieldPeriod As String, NewPeriod As String = ""
        Dim TsKeyName As New Microsoft.VisualBasic.Collection
        Dim mykey As Object = Nothing
        Dim RefreshMode As Object = Nothing
        For i = 0 To lstfield.Items.Count - 1
            If mode = 0 And lstfield.Items(i).Selected() = False Then
                Continue For
            End If
            key = lstfield.Items(i).Tag
            Dim lst As Object = lstSelectField.Items.Add(lstfield.Items(i).Name, lstfield.Items(i).Text, lstfield.Items(i).ImageKey)
            lst.Tag = key
            FieldPeriod = Split(key, "_")(6)

            ' A non-time-series field without a period label is logged, reported, removed again,
            ' and processing stops. The remaining fields are not added.
            If FieldPeriod = "" And lstfield.Items(i).ImageKey <> "TS" Then
                EfInternalError(4528, "No period for field " & Split(lstfield.Items(i).Tag, "_")(0), False)
                EfMsgBox("Period not set for this field - Please contact Lantetix Analytics.", MsgBoxStyle.OkOnly, True, False, False, False, False)
                ' remove item because causing crash after
                lstSelectField.Items.RemoveByKey(lstfield.Items(i).Name)
                Exit For
            End If
            If lstfield.Items(i).ImageKey <> "TS" Then
                ' Each "Estimates or Historic" field asks its own yes/no question, and the answer
                ' routes it into the estimates or annual branch.
                If FieldPeriod = "Estimates or Historic" Then
                    If EfMsgBox("Do you want estimates year(s) ?", MsgBoxStyle.YesNo, True, False, False, False, False) = vbYes Then
                        FieldPeriod = "Estimates"
                    Else
                        FieldPeriod = "Historic Annual"
                    End If
                End If
                Select Case FieldPeriod

                    Case "Current"
                        NewPeriod = "Current"
                        mykey = "Current"
                        RefreshMode = ""
                        Exit Select

                    Case "Estimates"
                        ' The estimates dialog opens only until the first OK, and later estimate
                        ' fields reuse the FormEstimates values. On cancel, if lstfield has a
                        ' selection, the item is removed and the loop stops. With nothing selected
                        ' (Add All), the item stays with whatever values are current.
                        If MyPeriod.InitEstimates = False Then
                            FormEstimates.txtkey.Text = lstfield.Items(i).Name
                            TestShowDialogOk()
                            If FormEstimates.ShowDialog() = DialogResult.OK Then
                                MyPeriod.InitEstimates = True
                            Else
                                If lstfield.SelectedItems.Count > 0 Then
                                    lstSelectField.Items.Remove(lst)
                                    Exit For

                                End If
                            End If
                        End If
                        Try

                            Dim DateFY0Formatted As String = ""
                            If MyPeriod.FY01 Then
                                DateFY0Formatted = FormEstimates.DateFY01
                            End If
                            If MyPeriod.FY0 Then
                                DateFY0Formatted = DateFY0Formatted & " " & FormEstimates.DateFY0
                            End If
                            If MyPeriod.FY1 Then
                                DateFY0Formatted = DateFY0Formatted & " " & FormEstimates.DateFY1
                            End If
                            If MyPeriod.FY2 Then
                                DateFY0Formatted = DateFY0Formatted & " " & FormEstimates.DateFY2
                            End If
                            If MyPeriod.FY3 Then
                                DateFY0Formatted = DateFY0Formatted & " " & FormEstimates.DateFY3
                            End If
                            NewPeriod = "Estimates - " & DateFY0Formatted

                            mykey = FormEstimates.NbYearsEstimates
                            RefreshMode = FormEstimates.NbYearsEstimatesRefresh

                        Catch ex As Exception

                        End Try
                    Case "Historic Annual", "Historic Annual and Interim"
                        ' The dialog reopens if no annual/interim choice exists yet, or if interim
                        ' was chosen earlier and this field is annual-only. For example, picking
                        ' interim for an annual-and-interim field and then adding a "Historic
                        ' Annual" field shows the dialog again with interim disabled.
                        If MyPeriod.InitAnnualInterim = False Or (MyPeriod.CheckedInterim = True And FieldPeriod = "Historic Annual") Then
                            FormYearAndPeriod.txtkey.Text = lstfield.Items(i).Name
                            FormYearAndPeriod.MyPeriod = MyPeriod
                            If FieldPeriod = "Historic Annual and Interim" Then
                                FormYearAndPeriod.IsInterimSupported = True
                            Else
                                FormYearAndPeriod.IsInterimSupported = False
                            End If
                            TestShowDialogOk()
                            If FormYearAndPeriod.ShowDialog() = DialogResult.OK Then
                                MyPeriod = FormYearAndPeriod.MyPeriod
                                MyPeriod.InitAnnualInterim = True
                                ' The interim switch is reset only after OK, so a cancel leaves it
                                ' as it was set above.
                                FormYearAndPeriod.IsInterimSupported = False
                            Else
                                If lstfield.SelectedItems.Count > 0 Then
                                    lstSelectField.Items.Remove(lst)
                                    Exit For
                                End If
                            End If
                        End If
                        Try
                            ' Annual takes precedence over interim, and interim over LTM.
                            If MyPeriod.CheckedAnnual Then
                                NewPeriod = MyPeriod.AnnualPeriod
                                mykey = MyPeriod.AnnualKeyPeriod
                                RefreshMode = MyPeriod.AnnualRefresh
                            ElseIf MyPeriod.CheckedInterim = True Then
                                NewPeriod = MyPeriod.InterimPeriod
                                mykey = MyPeriod.InterimKeyPeriod
                                RefreshMode = MyPeriod.InterimRefresh
                            ElseIf MyPeriod.CheckedLTM = True Then
                                NewPeriod = MyPeriod.LTMPeriod
                                mykey = MyPeriod.LTMKeyPeriod
                                RefreshMode = MyPeriod.LTMRefresh
                            End If
                        Catch ex As Exception

                        End Try
                    Case "Current/Forward", "Current/Last-Annual", "Current/LTM"
                        ' The period group is enabled only for Current/Forward. The second group
                        ' is disabled for any field whose caption contains "P/EARNINGS".
                        If MyPeriod.InitMultiples = False Then
                            FormChampsPrecalcules.txtkey.Text = lstfield.Items(i).Name
                            FormChampsPrecalcules.lblFieldSelected.Text = "Field Selected : " & lstfield.Items(i).Text
                            If FieldPeriod.Equals("Current/Forward") = False Then
                                FormChampsPrecalcules.GBPeriod.Enabled = False
                            Else
                                FormChampsPrecalcules.GBPeriod.Enabled = True
                            End If
                            If UCase(lstfield.Items(i).Text).Contains("P/EARNINGS") Then
                                FormChampsPrecalcules.GBND.Enabled = False
                            Else
                                FormChampsPrecalcules.GBND.Enabled = True
                            End If

                            TestShowDialogOk()
                            ' Unlike the other branches, a cancel here always removes the new
                            ' item. The loop stops only when lstfield has a selection.
                            If FormChampsPrecalcules.ShowDialog() = DialogResult.OK Then
                            Else
                                lstSelectField.Items.Remove(lst)
                                If lstfield.SelectedItems.Count > 0 Then
                                    Exit For
                                End If
                            End If
                        End If
                        Try

                            NewPeriod = MyPeriod.MultiplesPeriod
                            mykey = MyPeriod.MultiplesKeyPeriod
                            RefreshMode = MyPeriod.MultiplesRefresh
                        Catch ex As Exception

                        End Try

                    Case Else
                        ' An unrecognised label is logged, and the item keeps the period values
                        ' left from the previous field.
                        EfInternalError(3422, "", False)

                End Select
            Else
                ' After the first OK, each key of the stored time series is re-aimed at this
                ' field: the text from the first "/" on, taken at the position found in the first
                ' key, is appended to this field's name. For example, "OLD/P1" puts the slash at
                ' 4, so field "NEW" gets "NEW/P1". It assumes every key has its first slash at
                ' that same position.
                If MyPeriod.InitTS = False Then
                    FormDataParameter.txtkey.Text = lstfield.Items(i).Name
                    TestShowDialogOk()
                    If FormDataParameter.ShowDialog() = DialogResult.OK Then
                        MyPeriod.InitTS = True
                    Else
                        If lstfield.SelectedItems.Count > 0 Then
                            lstSelectField.Items.Remove(lst)
                            Exit For

                        End If
                    End If
                End If
                Try
                    If MyPeriod.InitTS Then
                        iFirstSlash = InStr(MyPeriod.TSKeyPeriod(1), "/")
                        TsKeyName = New Microsoft.VisualBasic.Collection
                        For n = 1 To MyPeriod.TSKeyPeriod.Count
                            TsKeyName.Add(lstfield.Items(i).Name & Mid(MyPeriod.TSKeyPeriod(n), iFirstSlash), Nothing, Nothing, Nothing)
                        Next n
                        NewPeriod = lstfield.Items(i).Name & Mid(MyPeriod.TSKeyPeriod(1), iFirstSlash)
                        ' A single key is stored as a String, so RefreshCountCol counts it as one
                        ' column. Several keys are stored as a Collection, and their Count is
                        ' used.
                        If MyPeriod.TSKeyPeriod.Count = 1 Then
                            mykey = lstfield.Items(i).Name & Mid(MyPeriod.TSKeyPeriod(1), iFirstSlash)
                        Else
                            mykey = TsKeyName
                        End If
                    Else
                        ' Reached only when the time-series dialog was cancelled with no
                        ' selection, so the stored values are used unchanged.
                        NewPeriod = MyPeriod.TSPeriod
                        mykey = MyPeriod.TSKeyPeriod
                    End If
                    RefreshMode = MyPeriod.TSRefresh
                Catch ex As Exception

                End Try
            End If

            Try
                ' Index 0 is the item text itself, so the three new subitems are indexes 1 to 3:
                ' the visible period text, then two blank cells whose Tags carry the key and the
                ' refresh mode.
                lst.SubItems.AddRange(New String() {NewPeriod, "", ""})
                lst.SubItems(2).Tag = mykey
                lst.SubItems(3).Tag = RefreshMode
            Catch ex As Exception

            End Try
        Next
        ' Runs even after an early Exit For, so the count reflects whatever was kept.
        RefreshStatus()
        RefreshCountCol()
    End Sub

    ''' <summary>
    ''' Only counts above one are plural, so 0 and 1 both read "Item Selected".
    ''' </summary>
    Sub RefreshStatus()
        Dim s As String
        If lstSelectField.Items.Count > 1 Then
            s = "Items Selected"
        Else
            s = "Item Selected"
        End If
        Me.lblCountItem.Text = lstSelectField.Items.Count & " " & s
        Me.lblCountItem.Visible = True

    End Sub

    ''' <summary>
    ''' The column limit depends on the Excel version: 256 before version 12 and 16384 from it on,
    ''' minus the job's starting column. Each item costs its key count plus two. For example, with
    ''' version 12 and Col 1, a string key and a three-key collection give (1+2)+(3+2)=8, shown as
    ''' "8 / 16383". A Nothing Tag fails the String test and its .count throws, which is caught, so
    ''' the label keeps its old text.
    ''' </summary>
    Sub RefreshCountCol()
        Dim NbCol As Long, NbColTotal As Long, Increment As Long

        If myJob.ExcelVersion < 12 Then
            NbColTotal = 256
        Else
            NbColTotal = 16384
        End If

        Try
            For index = 0 To lstSelectField.Items.Count - 1
                Dim listColCount = lstSelectField.Items(index).SubItems(2).Tag
                If TypeOf (listColCount) Is String Then
                    Increment = 1
                Else
                    Increment = listColCount.count
                End If
                NbCol = NbCol + Increment + 2
            Next
            Me.lblCountCol.Text = NbCol & " / " & NbColTotal - myJob.Col
            If NbCol > NbColTotal - myJob.Col Then
                ' The message shows on every recount while the total stays over the limit, and the
                ' label turns red until the total drops again.
                EfMsgBox("Number of columns exceeded", MsgBoxStyle.OkOnly, True, False, False, False, False)
                Me.lblCountCol.ForeColor = Drawing.Color.FromArgb(245, 75, 75)
            Else
                Me.lblCountCol.ForeColor = Drawing.Color.White
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs on the worker thread started from txtsearch and hands the keyword search to the UI
    ''' thread, so runs never overlap. The thread name gets a random suffix so each run can be told
    ''' apart.
    ''' </summary>
    Private Sub FillListResultDynamic(state As Object)
        Program.SetThreadName("FillListResultDynamic_" & RandonT.Next())
        Try
            ' Invoke also throws InvalidOperationException when the form has no window handle.
            ' Both exceptions are ignored so the worker thread ends quietly.
            Me.Invoke(New MethodInvoker(AddressOf FilterListBySource))
        Catch ex As ObjectDisposedException
            ' The wizard closed before the search ran.
        Catch ex As InvalidOperationException
        End Try
    End Sub

    ''' <summary>
    ''' Delegate through which SetSelectionTitle re-invokes itself on the UI thread.
    ''' </summary>
    Private Delegate Sub GetSelectionTitleDelegate(ByVal Title As String)

    ''' <summary>
    ''' Called from a worker thread, it re-invokes itself on the UI thread. Refresh repaints the
    ''' label at once, because the calling loop keeps the message queue busy.
    ''' </summary>
    Private Sub SetSelectionTitle(ByVal Title As String)
        If Me.InvokeRequired Then
            Me.Invoke(New GetSelectionTitleDelegate(AddressOf SetSelectionTitle), Title)
        Else
            Me.LBLTitle.Visible = True
            Me.LBLTitle.Text = Title
            Me.LBLTitle.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Runs the keyword search and keeps a union of three additive filters: time series and
    ''' provider codes, the reported variant (ByMST), and the plain variant (ByWVB). A field already
    ''' listed under its FieldId is not added again. The provider test compares the upper-cased
    ''' SourceProvider with the codes set by the checkboxes.
    ''' </summary>
    Private Sub FilterListBySource()
        Dim GoodLegendValue As String
        Dim PeriodLabel As String
        Dim SourceSearch As String = ""
        Dim ProviderName As String = ""
        Dim ProviderNameSP As String = ""
        Dim SearchCriteriaCategF As String = ""
        Dim SearchCriteriaCategR As String = ""
        Dim SearchCriteriaCategM As String = ""

        Dim ByTS As Boolean
        Dim ByBloomberg As Boolean = False
        Dim ByMST As Boolean = False
        Dim ByWVB As Boolean = False
        Dim isAnd As Boolean = False
        Dim source As String = ""
        Dim SourceForFamilySearch As String = ""

        'Build Source Search Criteria
        If ChkJaltarel.Checked = True Then
            ' Jaltarel fields are stored under provider "IN".
            SourceSearch = "IN"
            ' This flag is set by any of the three provider boxes, and it lets provider-matching
            ' fields join time-series fields when ChkTS is checked.
            ByBloomberg = True
        End If
        If ChkWvb.Checked = True Then
            ByWVB = True
        End If
        If ChkWVBReported.Checked = True Then
            ByMST = True
        End If

        If ChkReuters.Checked = True Then
            ProviderName = "MORNINGSTAR"
            ByBloomberg = True
        End If
        If ChkSandP.Checked = True Then
            ProviderNameSP = "S&P"
            ByBloomberg = True
        End If

        'Time Series ?
        If ChkTS.Checked = True Then
            ByTS = True
        Else
            ByTS = False
        End If

        ' With an empty search box nothing happens, so toggling checkboxes then leaves lstfield
        ' unchanged.
        If Me.txtsearch.Text.Equals("") = False Then
            Me.Cursor = Windows.Forms.Cursors.WaitCursor
            If lstfield.Items.Count > 0 Then
                Try
                    lstfield.Items.Clear()
                Catch ex As Exception

                End Try
            End If
            Dim SearchedList = KeywordSearch(txtsearch.Text)
            For Each Field As ClsDicoItem In SearchedList
                source = UCase(Field.SourceProvider)
                SourceForFamilySearch = Field.Family

                Try


                    If UserProfile.IsZZZView = False Then
                        If Field.Category = "ZZZ" Then
                            Continue For
                        End If
                    End If

                    GoodLegendValue = GoodLegend(Field)

                    ' With ChkTS on and any provider box on, a field qualifies if it is a time
                    ' series or its provider code matches. With ChkTS on and no provider box on,
                    ' only time-series fields qualify. With ChkTS off, only non-time-series fields
                    ' whose provider matches qualify.
                    If ByTS Then
                        If ByBloomberg Then
                            If isAnd Then
                                If Field.IsYearDependent = "4" Or source.Equals(SourceSearch) Or source.Equals(ProviderName) Or source.Equals(ProviderNameSP) Then
                                    If SourceForFamilySearch.Contains(SearchCriteriaCategF) Or SourceForFamilySearch.Contains(SearchCriteriaCategR) Or SourceForFamilySearch.Contains(SearchCriteriaCategM) Then
                                        If lstfield.Items.ContainsKey(Field.FieldId) = False Then
                                            PeriodLabel = GetPeriod(Field.InterimFlag, Field.IsYearDependent)
                                            Dim SourceKey As String = Field.FieldId & "_" & Field.GetFieldName & "_" & Field.Family & "_" & Field.SourceProvider & "_" & Field.Comment & "_" & Field.CategWizard & "_" & PeriodLabel
                                            With Me.lstfield.Items.Add(Field.FieldId, Field.GetFieldName, GoodLegendValue)
                                                .Tag = SourceKey
                                            End With
                                        End If
                                    End If
                                End If
                            Else
                                If Field.IsYearDependent = "4" Or source.Equals(SourceSearch) Or source.Equals(ProviderName) Or source.Equals(ProviderNameSP) Then
                                    If lstfield.Items.ContainsKey(Field.FieldId) = False Then
                                        PeriodLabel = GetPeriod(Field.InterimFlag, Field.IsYearDependent)
                                        Dim SourceKey As String = Field.FieldId & "_" & Field.GetFieldName & "_" & Field.Family & "_" & Field.SourceProvider & "_" & Field.Comment & "_" & Field.CategWizard & "_" & PeriodLabel
                                        With Me.lstfield.Items.Add(Field.FieldId, Field.GetFieldName, GoodLegendValue)
                                            .Tag = SourceKey
                                        End With
                                    End If
                                End If
                            End If
                        Else
                            If Field.IsYearDependent = "4" Then
                                If lstfield.Items.ContainsKey(Field.FieldId) = False Then
                                    PeriodLabel = GetPeriod(Field.InterimFlag, Field.IsYearDependent)
                                    Dim SourceKey As String = Field.FieldId & "_" & Field.GetFieldName & "_" & Field.Family & "_" & Field.SourceProvider & "_" & Field.Comment & "_" & Field.CategWizard & "_" & PeriodLabel
                                    With Me.lstfield.Items.Add(Field.FieldId, Field.GetFieldName, GoodLegendValue)
                                        .Tag = SourceKey
                                    End With
                                End If
                            End If
                        End If
                    Else ' pas TS 
                        If isAnd Then
                            If source.Equals(SourceSearch) Or source.Equals(ProviderName) Or source.Equals(ProviderNameSP) Then
                                If Not Field.IsYearDependent = "4" Then
                                    If SourceForFamilySearch.Contains(SearchCriteriaCategF) Or SourceForFamilySearch.Contains(SearchCriteriaCategR) Or SourceForFamilySearch.Contains(SearchCriteriaCategM) Then
                                        If lstfield.Items.ContainsKey(Field.FieldId) = False Then
                                            PeriodLabel = GetPeriod(Field.InterimFlag, Field.IsYearDependent)
                                            Dim SourceKey As String = Field.FieldId & "_" & Field.GetFieldName & "_" & Field.Family & "_" & Field.SourceProvider & "_" & Field.Comment & "_" & Field.CategWizard & "_" & PeriodLabel
                                            With Me.lstfield.Items.Add(Field.FieldId, Field.GetFieldName, GoodLegendValue)
                                                .Tag = SourceKey
                                            End With
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            If source.Equals(SourceSearch) Or source.Equals(ProviderName) Or source.Equals(ProviderNameSP) Then
                                If Not Field.IsYearDependent = "4" Then
                                    If lstfield.Items.ContainsKey(Field.FieldId) = False Then
                                        PeriodLabel = GetPeriod(Field.InterimFlag, Field.IsYearDependent)
                                        Dim SourceKey As String = Field.FieldId & "_" & Field.GetFieldName & "_" & Field.Family & "_" & Field.SourceProvider & "_" & Field.Comment & "_" & Field.CategWizard & "_" & PeriodLabel
                                        With Me.lstfield.Items.Add(Field.FieldId, Field.GetFieldName, GoodLegendValue)
                                            .Tag = SourceKey
                                        End With
                                    End If
                                End If
                            End If
                        End If

                    End If

                    'ByMST pour WVB reported
                    If ByMST Then
                        If isAnd Then
                            If source.Equals("WVB") And Field.CurrencyConvSource = "MST" Then
                                If SourceForFamilySearch.Contains(SearchCriteriaCategF) Or SourceForFamilySearch.Contains(SearchCriteriaCategR) Or SourceForFamilySearch.Contains(SearchCriteriaCategM) Or SourceForFamilySearch.Contains("#NA") Then
                                    If lstfield.Items.ContainsKey(Field.FieldId) = False Then
                                        PeriodLabel = GetPeriod(Field.InterimFlag, Field.IsYearDependent)
                                        Dim SourceKey As String = Field.FieldId & "_" & Field.GetFieldName & "_" & Field.Family & "_" & Field.SourceProvider & "_" & Field.Comment & "_" & Field.CategWizard & "_" & PeriodLabel
                                        With Me.lstfield.Items.Add(Field.FieldId, Field.GetFieldName, GoodLegendValue)
                                            .Tag = SourceKey
                                        End With
                                    End If
                                End If
                            End If
                        Else

                            If source.Equals("WVB") And Field.CurrencyConvSource = "MST" Then
                                If lstfield.Items.ContainsKey(Field.FieldId) = False Then
                                    PeriodLabel = GetPeriod(Field.InterimFlag, Field.IsYearDependent)
                                    Dim SourceKey As String = Field.FieldId & "_" & Field.GetFieldName & "_" & Field.Family & "_" & Field.SourceProvider & "_" & Field.Comment & "_" & Field.CategWizard & "_" & PeriodLabel
                                    With Me.lstfield.Items.Add(Field.FieldId, Field.GetFieldName, GoodLegendValue)
                                        .Tag = SourceKey
                                    End With
                                End If
                            End If
                        End If
                    End If



                    'ByWVB
                    If ByWVB Then
                        If isAnd Then
                            If source.Equals("WVB") And Not Field.CurrencyConvSource = "MST" Then
                                If SourceForFamilySearch.Contains(SearchCriteriaCategF) Or SourceForFamilySearch.Contains(SearchCriteriaCategR) Or SourceForFamilySearch.Contains(SearchCriteriaCategM) Then
                                    If lstfield.Items.ContainsKey(Field.FieldId) = False Then
                                        PeriodLabel = GetPeriod(Field.InterimFlag, Field.IsYearDependent)
                                        Dim SourceKey As String = Field.FieldId & "_" & Field.GetFieldName & "_" & Field.Family & "_" & Field.SourceProvider & "_" & Field.Comment & "_" & Field.CategWizard & "_" & PeriodLabel
                                        With Me.lstfield.Items.Add(Field.FieldId, Field.GetFieldName, GoodLegendValue)
                                            .Tag = SourceKey
                                        End With
                                    End If
                                End If
                            End If
                        Else
                            If source.Equals("WVB") And Not Field.CurrencyConvSource = "MST" Then
                                If lstfield.Items.ContainsKey(Field.FieldId) = False Then
                                    PeriodLabel = GetPeriod(Field.InterimFlag, Field.IsYearDependent)
                                    Dim SourceKey As String = Field.FieldId & "_" & Field.GetFieldName & "_" & Field.Family & "_" & Field.SourceProvider & "_" & Field.Comment & "_" & Field.CategWizard & "_" & PeriodLabel
                                    With Me.lstfield.Items.Add(Field.FieldId, Field.GetFieldName, GoodLegendValue)
                                        .Tag = SourceKey
                                    End With
                                End If
                            End If
                        End If
                    End If


                Catch ex As Exception

                    ' A failing field is logged and skipped, and the search goes on.
                    EfInternalError(4512, "Dictionary error on Field " & Field.FieldId & "!" & vbCrLf & ex.StackTrace, False)
                End Try
            Next
            Me.Cursor = Windows.Forms.Cursors.Default
            SetSelectionTitle("Search : " & txtsearch.Text & " (" & lstfield.Items.Count & " Fields)")
        End If
    End Sub

    ''' <summary>
    ''' Checking sets every provider box except one, which is cleared, and leaves the reported box
    ''' as it is; unchecking clears all six. Each box that changes fires its own handler, so one
    ''' toggle can run the search several times.
    ''' </summary>
    Private Sub ChkSelectAll_CheckedChanged(sender As Object, e As EventArgs) Handles ChkSelectAll.CheckedChanged
        If ChkSelectAll.Checked Then
            ChkSelectAll.Text = "Unselect All"
            ChkJaltarel.Checked = True
            ChkWvb.Checked = True
            ChkReuters.Checked = False
            ChkSandP.Checked = True
            ChkTS.Checked = True
        Else
            ChkSelectAll.Text = "Select All"
            ChkJaltarel.Checked = False
            ChkWvb.Checked = False
            ChkWVBReported.Checked = False
            ChkReuters.Checked = False
            ChkSandP.Checked = False
            ChkTS.Checked = False
        End If
    End Sub

    Private Sub CmdFilters_Click(sender As Object, e As EventArgs)
        FilterListBySource()

    End Sub

    ''' <summary>
    ''' Each provider or time-series box reruns the current search with the new filters.
    ''' </summary>
    Private Sub ChkJaltarel_CheckedChanged(sender As Object, e As EventArgs) Handles ChkJaltarel.CheckedChanged
        FilterListBySource()
    End Sub



    Private Sub ChkWvb_CheckedChanged(sender As Object, e As EventArgs) Handles ChkWvb.CheckedChanged
        FilterListBySource()
    End Sub
    Private Sub ChkWVBReported_CheckedChanged(sender As Object, e As EventArgs) Handles ChkWVBReported.CheckedChanged
        FilterListBySource()
    End Sub
    Private Sub ChkReuters_CheckedChanged(sender As Object, e As EventArgs) Handles ChkReuters.CheckedChanged
        FilterListBySource()
    End Sub

    Private Sub ChkkSandP_CheckedChanged(sender As Object, e As EventArgs) Handles ChkSandP.CheckedChanged
        FilterListBySource()
    End Sub

    Private Sub ChkTS_CheckedChanged(sender As Object, e As EventArgs) Handles ChkTS.CheckedChanged
        FilterListBySource()
    End Sub

    ''' <summary>
    ''' Same mapping as in FillInList: year-dependence "4" gives "TS" whatever the provider is.
    ''' Three provider codes share "FieldM", and an unknown provider falls back to "Field".
    ''' </summary>
    Private Function GoodLegend(ByRef Field As ClsDicoItem) As String
        GoodLegend = "Field"
        If Field.IsYearDependent = "4" Then ' Is TS
            GoodLegend = "TS"
        ElseIf UCase(Field.SourceProvider) = "WVB" Then
            GoodLegend = "FieldW"
        ElseIf UCase(Field.SourceProvider) = "REUTERS" Or UCase(Field.SourceProvider) = "FACTSET" Or UCase(Field.SourceProvider) = "MORNINGSTAR" Then
            GoodLegend = "FieldM"
        ElseIf UCase(Field.SourceProvider) = "IN" Then
            GoodLegend = "FieldI"
        ElseIf UCase(Field.SourceProvider) = "S&P" Then
            GoodLegend = "FieldS"
        End If
        Return GoodLegend
    End Function

    Private Sub lstfield_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstfield.SelectedIndexChanged

    End Sub

    Private Sub lstSelectField_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstSelectField.SelectedIndexChanged

    End Sub

    Private Sub FormFieldWizard_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' Runs on every close, including after cmdOk has set DialogResult to OK.
        myJob.OutputCancel("", False)
    End Sub
End Class
