Imports System.ComponentModel
Imports Lantetix.Excel.Common.Business

Partial Public Class FormTSWizard
    Inherits System.Windows.Forms.Form

    Private Enum DateEnd
        <Description("Today")>
        Today
        <Description("Yesterday")>
        Yesterday
        <Description("Current Year Start")>
        CurrentYear
        <Description("Current Month Start")>
        CurrentMonth
        <Description("Current Week Start")>
        CurrentWeek
        <Description("Manual Date")>
        ManualDate
    End Enum

    ''' <summary>
    ''' When the user leaves the box without picking an item, the typed text is upper-cased and
    ''' matched first as a currency code, then as a currency name. Anything that matches neither
    ''' falls back to the "LOCAL" entry, so the box is never left without a selection.
    ''' </summary>
    Private Sub cmbCurrency_Leave(sender As Object, e As EventArgs) Handles cmbCurrency.Leave
        If cmbCurrency.SelectedItem Is Nothing Then
            Dim CurrencyInfo As CurrencyItem = CurrencyItem.getCurrencyItemBycode(UCase(cmbCurrency.Text))
            If CurrencyInfo Is Nothing Then
                'check if currency name is written
                CurrencyInfo = CurrencyItem.getCurrencyItemByName(UCase(cmbCurrency.Text))
            End If
            If CurrencyInfo Is Nothing Then
                cmbCurrency.SelectedItem = CurrencyItem.getCurrencyItemBycode("LOCAL")
            Else
                cmbCurrency.SelectedItem = CurrencyInfo
            End If
        End If
    End Sub

    Private Sub cmbOutputLocation_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbOutputLocation.SelectedIndexChanged
        ' The warning label is shown only while the active worksheet is the chosen output.
        If cmbOutputLocation.SelectedItem.Value = OutputLocation.ActiveWorkSheet Then
            lblWarningActiveSheet.Visible = True
        Else
            lblWarningActiveSheet.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The up and down buttons share one routine for the universe list, and the Boolean picks the
    ''' direction.
    ''' </summary>
    Private Sub ButtonUpUnivers_Click(sender As System.Object, e As System.EventArgs) Handles ButtonUpUnivers.Click
        SortUpDown_listView(True, UniverseSelection)
    End Sub

    Private Sub ButtonDownUnivers_Click(sender As System.Object, e As System.EventArgs) Handles ButtonDownUnivers.Click
        SortUpDown_listView(False, UniverseSelection)
    End Sub

#Region "Step one: the instruments"

    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        FillAutoCompleteListView()
    End Sub

    ''' <summary>
    ''' The prompt lives in the box itself: it goes on focus and comes back when the box is left
    ''' blank.
    ''' </summary>
    Private Sub txtCompanySearch_GotFocus(sender As Object, e As EventArgs) Handles txtCompanySearch.GotFocus
        If txtCompanySearch.Text = SEARCH_PROMPT Then txtCompanySearch.Text = ""
    End Sub

    Private Sub txtCompanySearch_LostFocus(sender As Object, e As EventArgs) Handles txtCompanySearch.LostFocus
        If String.IsNullOrWhiteSpace(txtCompanySearch.Text) Then txtCompanySearch.Text = SEARCH_PROMPT
    End Sub

    Private Sub AutoCompleteListView_DoubleClick(sender As Object, e As EventArgs) Handles AutoCompleteListView.DoubleClick
        AddSelectedInstrument()
    End Sub

    ''' <summary>
    ''' While the results are listed, the filter and the list links are hidden, as in the Quick
    ''' Report wizard.
    ''' </summary>
    Private Sub AutoCompleteListView_VisibleChanged(sender As Object, e As EventArgs) Handles AutoCompleteListView.VisibleChanged
        chkExcludeInactive.Visible = Not AutoCompleteListView.Visible
        linkBrowseList.Visible = chkExcludeInactive.Visible
        linkBrowseIndexConstituents.Visible = False
    End Sub

    Private Sub btnRemoveAll_Click(sender As Object, e As EventArgs) Handles btnRemoveAll.Click
        CleanSelectedCompanies()
    End Sub

    Private Sub linkBrowseList_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkBrowseList.LinkClicked
        ShowBrowseList()
    End Sub

    Private Sub ShowBrowseList()
        TestShowDialogOk()
        FormBrowseLists.AddCompaniesFromList = AddressOf AddCompaniesFromMyList
        FormBrowseLists.TypeOfList = FormBrowseLists.TypeList.MyLists
        FormBrowseLists.ShowDialog(Me)
    End Sub

    Private Sub linkBrowseIndexConstituents_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkBrowseIndexConstituents.LinkClicked
        TestShowDialogOk()
        FormBrowseLists.AddCompaniesFromList = AddressOf AddIndexConstituents
        FormBrowseLists.TypeOfList = FormBrowseLists.TypeList.IndexConstituents
        FormBrowseLists.ShowDialog(Me)
    End Sub

    ''' <summary>
    ''' Ctrl+A selects every instrument; Delete or Backspace removes the selected ones.
    ''' </summary>
    Private Sub UniverseSelection_KeyDown(sender As Object, e As KeyEventArgs) Handles UniverseSelection.KeyDown
        If e.Modifiers = Keys.Control AndAlso e.KeyCode = Keys.A Then
            For Each item As ListViewItem In UniverseSelection.Items
                item.Selected = True
            Next
        ElseIf e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back Then
            For Each item As ListViewItem In UniverseSelection.SelectedItems.Cast(Of ListViewItem)().ToList()
                UniverseSelection.Items.Remove(item)
            Next
            myTsOption.TSListActivated = False
            ChangeTitleUniverseSelection()
        End If
    End Sub

