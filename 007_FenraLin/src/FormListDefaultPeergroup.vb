' Lets the user search for a company, fetch its default peer group for the option chosen in
' PeersSelection, collect the unique results in a selection list, and hand that list to a download
' for the shared myJob. Control flows from the search box through FillAutoComList, which either
' fills the box directly or shows AutoCompleteListView for a pick via FillCompany. AddButton_Click
' then splits the box text, fetches the peer group and merges it into UniversSelection.
' DownloadList turns the selection into myJob.EfCodeList through SetUniverse, launches the
' download, flags success and closes. Tab moves between controls in a fixed order set by
' mapNextControl, because ProcessDialogKey gives up the default Tab handling.
Imports System.ComponentModel
Imports Lantetix.Excel.Common

Public Class FormListDefaultPeergroup
    Private ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger("FormListDefaultPeergroup")
    ''' <summary>
    ''' Maps a control's Name to the control that Tab selects next; it is filled once by
    ''' LoadMapNextControl and read by NextControl.
    ''' </summary>
    Private mapNextControl As Dictionary(Of String, System.Windows.Forms.Control) = New Dictionary(Of String, System.Windows.Forms.Control)

    Public myJob As ClsJob

    Private AutoCompCompany As Collection
    ''' <summary>
    ''' Holds the box text saved on focus so LostFocus can restore it, and the display name set by
    ''' AddButton_Click, which DownloadList passes on as the download's name.
    ''' </summary>
    Private companySearch As String

#Region "Formulaire Initialization"

    Private Sub FormListDefaultPeergroup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Only DownloadList sets this back to True, after a download is launched, so closing any
        ' other way leaves it False.
        myJob.syncCommandSuccess = False ' Reset to False

        ModSettings.OnOpenWindows(Me, myJob, True)

        PeersSelection.SelectedIndex = 0
        ' Empty list
        UniversSelection.Items.Clear()

        If Not myJob.EfCodeList Is Nothing AndAlso myJob.EfCodeList.Count > 0 Then
            TXTSeachCompDefPG.Text = myJob.EfCodeList(1)
        Else
            ' FillAutoComList compares against this exact placeholder and skips the search, so
            ' both strings must stay identical.
            TXTSeachCompDefPG.Text = "Enter a Company Name, Code, ISIN or Ticker"
        End If

        ' Resize the autocomplete list. By default the list is hidden
        AutoCompleteListView.Size = New System.Drawing.Size(301, 110)

        LoadMapNextControl()
    End Sub

    Private Sub FormListDefaultPeergroup_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        StopProgressBar(Nothing)
    End Sub

    Private Sub TXTSeachCompDefPG_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXTSeachCompDefPG.GotFocus
        ' Clearing on focus and restoring in LostFocus when nothing was typed brings the previous
        ' text or placeholder back.
        companySearch = TXTSeachCompDefPG.Text
        TXTSeachCompDefPG.Text = ""
    End Sub

    Private Sub TXTSeachCompDefPG_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXTSeachCompDefPG.LostFocus
        If TXTSeachCompDefPG.Text.Length < 1 Then TXTSeachCompDefPG.Text = companySearch
    End Sub


#End Region

    Private Sub BtnSearchDefPG_Click(sender As Object, e As System.EventArgs) Handles BtnSearchDefPG.Click
        FillAutoComList()
    End Sub

#Region "Company search"
    Private Sub FillAutoComList()
        ' Stops the placeholder itself from being sent as a search term.
        If "Enter a Company Name, Code, ISIN or Ticker".Equals(TXTSeachCompDefPG.Text) Then Exit Sub

        AutoCompCompany = SearchJaltarelInstrument(TXTSeachCompDefPG.Text, False)
        AutoCompleteListView.Items.Clear()

        If Not IsNothing(AutoCompCompany) Then
            Dim company As ClsCompany

            ' Collection indexing is 1-based, so AutoCompCompany(1) is the only match; it is
            ' written straight into the box and no list is shown.
            If AutoCompCompany.Count = 1 Then
                ToggleVisibility(True)
                company = AutoCompCompany(1)
                TXTSeachCompDefPG.Text = company.Code & " - " & company.Name
            ElseIf AutoCompCompany.Count = 0 Then
                ToggleVisibility(True)
                Beep()
            Else
                For Each o As ClsCompany In AutoCompCompany
                    ' Items are keyed by company code, so a duplicate code is skipped and
                    ' FillCompany can look the company up again by that key.
                    If Not AutoCompleteListView.Items.ContainsKey(o.Code) Then
                        If Not o.IsActive Then
                            'Setting inactive companies in gray
                            AutoCompleteListView.Items.Add(o.Code, o.Name, "drap_" & o.Country & ".png").ForeColor = Color.Gray
                        Else
                            AutoCompleteListView.Items.Add(o.Code, o.Name, "drap_" & o.Country & ".png")
                        End If
                    End If
                Next
                ' Passing False shows the autocomplete list and hides the peer options and add
                ' button.
                ToggleVisibility(False)
                AutoCompleteListView.Refresh()
                AutoCompleteListView.Focus()
                ' Preselecting the first row lets Enter or Tab in the list pick it at once.
                AutoCompleteListView.Items(0).Selected = True
            End If
        Else
            ToggleVisibility(True)
            Beep()
        End If
    End Sub

    Private Sub TXTSeachCompDefPG_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TXTSeachCompDefPG.KeyDown
        If e.KeyCode = Keys.Enter Then BtnSearchDefPG.PerformClick()
    End Sub

    Private Sub LVIDefPG_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AutoCompleteListView.DoubleClick
        FillCompany()
    End Sub

    Private Sub FillCompany()
        ' Needs a selected row, and uses the row's Name, which is the company code, as the key
        ' into AutoCompCompany.
        Dim company As ClsCompany = AutoCompCompany(AutoCompleteListView.SelectedItems(0).Name)
        TXTSeachCompDefPG.Text = company.Code & " - " & company.Name
        AutoCompleteListView.Items.Clear()
        ToggleVisibility(True)
        PeersSelection.Select()
    End Sub
