' Drives a lookup dialog that resolves a list of names from Excel to codes, one name at a time.
' Load builds a process-wide cache of index, sector and currency lists, restores the filter
' checkboxes, and then runs a first search. Each search runs local company, index, sector and
' currency lookups on worker tasks and may also start an asynchronous Lantetix search, whose rows
' arrive later through BeginInvoke. Choosing a row writes its key into the shared output table at
' the shared index and moves on to the next name. Closing resets that index.
Imports Lantetix.Excel.Common.Business
Imports Lantetix.Excel.Common.IDP
Imports Lantetix.Excel.Common
Imports System.ComponentModel
Imports Lantetix.Excel.Common.Business.RegEfFull
Imports System.Threading.Tasks

''' <summary>
''' Callers must set myJob, xlCompanyList (a 1-based Collection of names) and xlOutputTable (at
''' least xlCompanyList.Count rows) before showing the form, because Load and the add and skip
''' handlers read them straight away.
''' </summary>
Public Class FormCodeLookUp

    ''' <summary>
    ''' Holds the last Lantetix result list, refreshed from InstrumentDetailsList each time Lantetix
    ''' rows are filled.
    ''' </summary>
    Dim AutoCompCompany As Collection
    Public CompanyList As Collection
    Public InitCompleted As Boolean
    Public ModeGuess As Boolean
    ''' <summary>
    ''' Output rows written back to Excel, one per looked-up name. Column 0 receives the chosen
    ''' row's key.
    ''' </summary>
    Public Shared xlOutputTable(,) As String
    ''' <summary>
    ''' Zero-based position in xlCompanyList of the name now being resolved. It is Shared, so it
    ''' survives across form instances, and OnClosing resets it to 0.
    ''' </summary>
    Public Shared index As Integer
    Public xlCompanyList As Collection
    Private Shared ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger("FormCodeLookUp")
    ''' <summary>
    ''' Set by the Lantetix callback. Until the first Lantetix search has finished, the filter and
    ''' instrument-checkbox handlers do not re-run the search.
    ''' </summary>
    Private SearchLantetixCompleted As Boolean
    Public myJob As ClsJob
    ''' <summary>
    ''' Process-wide cache keyed "Index Components", "Index", "Sector" and "Currency". It is filled
    ''' once, on the first Load where it is Nothing, and the Index, Sector and Currency lookups in
    ''' cmdSearch_Click read it.
    ''' </summary>
    Public Shared myAllItems As Collection

    Private Sub FormCodeLookUp_Activated(sender As Object, e As System.EventArgs) Handles MyBase.Activated
        ' The flag is set before Me.Activate, so the Activated event that Activate raises again
        ' skips this block and cannot loop.
        If Not InitCompleted Then
            InitCompleted = True
            Me.Activate()
            InitCompleted = True
        End If
        StopProgressBar(Nothing)
    End Sub


    Private Sub FormCodeLookUp_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        myJob.syncCommandSuccess = False
        OnOpenWindows(Me, myJob, True)

        ' The Click handler is detached while the checkboxes are restored and set. Their
        ' CheckedChanged handlers call cmdSearch.PerformClick, which does nothing while detached,
        ' so only the single search at the end of Load runs.
        RemoveHandler cmdSearch.Click, AddressOf cmdSearch_Click

        ' The Shared cache is built only when it does not yet exist, so server lists are fetched
        ' once per process and later forms reuse them.
        If Not isLantetixIPT() Then
            If IsNothing(myAllItems) Then
                myAllItems = New Collection
                FillIndexComponents()
                FillIndex()
                FillSector()
                FillCurrency()
            End If
        End If
        ' The remembered checkbox states are applied first, and SetFilters may then override them
        ' from the job's InstrumentType. CheckedChanged writes each change back to UserProfile, so
        ' those overrides are remembered too.
        LoadRememberChoiceCL()

        If isLantetixPartner() Then
            FillComboLantetixType()
        End If
        If isInvestmentManager() Then
            chkOnlyCompanies.Checked = False
            chkOnlyCompanies.Visible = False
        End If

        SetFilters()
        ShowFilters(isLantetixPartner())
        ManageColumnViews(isLantetixPartner())
        AddHandler cmdSearch.Click, AddressOf cmdSearch_Click
        ' Runs the initial search for whatever text is already in the search box. An empty or
        ' whitespace box returns at once.
        cmdSearch.PerformClick()
    End Sub


    ''' <summary>
    ''' Maps myJob.InstrumentType to the two checkboxes. For example, "CompanyCode" checks companies
    ''' (when visible) and unchecks instruments. Any value other than ALL, COMPANYCODE or
    ''' INSTRUMENTCODE is treated as a type name to select in the filter combo.
    ''' </summary>
    Private Sub SetFilters()
        If UCase(myJob.InstrumentType).Equals("ALL") Then
            If chkOnlyCompanies.Visible Then
                chkOnlyCompanies.Checked = True
            End If
            chkOnlyInstruments.Checked = True
        ElseIf UCase(myJob.InstrumentType).Equals("COMPANYCODE") Then
            If chkOnlyCompanies.Visible Then
                chkOnlyCompanies.Checked = True
            End If
            chkOnlyInstruments.Checked = False
        ElseIf UCase(myJob.InstrumentType).Equals("INSTRUMENTCODE") Then
            chkOnlyCompanies.Checked = False
            chkOnlyInstruments.Checked = True
        Else
            chkOnlyCompanies.Checked = False
            chkOnlyInstruments.Checked = True
            For Each item As Object In cmbFilterType.Items
                ' Both the combo item and InstrumentType are lowercased here, so the match ignores
                ' case.
                If LCase(item).Equals(LCase(myJob.InstrumentType)) Then
                    ' Selecting an item fires cmbFilterType_SelectedIndexChanged, which forces
                    ' instruments-only unless the item is "All". It starts no search here because
                    ' SearchLantetixCompleted is still False during Load.
                    cmbFilterType.SelectedItem = item
                    Exit For
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' IPT and investment-manager users never see or use the companies checkbox. For others it
    ''' follows the same visibility as the type filter.
    ''' </summary>
    Private Sub ShowFilters(show As Boolean)
        lblFilterType.Visible = show
        cmbFilterType.Visible = show
        If isLantetixIPT() Or isInvestmentManager() Then
            chkOnlyCompanies.Checked = False
            chkOnlyCompanies.Visible = False
        Else
            chkOnlyCompanies.Visible = show
        End If
        chkOnlyInstruments.Visible = show
    End Sub


    ''' <summary>
    ''' For non-partners, the asset class, feed and Bloomberg columns are hidden by setting their
    ''' width to 0 rather than by removing them.
    ''' </summary>
    Private Sub ManageColumnViews(show As Boolean)
        If show Then
            Return
        End If
        colAssetClass.Width = 0
        colFeedName.Width = 0
        colBloombergTicker.Width = 0
    End Sub


    ''' <summary>
    ''' Builds the filter list as "All" followed by each distinct, non-empty Lantetix type name.
    ''' Enum values that share a name, or map to an empty name, add no entry.
    ''' </summary>
    Private Sub FillComboLantetixType()
        cmbFilterType.Items.Clear()
        Dim vType As String = ""
        cmbFilterType.Items.Add("All")

        For Each thisType As Object In [Enum].GetValues(GetType(IDPUtils.LantetixSymbolType))

            vType = IDPUtils.GetLantetixTypeName(thisType)
            If Not String.IsNullOrEmpty(vType) Then
                If Not cmbFilterType.Items.Contains(vType) Then
                    cmbFilterType.Items.Add(vType)
                End If
            End If
        Next
        ' The handler is detached while "All" is selected, so this programmatic selection neither
        ' changes the checkboxes nor triggers a search.
        RemoveHandler cmbFilterType.SelectedIndexChanged, AddressOf cmbFilterType_SelectedIndexChanged
        cmbFilterType.SelectedItem = "All"
        AddHandler cmbFilterType.SelectedIndexChanged, AddressOf cmbFilterType_SelectedIndexChanged
    End Sub


    Private Sub LoadRememberChoiceCL()
        chkOnlyInstruments.Checked = UserProfile.CLrememberInstruments
        chkOnlyCompanies.Checked = UserProfile.CLrememberCompanies
    End Sub

    Private Sub LoadListView()
        cmdSearch.PerformClick()
    End Sub


    ''' <summary>
    ''' On failure nothing is stored under "Index Components", whereas the three methods below store
    ''' an empty Collection under their key.
    ''' </summary>
    Public Sub FillIndexComponents()
        Try
            myAllItems.Add(GetIndexesWithComponents(), "Index Components")
        Catch ex As Exception
            Log.Error("FillIndexComponents", ex)
        End Try
    End Sub


    ''' <summary>
    ''' An empty Collection is stored on failure so that myAllItems("Index") still resolves when
    ''' cmdSearch_Click searches it.
    ''' </summary>
    Public Sub FillIndex()
        Try
            myAllItems.Add(ModServerTables.GetListMarketIndexes, "Index")
        Catch ex As Exception
            Log.Error("FillIndex", ex)
            myAllItems.Add(New Collection, "Index")
        End Try
    End Sub


    Public Sub FillSector()
        Try
            myAllItems.Add(ModServerTables.GetListSectorIndexes, "Sector")
        Catch ex As Exception
            Log.Error("FillSector", ex)
            myAllItems.Add(New Collection, "Sector")
        End Try
    End Sub


    Public Sub FillCurrency()
        Try
            myAllItems.Add(ModServerTables.GetListCurrencyCollection, "Currency")
        Catch ex As Exception
            Log.Error("FillCurrency", ex)
            myAllItems.Add(New Collection, "Currency")
        End Try
    End Sub

    Private Sub cmdSearch_Click(sender As Object, e As EventArgs) Handles cmdSearch.Click
        Try
            If String.IsNullOrWhiteSpace(CompNameSearch.Text) Then
                Return
            End If

            Me.Cursor = Cursors.WaitCursor
            ' Lets the wait cursor paint before the blocking work below.
            System.Windows.Forms.Application.DoEvents()

            AutoCompleteListView.Items.Clear()
            ' Tasks are added in the fixed order company, index, sector, currency. FillResultView
            ' reads them by position 0 to 3 in that order.
            Dim list As New List(Of Task(Of Collection))
            If chkOnlyCompanies.Checked Then

                list.Add(Task.Run(Function() SearchJaltarelInstrument(CompNameSearch.Text, excludeInactive:=chkExcludeInactive.Checked)))
                list.Add(Task.Run(Function() SearchOthers(myAllItems("Index"), CompNameSearch.Text.ToLower)))
                list.Add(Task.Run(Function() SearchOthers(myAllItems("Sector"), CompNameSearch.Text.ToLower)))
                list.Add(Task.Run(Function() SearchOthers(myAllItems("Currency"), CompNameSearch.Text.ToLower)))

            End If
            ' The Lantetix search runs only for partners with instruments checked. Its rows are
            ' added after the company rows from this handler, so a code already listed by the
            ' company search is skipped there.
            If Not GetDisableConnectionWindows() Then
                If isLantetixPartner() AndAlso chkOnlyInstruments.Checked Then
                    Application.UseWaitCursor = True
                    SearchLantetixCompleted = False

                    SearchLantetixInstrument(CompNameSearch.Text, AddressOf FillFromLantetix)
                    ' Waits for the Lantetix callback, polling up to 101 times at 100 ms, which is
                    ' about 10 seconds. The rows themselves are added later, through BeginInvoke,
                    ' once this handler has returned and the UI thread is free.
                    For i = 0 To 100
                        If SearchLantetixCompleted Then
                            Exit For
                        Else
                            Sleep(100)
                        End If
                    Next

                End If
            End If
            ' Blocks until all four local searches finish and then adds their rows. With companies
            ' unchecked the list is empty and nothing is added here.
            If chkOnlyCompanies.Checked Then
                Task.WaitAll(list.ToArray)
                FillResultView(list)
            End If
        Catch ex As Exception
            Log.Error(ex.Message, ex)
        End Try
        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Runs as the Lantetix search callback, possibly off the UI thread. It raises the flag the
    ''' polling loop waits on and queues the list fill onto the UI thread. Any exception from
    ''' BeginInvoke is ignored.
    ''' </summary>
    Private Sub FillFromLantetix()
        SearchLantetixCompleted = True

        Try
            Me.BeginInvoke(New MethodInvoker(AddressOf FillLantetixListView))
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Turns each Lantetix result into a row keyed by its display code. That key later becomes the
    ''' value written to Excel, so the code chosen here is what the user commits.
    ''' </summary>
    Private Sub FillLantetixListView()
        AutoCompCompany = InstrumentDetailsList
        If IsNothing(AutoCompCompany) Then Application.UseWaitCursor = False : Exit Sub
        Dim listView As ListViewItem
        Dim code As String
        Dim type As String
        Dim CountryIcon As String
        Try
            For Each myCompany As ClsCompany In AutoCompCompany
                code = myCompany.Code
                type = IDPUtils.GetLantetixTypeName(myCompany.LantetixType)
                Dim infInst As New LantetixInstrument(code)
                ' The raw code is replaced by its ticker form. For investment managers with
                ' ConvertGalsatoCode off, galsato_key is used instead.
                code = infInst.GetCodeTicker()
                If isInvestmentManager() Then
                    If Not UserProfile.ConvertGalsatoCode Then
                        code = myCompany.galsato_key
                    End If
                End If
                ' Rows without a code are dropped, and so are codes already present, including
                ' codes added earlier by the company search.
                If String.IsNullOrEmpty(code) OrElse Me.AutoCompleteListView.Items.ContainsKey(code) Then Continue For
                CountryIcon = "myIcon"

                ' Applies the type filter. A null selection or "All" keeps every type, and
                ' otherwise only rows whose type name equals the selected item are kept.
                If (Not IsNothing(cmbFilterType.SelectedItem)) AndAlso (Not cmbFilterType.SelectedItem.Equals("All")) AndAlso (Not type = cmbFilterType.SelectedItem) Then Continue For

                listView = AutoCompleteListView.Items.Add(code, myCompany.Name, CountryIcon)
                listView.SubItems.Add(type)
                listView.SubItems.Add(code)
                listView.SubItems.Add(myCompany.Isin)
                listView.SubItems.Add(LantetixInstrument.GetFeedDescription(myCompany.LantetixFeedId))
                listView.SubItems.Add(myCompany.bloomberg_ticker)

            Next
            AutoCompleteListView.Visible = True
            AutoCompleteListView.Refresh()
            AutoCompleteListView.Focus()
            Me.Refresh()
        Catch ex As Exception
            Log.Debug(ex)
        Finally
            ' When exactly one row remains, it is preselected, so Enter or Tab commits it at once.
            If AutoCompleteListView.Items.Count = 1 Then
                AutoCompleteListView.Items(0).Selected = True
            End If
        End Try
        Application.UseWaitCursor = False
    End Sub

    ''' <summary>
    ''' Returns when no tasks were queued, which happens when companies are unchecked. Otherwise all
    ''' four results exist, because the tasks are always added together.
    ''' </summary>
    Private Sub FillResultView(taskList As List(Of Task(Of Collection)))

        If taskList.Count = 0 Then Return
        Dim listView As ListViewItem

        Dim collectionCompany As Collection = taskList(0).Result
        Dim collectionIndex As Collection = taskList(1).Result
        Dim collectionSector As Collection = taskList(2).Result
        Dim collectionCurrency As Collection = taskList(3).Result

        FillOneCollection(listView, collectionCompany, "Company")
        FillOneCollection(listView, collectionIndex, "Index")
        FillOneCollection(listView, collectionSector, "Sector")
        FillOneCollection(listView, collectionCurrency, "Currency")

    End Sub

    ''' <summary>
    ''' Company rows get a flag icon "drap_&lt;Country&gt;.png" (or "myIcon" when Country is empty),
    ''' a blank feed column, and are deduplicated by code. Every other type adds one row per string,
    ''' with the string as both key and text, and no duplicate check.
    ''' </summary>
    Private Sub FillOneCollection(ByRef listView As ListViewItem, collection As Collection, type As String)
        If type.Equals("Company") Then
            If Not chkOnlyCompanies.Checked Then Exit Sub
            If IsNothing(collection) Then Exit Sub
            For Each myCompany As ClsCompany In collection
                Dim code As String = myCompany.Code
                If String.IsNullOrEmpty(code) OrElse Me.AutoCompleteListView.Items.ContainsKey(code) Then Continue For
                Dim CountryIcon = "myIcon"
                If Not String.IsNullOrEmpty(myCompany.Country) Then
                    CountryIcon = "drap_" & myCompany.Country & ".png"
                End If
                listView = AutoCompleteListView.Items.Add(code, myCompany.Name, CountryIcon)
                listView.SubItems.Add(type)
                listView.SubItems.Add(code)
                listView.SubItems.Add(myCompany.Isin)
                listView.SubItems.Add("")
                listView.SubItems.Add(myCompany.bloomberg_ticker)

            Next
        Else
            For Each item As String In collection
                listView = AutoCompleteListView.Items.Add(item, item, "")
                listView.SubItems.Add(type)
                listView.SubItems.Add("")
                listView.SubItems.Add("")
                listView.SubItems.Add("")
                listView.SubItems.Add("")
            Next
        End If


    End Sub


    ''' <summary>
    ''' Case-insensitive substring match, because the caller already lowercases searchText and each
    ''' item is lowercased here. For example, searchText "eur" keeps an item "EUR" and an item
    ''' "Europe 50". Matches are keyed by the item itself.
    ''' </summary>
    Public Function SearchOthers(coll As Collection, searchText As String) As Collection
        Dim tmpSearchResult As Collection = New Collection

        For Each item As String In coll
            If item.ToLower.Contains(searchText) Then
                tmpSearchResult.Add(item, item)
            End If
        Next
        Return tmpSearchResult
    End Function

    Private Sub CompNameSearch_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles CompNameSearch.KeyDown
        If e.KeyCode = Keys.Enter AndAlso Not String.IsNullOrWhiteSpace(CompNameSearch.Text) Then
            cmdSearch.PerformClick()
        End If
    End Sub

    Private Sub AutoCompleteListView_DoubleClick(sender As Object, e As EventArgs) Handles AutoCompleteListView.DoubleClick
        If AutoCompleteListView.SelectedItems.Count > 0 Then
            AddCompanyFromAutoComp.PerformClick()
        End If

    End Sub
    Private Sub AutoCompleteListView_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles AutoCompleteListView.KeyDown
        If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Tab Then
            If AutoCompleteListView.SelectedItems.Count > 0 Then
                AddCompanyFromAutoComp.PerformClick()
            End If
        ElseIf e.KeyCode = Keys.Escape Then

            AutoCompleteListView.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Commits the selected row for the current name. Its key goes to xlOutputTable(index, 0),
    ''' Excel is updated, and the dialog then either loads the next name or closes.
    ''' </summary>
    Private Sub AddCompanyFromAutoComp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddCompanyFromAutoComp.Click
        Try
            If AutoCompleteListView.SelectedItems.Count > 0 Then
                xlOutputTable(index, 0) = AutoCompleteListView.SelectedItems(0).Name

                index = index + 1
                ' The job is marked ended and successful only when the last name has been
                ' resolved. For example, with Count 3 this happens on the third commit, when index
                ' goes from 2 to 3.
                If index = xlCompanyList.Count Then
                    myJob.CodeLookUpEndJob = True
                    myJob.syncCommandSuccess = True
                End If

                ExcelUpdateCell(myJob, xlOutputTable)
                If index < xlCompanyList.Count Then
                    AutoCompCompany = Nothing
                    ' xlCompanyList is a 1-based Collection, so the zero-based index i maps to
                    ' item i + 1. After the first commit index is 1, and the search text becomes
                    ' item 2, the second name.
                    CompNameSearch.Text = xlCompanyList(index + 1)
                    LoadListView()
                Else
                    Me.Close()
                    SendLogToServer("EXCEL_CodeLookUp_2.0", CStr(xlCompanyList.Count) + " companies", "")
                End If
            Else
                ' With nothing selected, nothing is written: focus returns to the search box and
                ' an alert sounds.
                CompNameSearch.Select()
                SoundAlert()
            End If
        Catch ex As Exception
            Log.Error("AddCompanyFromAutoComp_Click", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Sets each hovered row's tooltip from CompanyGetDetails, using the row key. GetItemAt returns
    ''' Nothing over empty space, which leaves the tooltip untouched.
    ''' </summary>
    Private Sub AutoCompleteListView_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles AutoCompleteListView.MouseMove

        AutoCompleteListView.ShowItemToolTips = True
        Dim listview As New ListViewItem
        Try

            listview = AutoCompleteListView.GetItemAt(e.X, e.Y)
        Catch ex As Exception
        End Try

        If Not IsNothing(listview) Then
            listview.ToolTipText = CompanyGetDetails(listview.Name)
        End If

    End Sub

    ''' <summary>
    ''' Any specific type implies instruments only, so companies are unchecked and instruments
    ''' checked. Unchecking companies fires chkOnlyCompanies_CheckedChanged, which runs its own
    ''' search.
    ''' </summary>
    Private Sub cmbFilterType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbFilterType.SelectedIndexChanged
        If Not cmbFilterType.SelectedItem = "All" Then
            If chkOnlyCompanies.Checked Then
                chkOnlyCompanies.Checked = False
            End If
            If Not chkOnlyInstruments.Checked Then
                chkOnlyInstruments.Checked = True
            End If
        End If
        ' Re-runs the search only after a Lantetix search has completed at least once.
        If SearchLantetixCompleted Then
            cmdSearch.PerformClick()
        End If
    End Sub

    Private Sub chkOnlyInstruments_CheckedChanged(sender As Object, e As EventArgs) Handles chkOnlyInstruments.CheckedChanged
        UserProfile.CLrememberInstruments = chkOnlyInstruments.Checked
        If SearchLantetixCompleted Then
            cmdSearch.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Unlike the instruments checkbox, this always searches once the Click handler is attached.
    ''' During Load that handler is detached, so the call does nothing there.
    ''' </summary>
    Private Sub chkOnlyCompanies_CheckedChanged(sender As Object, e As EventArgs) Handles chkOnlyCompanies.CheckedChanged
        UserProfile.CLrememberCompanies = chkOnlyCompanies.Checked
        cmdSearch.PerformClick()
    End Sub

    Private Sub chkExcludeInactive_CheckedChanged(sender As Object, e As EventArgs) Handles chkExcludeInactive.CheckedChanged
        cmdSearch.PerformClick()
    End Sub

    ''' <summary>
    ''' Each header click flips the sort direction, whichever column was clicked, and then sorts
    ''' that column as text.
    ''' </summary>
    Private Sub AutoCompleteListView_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles AutoCompleteListView.ColumnClick
        If AutoCompleteListView.Sorting = Windows.Forms.SortOrder.Ascending Then
            AutoCompleteListView.Sorting = Windows.Forms.SortOrder.Descending
        Else
            AutoCompleteListView.Sorting = Windows.Forms.SortOrder.Ascending
        End If
        AutoCompleteListView.ListViewItemSorter = New ClsListViewItemCompare(e.Column, AutoCompleteListView.Sorting, "string")
    End Sub


    ''' <summary>
    ''' Moves past the current name without writing to xlOutputTable, using the same 1-based offset
    ''' as the add path. It does not set CodeLookUpEndJob or syncCommandSuccess when the list runs
    ''' out.
    ''' </summary>
    Private Sub cmdSkip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSkip.Click
        index = index + 1
        If index < xlCompanyList.Count Then
            CompNameSearch.Text = xlCompanyList(index + 1)
            cmdSearch.PerformClick()
        Else
            Close()
            SendLogToServer("EXCEL_CodeLookUp_2.0", CStr(xlCompanyList.Count) + " companies", "")
        End If
    End Sub


    ''' <summary>
    ''' Marks the job unsuccessful before closing. OnClosing still resets the index and runs
    ''' LaunchPostMarco.
    ''' </summary>
    Private Sub CmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        myJob.syncCommandSuccess = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' The search box shows a placeholder while empty and unfocused. Focus clears it only when the
    ''' text is exactly the placeholder, so user text is kept.
    ''' </summary>
    Private Sub CompNameSearch_GotFocus(sender As Object, e As EventArgs) Handles CompNameSearch.GotFocus
        If CompNameSearch.Text.Equals("Company Name/EfCode/Isin/Ticker ...") Then
            CompNameSearch.Text = ""
        End If
    End Sub

    Private Sub CompNameSearch_LostFocus(sender As Object, e As EventArgs) Handles CompNameSearch.LostFocus
        If CompNameSearch.Text.Equals("") Then
            CompNameSearch.Text = "Company Name/EfCode/Isin/Ticker ..."
        End If
    End Sub

    Private Sub FormCodeLookUp_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' KeyPreview is on, so Enter from any control comes here first. It commits only when a
        ' list row is selected and the search box does not have focus.
        If e.KeyData = Keys.Enter AndAlso Not CompNameSearch.Focused Then
            AutoCompleteListView_KeyDown(sender, e)
            e.SuppressKeyPress = True
        ElseIf e.KeyData = Keys.Escape Then
            myJob.syncCommandSuccess = False
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Every close path ends here, whether add, skip, cancel or Escape. Resetting the Shared index
    ''' makes the next lookup start at the first name, and LaunchPostMarco runs whether or not the
    ''' job succeeded.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As CancelEventArgs)
        ' save our values
        index = 0
        LaunchPostMarco(myJob)
        MyBase.OnClosing(e)
    End Sub

End Class