#End Region

#Region "Moves between the steps"

    Private Sub btnGoToStepTwo_Click(sender As Object, e As EventArgs) Handles btnGoToStepTwo.Click
        GotoStepTwo()
    End Sub

    Private Sub btnGoToStepThree_Click(sender As Object, e As EventArgs) Handles btnGoToStepThree.Click
        GotoStepThree()
    End Sub

    Private Sub btnBackToStepOne_Click(sender As Object, e As EventArgs) Handles btnBackToStepOne.Click
        GotoStepOne()
    End Sub

    Private Sub btnBackToStepTwo_Click(sender As Object, e As EventArgs) Handles btnBackToStepTwo.Click
        GotoStepTwo()
    End Sub

    Private Sub LinkTitleOne_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkTitleOne.LinkClicked
        GotoStepOne()
    End Sub

    Private Sub LinkTitleTwo_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkTitleTwo.LinkClicked
        GotoStepTwo()
    End Sub

    Private Sub LinkTitleThree_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkTitleThree.LinkClicked
        GotoStepThree()
    End Sub

    Private Sub GenerateTS_Click(sender As Object, e As EventArgs) Handles GenerateTS.Click
        GenerateTimeSeries()
    End Sub

    ''' <summary>
    ''' Closing the wizard without Generate cancels the job through ModMain.CancelJobThread, on its
    ''' own thread, as the Quick Report wizard does.
    ''' </summary>
    Private Sub FormTSWizard_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        If DialogResult = DialogResult.OK OrElse IsNothing(myJob) Then Return
        Dim threadDispose As New Threading.Thread(Sub() ModMain.CancelJobThread(Me.myJob))
        threadDispose.Name = "Thread Cancel of TS"
        threadDispose.Start()
    End Sub

#End Region