#End Region

#Region "Download List"
    '***********************************************************
    'Subroutine to setup the list to get
    '***********************************************************
    Private Sub SetUniverse()
        ' The code list is rebuilt from scratch from the current selection on every download.
        myJob.EfCodeList.Clear()

        For Each cItem As ListViewItem In UniversSelection.Items
            Dim company As ClsCompany = New ClsCompany()
            Try
                company.Code = cItem.Name
                ' SubItems(0) is the item's own text (the name), and 1 to 3 are ISIN, ticker and
                ' country in the order FillCompanyList adds them; in codes-only mode only Code is
                ' set.
                If Not myJob.EfCodeDldOnly Then
                    company.Name = cItem.SubItems(0).Text
                    company.Isin = cItem.SubItems(1).Text
                    company.Ticker = cItem.SubItems(2).Text
                    company.Country = cItem.SubItems(3).Text
                End If
            Catch ex As Exception
                ' A failing item is only logged, and the company is still added with whatever
                ' fields were set before the error.
                Log.Debug(ex)
            End Try
            myJob.EfCodeList.Add(company)
        Next
    End Sub
#End Region

#Region "Manage Universe"
    Private Sub ChangeTitleUniverseSelection()
        If UniversSelection.Items.Count > 0 Then
            ' With 3 items the label reads "My Selection - 3 Companies", and with 1 item "My
            ' Selection - 1 Company".
            LabelUniversSelection.Text = "My Selection - " & UniversSelection.Items.Count
            If UniversSelection.Items.Count = 1 Then
                LabelUniversSelection.Text += " Company"
            Else
                LabelUniversSelection.Text += " Companies"
            End If
        Else
            LabelUniversSelection.Text = "My Selection"
        End If
    End Sub

    Public Sub FillCompanyList(coll As Collection)
        Dim newLItem As Object
        Dim fIsin As String
        Dim fCountry As String
        Dim ftkr As String

        For Each o As ClsCompany In coll
            ' Keying by code means a company returned by several peer-group fetches is listed
            ' once, and results are merged into the selection rather than replacing it.
            If Not UniversSelection.Items.ContainsKey(o.Code) Then
                newLItem = UniversSelection.Items.Add(o.Code, o.Name, "drap_" & o.Country & ".png")

                ' Missing values become empty strings so the three sub-items always exist in a
                ' fixed order for SetUniverse.
                fIsin = If(IsNothing(o.Isin), String.Empty, o.Isin)
                ftkr = If(IsNothing(o.Ticker), String.Empty, o.Ticker)
                fCountry = If(IsNothing(o.Country), String.Empty, o.Country)
                newLItem.SubItems.AddRange(New String() {fIsin, ftkr, fCountry})
            End If
        Next
    End Sub

    Private Sub AddButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddCompanies.Click
        Cursor = Cursors.WaitCursor
        Dim f = TXTSeachCompDefPG.Text
        Dim searchCode As String
        Dim coll As Collection

        Dim sep As Integer = f.IndexOf(" - ")
        If sep >= 0 Then
            ' Text set by FillCompany looks like "ABC - Acme". Cutting at the first " - " gives
            ' "ABC " with its trailing space, and the text after the separator leaves "Acme".
            searchCode = f.Substring(0, sep + 1)
            companySearch = f.Substring(sep + 3)
        Else
            ' Text without the " - " separator is used as both the code and the display name.
            searchCode = f
            companySearch = f
        End If

        ' If the text has no separator, the raw typed text goes out as the code together with the
        ' chosen peer option.
        coll = ModPeerGroup.GetDefPGNew(searchCode, PeersSelection.SelectedItem)
        FillCompanyList(coll)
        Cursor = Cursors.Default
        ' force the text of search company TextBox to EmptyString
        TXTSeachCompDefPG.Text = ""
        Refresh()
        ChangeTitleUniverseSelection()
        btnDownload.Select()
    End Sub

    Private Sub AutoComplete_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles AutoCompleteListView.KeyDown
        ' Enter or Tab takes the selected match; Escape hides the list and brings back the peer
        ' controls without changing the box.
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Tab Then

            FillCompany()
        ElseIf e.KeyCode = Keys.Escape Then

            ToggleVisibility(True)
        End If
    End Sub
#End Region

    Private Sub DownloadList(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDownload.Click

        If UniversSelection.Items.Count = 0 Then
            Beep()
        Else
            ' Captured before SetUniverse; it is the display name from the last add, or the text
            ' saved when the box got focus.
            Dim Name = companySearch
            SetUniverse()
            ' Launches and closes only when the rebuilt list holds at least one company.
            If myJob.EfCodeList.Count <> 0 Then
                LaunchDownloadListEndThead(myJob, "PeerGroup", Name)

                myJob.syncCommandSuccess = True
                Close()
            End If

        End If

    End Sub
    Private Sub UniversSelection_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UniversSelection.KeyDown
        ' A nonzero count converts to True.
        If UniversSelection.SelectedItems.Count Then
            If (e.KeyCode = Keys.Delete) Or (e.KeyCode = Keys.Back) Then
                ' The loop count is fixed at the start and index 0 of the shrinking selection is
                ' removed each time, so every selected item goes.
                For i As Integer = 0 To UniversSelection.SelectedItems.Count - 1
                    UniversSelection.Items.Remove(UniversSelection.SelectedItems(0))
                Next
            End If

        End If
        ChangeTitleUniverseSelection()
    End Sub

    ''' <summary>
    ''' Show Tooltip of ListView
    ''' </summary>
    Private Sub CompanyListView_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles UniversSelection.MouseMove
        ' GetItemAt returns Nothing away from any item, so the tooltip is set only when the
        ' pointer is over a row; details are fetched on every move.
        UniversSelection.ShowItemToolTips = True
        Dim item As New ListViewItem

        Try
            item = UniversSelection.GetItemAt(e.X, e.Y)
        Catch ex As Exception
            ' tooltip won't be shown when mouse out of items
        End Try

        If Not IsNothing(item) Then item.ToolTipText = CompanyGetDetails(item.Name)
    End Sub

    Private Sub RemoveAll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveAll.Click
        UniversSelection.Items.Clear()
        ChangeTitleUniverseSelection()
    End Sub

    Private Sub ToggleVisibility(visible As Boolean)
        ' The argument means the peer controls are visible, and the autocomplete list always takes
        ' the opposite state.
        AutoCompleteListView.Visible = Not visible
        PeersSelection.Visible = visible

        btnAddCompanies.Visible = visible
    End Sub

    Private Sub NextControl()
        If mapNextControl.ContainsKey(Me.ActiveControl.Name) Then
            mapNextControl(Me.ActiveControl.Name).Select()
        Else
            ' Controls missing from the map fall back to the form's normal tab order.
            Me.SelectNextControl(Me.ActiveControl, True, True, True, True)
        End If
    End Sub

    Private Sub LoadMapNextControl()
        ' Map entries are added once; a second Load would otherwise throw on a duplicate key.
        If mapNextControl.Count > 0 Then
            Return
        End If
        mapNextControl.Add(UniversGroup.Name, TXTSeachCompDefPG)
        mapNextControl.Add(TXTSeachCompDefPG.Name, BtnSearchDefPG)
        mapNextControl.Add(BtnSearchDefPG.Name, PeersSelection)
        mapNextControl.Add(PeersSelection.Name, btnAddCompanies)
        mapNextControl.Add(btnAddCompanies.Name, btnRemoveAll)
        mapNextControl.Add(btnRemoveAll.Name, btnDownload)
        mapNextControl.Add(btnDownload.Name, TXTSeachCompDefPG)
    End Sub

    ''' <summary>
    ''' Handles KeyDown despite its name, and receives Tab only because ProcessDialogKey does not
    ''' consume it.
    ''' </summary>
    Private Sub FormListDefaultPeergroup_KeyPress(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Tab Then
            NextControl()
        ElseIf e.KeyCode = Keys.Escape Then
            ' Escape closes without the success flag, so callers can tell it apart from a
            ' completed download.
            myJob.syncCommandSuccess = False
            Close()
        End If
    End Sub

    Protected Overrides Function ProcessDialogKey(keyData As System.Windows.Forms.Keys) As Boolean
        ' Returning False skips the default Tab focus change so the key reaches the KeyDown
        ' handlers and NextControl.
        If (keyData = Keys.Tab) Then
            Return False
        End If

        'Now let the normal processing occur...
        Return MyBase.ProcessDialogKey(keyData)
    End Function

    Private Sub FormListDefaultPeergroup_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' Runs on every close, whether after a download or after Escape.
        LaunchPostMarco(myJob)
    End Sub

    Private Sub ChkEfCodes_CheckedChanged(sender As Object, e As EventArgs) Handles chkEfCodes.CheckedChanged
        ' SetUniverse reads this flag to decide whether to copy anything beyond the code.
        myJob.EfCodeDldOnly = chkEfCodes.Checked
    End Sub

End Class