#Region "Keyboard"

    ''' <summary>
    ''' Keys are routed by the current step, as in the Quick Report wizard.
    ''' </summary>
    Private Sub FormTSWizard_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case _wizardStep
            Case ModEnumHelper.WizardStep.One : StepOneKeyDown(e)
            Case ModEnumHelper.WizardStep.Two : StepTwoKeyDown(e)
            Case ModEnumHelper.WizardStep.Three : StepThreeKeyDown(e)
        End Select
    End Sub

    ''' <summary>
    ''' Enter searches from the search box and adds the chosen result from the list; the first
    ''' Escape closes the results and the next one the wizard. Alt+S search, Alt+N next, Alt+L
    ''' lists, Alt+X inactive companies, Alt+R remove all.
    ''' </summary>
    Private Sub StepOneKeyDown(ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            If Me.ActiveControl Is txtCompanySearch Then
                CompanyNameSearch_KeyEnter()
            ElseIf Me.ActiveControl Is AutoCompleteListView Then
                AddSelectedInstrument()
            End If
        ElseIf e.KeyCode = Keys.Tab Then
            NextControl()
        ElseIf e.KeyCode = Keys.Escape Then
            If AutoCompleteListView.Visible Then
                AutoCompleteListView.Items.Clear()
                AutoCompleteListView.Visible = False
            Else
                Me.Close()
            End If
        ElseIf e.Modifiers = Keys.Alt Then
            Select Case e.KeyCode
                Case Keys.S : txtCompanySearch.Select()
                Case Keys.N : GotoStepTwo()
                Case Keys.L : ShowBrowseList()
                Case Keys.X : chkExcludeInactive.Checked = Not chkExcludeInactive.Checked
                Case Keys.R : CleanSelectedCompanies()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Escape goes back to the step's frame, then closes the wizard. Alt+N next, Alt+P previous.
    ''' </summary>
    Private Sub StepTwoKeyDown(ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Tab Then
            NextControl()
        ElseIf e.KeyCode = Keys.Escape Then
            If Me.ActiveControl Is GroupBoxStepTwo Then
                Me.Close()
            Else
                GroupBoxStepTwo.Select()
            End If
        ElseIf e.Modifiers = Keys.Alt Then
            If e.KeyCode = Keys.N Then GotoStepThree()
            If e.KeyCode = Keys.P Then GotoStepOne()
        End If
    End Sub

    ''' <summary>
    ''' Enter and Alt+G generate, Alt+P goes back, Escape as in step two.
    ''' </summary>
    Private Sub StepThreeKeyDown(ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            GenerateTS.Select()
            GenerateTimeSeries()
        ElseIf e.KeyCode = Keys.Tab Then
            NextControl()
        ElseIf e.KeyCode = Keys.Escape Then
            If Me.ActiveControl Is GroupBoxStepThree Then
                Me.Close()
            Else
                GroupBoxStepThree.Select()
            End If
        ElseIf e.Modifiers = Keys.Alt Then
            If e.KeyCode = Keys.P Then GotoStepTwo()
            If e.KeyCode = Keys.G Then GenerateTimeSeries()
        End If
    End Sub

    ''' <summary>
    ''' The focus handlers are detached while the results load, so that moving into the list
    ''' neither clears nor restores the prompt.
    ''' </summary>
    Private Sub CompanyNameSearch_KeyEnter()
        RemoveHandler txtCompanySearch.GotFocus, AddressOf txtCompanySearch_GotFocus
        RemoveHandler txtCompanySearch.LostFocus, AddressOf txtCompanySearch_LostFocus
        FillAutoCompleteListView()
        AddHandler txtCompanySearch.LostFocus, AddressOf txtCompanySearch_LostFocus
        AddHandler txtCompanySearch.GotFocus, AddressOf txtCompanySearch_GotFocus
    End Sub

    ''' <summary>
    ''' Tab follows mapNextControl; a control that is not in it falls back to the tab order.
    ''' </summary>
    Private Sub NextControl()
        If IsNothing(Me.ActiveControl) Then Return
        If mapNextControl.ContainsKey(Me.ActiveControl.Name) Then
            mapNextControl(Me.ActiveControl.Name).Select()
        Else
            Me.SelectNextControl(Me.ActiveControl, True, True, True, True)
        End If
    End Sub

    ''' <summary>
    ''' Tab is left to the key handlers above, which follow mapNextControl.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
        If keyData = Keys.Tab Then Return False
        Return MyBase.ProcessDialogKey(keyData)
    End Function

#End Region

#Region "Step two: the data"

    Private Sub DataType_CheckedChanged(sender As Object, e As EventArgs) Handles rbQuotes.CheckedChanged, rbMarketCapitalisation.CheckedChanged,
        rbDividend.CheckedChanged, rbEstimatesSP.CheckedChanged, rbTargetPrice.CheckedChanged, rbIntradayQuotes.CheckedChanged, rbETA.CheckedChanged
        RefreshDataOptions()
    End Sub

    Private Sub DataFields_CheckedChanged(sender As Object, e As EventArgs) Handles rbBasicAdjustedData.CheckedChanged, rbFullAdjustedData.CheckedChanged,
        rbBasicNonAdjustedData.CheckedChanged, rbHorizontal.CheckedChanged, rbVertical.CheckedChanged
        ShowPreview()
    End Sub

    Private Sub ChkAdjusteDividend_CheckedChanged(sender As Object, e As EventArgs) Handles ChkAdjusteDividend.CheckedChanged
        lnkAdjustDividendWarning.Visible = ChkAdjusteDividend.Enabled AndAlso ChkAdjusteDividend.Checked AndAlso hasInfinSeries
    End Sub

    ''' <summary>
    ''' The warnings' link tells what InstrumentCodes are.
    ''' </summary>
    Private Sub InstrumentCodesWarning_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkAdjustDividendWarning.LinkClicked, lnkIntradayWarning.LinkClicked
        Process.Start("https://helpcenter.example/excel-add-in/latest/")
    End Sub

    ''' <summary>
    ''' A count, chosen or typed, or a unit of the period selects Last.
    ''' </summary>
    Private Sub LastPeriod_Changed(sender As Object, e As EventArgs) Handles CMBNb.SelectedIndexChanged, CMBNb.TextChanged, CMBPeriod.SelectedIndexChanged
        rbPeriodLast.Checked = True
    End Sub

    ''' <summary>
    ''' An end date selects From; the date picker shows for a manual date only.
    ''' </summary>
    Private Sub cmbDateEnd_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDateEnd.SelectedIndexChanged
        ' The value is the item itself until FillEnumCombo has set ValueMember.
        If Not TypeOf cmbDateEnd.SelectedValue Is DateEnd Then Return
        dtEndPeriod.Visible = CType(cmbDateEnd.SelectedValue, DateEnd) = DateEnd.ManualDate
        rbPeriodRange.Checked = True
    End Sub

    ''' <summary>
    ''' The back padding is a number of days: a key that is no digit is refused.
    ''' </summary>
    Private Sub txtBackPadding_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtBackPadding.KeyPress
        e.Handled = Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar)
    End Sub

#End Region

#Region "Tips"

    ''' <summary>
    ''' A click on an info icon shows its tip.
    ''' </summary>
    Private Sub Info_Click(sender As Object, e As EventArgs) Handles FrequencyInfo.Click, HeaderInfo.Click, InfosCentsAdj.Click
        Dim info As Control = CType(sender, Control)
        ToolTip1.Show(ToolTip1.GetToolTip(info), info, info.Width, info.Height, 5000)
    End Sub

    ''' <summary>
    ''' The tip of the currency tells how the series are converted; with none chosen they keep
    ''' their market currency (LOC). As in the Quick Report wizard.
    ''' </summary>
    Private Sub InfoCurrency_MouseHover(sender As Object, e As EventArgs) Handles InfoCurrency.MouseHover, InfoCurrency.Click
        Dim code As String = If(IsNothing(cmbCurrency.SelectedValue), "LOC", CStr(cmbCurrency.SelectedValue))
        Dim currency As CurrencyItem = CurrencyItem.getCurrencyItemBycode(code)
        If Not IsNothing(currency) Then ToolTip1.SetToolTip(InfoCurrency, currency.description)
    End Sub

#End Region

End Class
