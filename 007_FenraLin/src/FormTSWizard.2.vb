Imports Lantetix.Excel.Common
Imports log4net

Partial Public Class FormTSWizard
    Inherits System.Windows.Forms.Form

    Private WithEvents rbETA As RadioButton
    Private WithEvents rbTargetPrice As RadioButton
    Private WithEvents rbEstimatesSP As RadioButton
    Private WithEvents Label4 As Label
    Private WithEvents pnlFrequency As Panel
    Private WithEvents FrequencyInfo As PictureBox
    Private WithEvents rbEndOfPeriod As RadioButton
    Private WithEvents rbRolling As RadioButton
    Private WithEvents cmbFrequency As ComboBox
    Private WithEvents lblFrequency As Label
    Private WithEvents pnlFormat As Panel
    Private WithEvents lblFormat As Label
    Private WithEvents rbVertical As RadioButton
    Private WithEvents rbHorizontal As RadioButton
    Private WithEvents imgBackPaddingQuestion As PictureBox
    Private WithEvents lblBackPadding As Label
    Private WithEvents txtBackPadding As TextBox
    Private WithEvents btnBackToStepOne As Button
    Private WithEvents btnGoToStepThree As Button
    Private WithEvents Preview As PictureBox
    Private WithEvents Label14 As Label
    Private WithEvents GroupBoxStepThree As Panel
    Private WithEvents HeaderInfo As PictureBox
    Private WithEvents InfosCentsAdj As PictureBox
    Private WithEvents InfoCurrency As PictureBox
    Private WithEvents lblOutputLocation As Label
    Private WithEvents cmbOutputLocation As ComboBox
    Private WithEvents lblHeaderContent As Label
    Private WithEvents cmbTableHeader As ComboBox
    Private WithEvents cmbSorting As ComboBox
    Private WithEvents Label22 As Label
    Private WithEvents ChkConvertGBXGBP As CheckBox

    Private WithEvents Label2 As Label
    Private WithEvents Label3 As Label
    Private WithEvents txtNAValue As TextBox
    Private WithEvents cmbCurrency As MultiColumnComboBox
    Private WithEvents btnBackToStepTwo As Button
    Private WithEvents lblWarningActiveSheet As Label
    Private WithEvents GenerateTS As Button
    Private WithEvents lblWarningCurrency As Label

    Dim hasInfinSeries As Boolean = False
    Dim hasLantetixSeries As Boolean = False
    Dim hasCurrency As Boolean = False
    ''' <summary>
    ''' Keyboard navigation map: a control's Name leads to the control that should get focus next.
    ''' Each step's entries form a loop back to that step's first field.
    ''' </summary>
    Private ReadOnly mapNextControl As New Dictionary(Of String, Control)

    Private Shared ReadOnly Log As ILog = LogManager.GetLogger("FormTSWizard")

    Public Sub New(job As ClsJob)
        myJob = job
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        If Not IsNothing(job) Then
            If job.OnEdit Then
                MyBase.Text = "Time Series - Edit mode"
            Else
                MyBase.Text = "Time Series - New"
            End If
        End If
    End Sub


    ''' <summary>
    ''' Load the form Form_TSWizard.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub FormTSWizard_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitializeControls()
        ' This points the module-level list at this form's selection list before any step is
        ' shown.
        ModCompany.currentListView = Me.UniverseSelection

        'set the correct layout
        Call AdjustedLayout()


        'show the step one with instruments in the univers
        Call GotoStepOne()

        ' This runs after the layout is set and step one is shown, and before the panel heights
        ' are taken from Me.Height.
        ModSettings.OnOpenWindows(Me, myJob, True)
        Dim heightUpdate = Me.Height
        If heightUpdate > Me.Height Then
            Dim additionnalPadding As Integer = CInt(20 * ModLoad.AlphaResolution)
            FlpStepOne.Width = FlpStepOne.Width + additionnalPadding
            FlpStepTwo.Width = FlpStepTwo.Width + additionnalPadding
            FlpStepThree.Width = FlpStepThree.Width + additionnalPadding
        End If

        ' All three step panels get the same height, so moving between steps keeps the layout
        ' steady. The height fills the form below the panel top, less a scaled bottom margin. At
        ' AlphaResolution 1.5 that margin is CInt(61.5) = 62.
        FlpStepOne.Height = Me.Height - FlpStepOne.Location.Y - CInt(41 * ModLoad.AlphaResolution)
        FlpStepTwo.Height = FlpStepOne.Height
        FlpStepThree.Height = FlpStepOne.Height


        ' The form width follows step one only, so the other step panels must fit within that
        ' width.
        Me.Size = New Size(FlpStepOne.Width + PADDING_SIZE, Me.Height)


        LoadMapNextControl()
        IncludeEfCodeList()

        ModCircleBar.StopProgressBar(Nothing)

    End Sub


    Private Sub FormTSWizard_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' The progress bar is stopped on every activation, not only on the first load.
        ModCircleBar.StopProgressBar(Nothing)
    End Sub

    ''' <summary>
    ''' Resets the search of step one, fills the lists of steps two and three, and shows the options
    ''' of the request: those of the edited report, or the last saved ones for a new report.
    ''' </summary>
    Private Sub InitializeControls()
        AutoCompleteListView.Visible = False
        txtCompanySearch.Text = "Enter a Company Name, Code, ISIN or Ticker"
        UniverseSelection.Items.Clear()
        lblWarningNoComp.Visible = False

        If IsNothing(myTsOption) Then myTsOption = New ClsTSOPtion
        If IsNothing(myJob) OrElse Not myJob.OnEdit Then myTsOption.RecoverLastOptions()

        FillEnumCombo(Of ModEnumHelper.FrequencyEnum)(cmbFrequency)
        FillEnumCombo(Of ModEnumHelper.RangeIntradayEnum)(cmbRangeIntraday)
        FillEnumCombo(Of ModEnumHelper.IntervalIntradayEnum)(cmbIntervalIntraday)
        FillEnumCombo(Of DateEnd)(cmbDateEnd)
        FillEnumCombo(Of ModEnumHelper.TableLabel)(cmbTableHeader)
        FillComboOutputLocation()
        ' As in FormTS: counts 1 to 30 and units whose first letters are the saved period codes.
        CMBNb.Items.Clear()
        For i As Integer = 1 To 30
            CMBNb.Items.Add(i)
        Next
        CMBPeriod.Items.Clear()
        CMBPeriod.Items.AddRange(New Object() {"Year", "Month", "Week"})
        FillCurrencyComboBox()

        ShowOptions()
    End Sub

    Private Sub FillEnumCombo(Of TEnum)(ByVal combo As ComboBox)
        combo.DataBindings.Clear()
        Dim myBind As Binding = ModEnumHelper.GetBinding(Of TEnum)()
        combo.DataBindings.Add(myBind)
        combo.DataSource = myBind.DataSource
        combo.DisplayMember = "Text"
        combo.ValueMember = "Value"
    End Sub

    Private Sub FillComboOutputLocation()
        Dim outputLocations As New Collection
        outputLocations.Add(New With {.Value = ModEnumHelper.OutputLocation.NewWorkbook,
                            .Text = GetEnumDescription(ModEnumHelper.OutputLocation.NewWorkbook)})
        outputLocations.Add(New With {.Value = ModEnumHelper.OutputLocation.NewWorkSheet,
                            .Text = GetEnumDescription(ModEnumHelper.OutputLocation.NewWorkSheet)})
        outputLocations.Add(New With {.Value = ModEnumHelper.OutputLocation.ActiveWorkSheet,
                            .Text = GetEnumDescription(ModEnumHelper.OutputLocation.ActiveWorkSheet) &
                            If(IsNothing(myJob), "", " (Cell: " & myJob.Cell & ")")})

        Dim b As New Binding("SelectedValue", outputLocations, "Value", True)
        cmbOutputLocation.DataBindings.Clear()
        cmbOutputLocation.DataBindings.Add(b)
        cmbOutputLocation.DataSource = b.DataSource
        cmbOutputLocation.DisplayMember = "Text"
        cmbOutputLocation.ValueMember = "Value"
    End Sub

    ''' <summary>
    ''' The items are the CurrencyItem objects themselves, which cmbCurrency_Leave selects; "LOC"
    ''' is not offered, as in the Quick Report wizard.
    ''' </summary>
    Private Sub FillCurrencyComboBox()
        Try
            If IsNothing(currencies) Then currencies = GetListCurrency()
            cmbCurrency.DataSource = currencies.Where(Function(entry) Not entry.Key.Equals("LOC", StringComparison.OrdinalIgnoreCase)).
                                                Select(Function(entry) entry.Value).ToList()
            cmbCurrency.DisplayMember = "Name"
            cmbCurrency.ValueMember = "Code"
        Catch ex As Exception
            Log.Error("FillCurrencyComboBox", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shows myTsOption in the controls. The model code is read as in FormTS.LoadData: its first
    ''' letter is the data type and the rest the adjustment (from position 3 for the R models).
    ''' </summary>
    Private Sub ShowOptions()
        Dim model As String = myTsOption.QuotesModel
        Dim suffix As String = Mid(model, 2)
        Select Case myTsOption.DataType
            Case ModEnumHelper.DataTypeEnum.MarketCapitalisation
                rbMarketCapitalisation.Checked = True
            Case ModEnumHelper.DataTypeEnum.Dividend
                rbDividend.Checked = True
            Case ModEnumHelper.DataTypeEnum.EstimatesSNP
                rbEstimatesSP.Checked = True
            Case ModEnumHelper.DataTypeEnum.TargetPrice
                rbTargetPrice.Checked = True
            Case ModEnumHelper.DataTypeEnum.QuotesIntraday
                rbIntradayQuotes.Checked = True
            Case ModEnumHelper.DataTypeEnum.ETA
                rbETA.Checked = True
            Case Else
                If model.StartsWith("R") Then
                    rbETA.Checked = True
                    suffix = Mid(model, 3)
                Else
                    rbQuotes.Checked = True
                End If
        End Select
        If suffix = "FA" Then
            rbFullAdjustedData.Checked = True
        ElseIf suffix = "SNA" AndAlso Not rbMarketCapitalisation.Checked Then
            rbBasicNonAdjustedData.Checked = True
        Else
            rbBasicAdjustedData.Checked = True
        End If
        ChkAdjusteDividend.Checked = myTsOption.isDividendAdj

        rbVertical.Checked = myTsOption.QuotesMultiTable = 2
        rbHorizontal.Checked = Not rbVertical.Checked
        cmbFrequency.SelectedValue = myTsOption.Frequency
        rbEndOfPeriod.Checked = myTsOption.IsEndOfPeriod
        rbRolling.Checked = Not myTsOption.IsEndOfPeriod
        cmbRangeIntraday.SelectedValue = myTsOption.IntradayRange
        cmbIntervalIntraday.SelectedValue = myTsOption.IntradayInterval
        txtBackPadding.Text = CStr(myTsOption.MaxDaysBackPadding)

        CMBNb.SelectedItem = Math.Max(myTsOption.QuotesLastPeriodN, 1)
        CMBPeriod.SelectedIndex = Math.Max(CMBPeriod.FindString(myTsOption.QuotesLastPeriod), 0)
        If myTsOption.QuotesLast Then
            rbPeriodLast.Checked = True
        ElseIf myTsOption.QuotesAll Then
            rbPeriodFullHistory.Checked = True
        Else
            rbPeriodRange.Checked = True
            If myTsOption.QuotesMinDate >= DateTimePicker.MinimumDateTime Then dtStartPeriod.Value = myTsOption.QuotesMinDate
        End If
        ' A date is a manual end; the keywords are those of ClsTSOPtion.MaxDate.
        Dim dateEndValue As DateEnd = DateEnd.Yesterday
        If TypeOf myTsOption.QuotesMaxDate Is Date Then
            dateEndValue = DateEnd.ManualDate
            If CDate(myTsOption.QuotesMaxDate) >= DateTimePicker.MinimumDateTime Then dtEndPeriod.Value = CDate(myTsOption.QuotesMaxDate)
        ElseIf Not IsNothing(myTsOption.QuotesMaxDate) Then
            Select Case LCase(CStr(myTsOption.QuotesMaxDate))
                Case "today"
                    dateEndValue = DateEnd.Today
                Case "cys"
                    dateEndValue = DateEnd.CurrentYear
                Case "cms"
                    dateEndValue = DateEnd.CurrentMonth
                Case "cws"
                    dateEndValue = DateEnd.CurrentWeek
            End Select
        End If
        cmbDateEnd.SelectedValue = dateEndValue
        dtEndPeriod.Visible = dateEndValue = DateEnd.ManualDate

        Dim currency As Business.CurrencyItem = Business.CurrencyItem.getCurrencyItemBycode(myTsOption.CurrencyToDisplay)
        If IsNothing(currency) Then currency = Business.CurrencyItem.getCurrencyItemBycode("LOCAL")
        If Not IsNothing(currency) Then cmbCurrency.SelectedItem = currency
        cmbSorting.SelectedIndex = If(myTsOption.QuotesSortAscending, 1, 0)
        txtNAValue.Text = myTsOption.DefaultValue
        If [Enum].IsDefined(GetType(ModEnumHelper.TableLabel), myTsOption.TsDisplayName) Then
            cmbTableHeader.SelectedValue = CType(myTsOption.TsDisplayName, ModEnumHelper.TableLabel)
        End If
        If [Enum].IsDefined(GetType(ModEnumHelper.OutputLocation), myTsOption.TsDisplay) Then
            cmbOutputLocation.SelectedValue = CType(myTsOption.TsDisplay, ModEnumHelper.OutputLocation)
        End If
        ChkConvertGBXGBP.Checked = myTsOption.ConvertCentsToDevise
    End Sub

    Private Sub GotoStepOne()
        FlpStepOne.Visible = True
        FlpStepTwo.Visible = False
        FlpStepThree.Visible = False
        lblWarningNoComp.Visible = False
        Me.Size = New Size(FlpStepOne.Width + PADDING_SIZE, Me.Height)
        LinkTitleOne.LinkColor = Color.White
        LinkTitleTwo.LinkColor = Color.LightGray
        LinkTitleThree.LinkColor = Color.LightGray
        GroupBoxStepOne.Select()
        _wizardStep = ModEnumHelper.WizardStep.One
    End Sub

    ''' <summary>
    ''' Puts the codes of the job (the series of the edited report) in the selection of step one.
    ''' </summary>
    Private Sub IncludeEfCodeList()
        If IsNothing(myJob) OrElse myJob.EfCodeList.Count = 0 Then Return
        UniverseSelection.BeginUpdate()
        Try
            For Each code As Object In myJob.EfCodeList
                If Not String.IsNullOrWhiteSpace(CStr(code)) Then AddIntrumentToSelection(UniverseSelection, Trim(CStr(code)), 0, Nothing)
            Next
        Catch ex As Exception
            Log.Error("IncludeEfCodeList", ex)
        Finally
            UniverseSelection.EndUpdate()
        End Try
    End Sub

    Private Sub AdjustedLayout()
        ' At AlphaResolution 1.0 this is 7 pixels. At 1.25 it is CInt(7.5) + 1 = 9.
        Dim paddingBetweenSteps As Integer = CInt(6 * ModLoad.AlphaResolution) + 1
        FlpStepOne.Width = GroupBoxStepOne.Width + paddingBetweenSteps
        FlpStepOne.Height = GroupBoxStepOne.Height + paddingBetweenSteps
        FlpStepTwo.Width = GroupBoxStepTwo.Width + paddingBetweenSteps
        FlpStepTwo.Height = FlpStepOne.Height
        FlpStepThree.Width = GroupBoxStepThree.Width + paddingBetweenSteps
        FlpStepThree.Height = FlpStepOne.Height
        Dim yCoordinateFirstBox As Integer = LinkTitleOne.Location.Y + LinkTitleOne.Height + 4
        ' This bottom margin is the same as the one used when the panels are resized on load, so
        ' the two calculations agree.
        Me.Height = yCoordinateFirstBox + FlpStepOne.Height + CInt(41 * ModLoad.AlphaResolution)
        ' The steps are stacked at the same spot, and only one is meant to be visible at a time.
        FlpStepOne.Location = New Point(8, yCoordinateFirstBox)
        FlpStepTwo.Location = New Point(8, yCoordinateFirstBox)
        FlpStepThree.Location = New Point(8, yCoordinateFirstBox)

        pnlIntervalIntraday.Location = New Point(9, 424)


        'calcul the padding of each controls
        If AutoCompleteListView.Width > 340 Then
            colType.Width = CInt(73 * ModLoad.AlphaResolution)
            colTypeInstrument.Width = CInt(99 * ModLoad.AlphaResolution)
        Else
            colType.Width = 73
            colTypeInstrument.Width = 99
        End If

        ' The name columns take the width that is left after the type column and a scaled 22-pixel
        ' margin.
        colCompanyName.Width = UniverseSelection.Width - colTypeInstrument.Width - CInt(22 * ModLoad.AlphaResolution)
        colName.Width = AutoCompleteListView.Width - colType.Width - CInt(22 * ModLoad.AlphaResolution)


    End Sub
    Private Sub LoadMapNextControl()
        ' The map is filled only once because Dictionary.Add throws on a key that is already
        ' present. Every control name must therefore be unique across all three steps, or loading
        ' the form fails.
        If mapNextControl.Count > 0 Then Return

        mapNextControl.Add(GroupBoxStepOne.Name, Me.txtCompanySearch)
        mapNextControl.Add(Me.txtCompanySearch.Name, Me.btnSearch)
        mapNextControl.Add(Me.btnSearch.Name, Me.chkExcludeInactive)
        mapNextControl.Add(Me.chkExcludeInactive.Name, Me.linkBrowseList)
        mapNextControl.Add(linkBrowseList.Name, Me.linkBrowseIndexConstituents)
        mapNextControl.Add(Me.linkBrowseIndexConstituents.Name, Me.UniverseSelection)
        mapNextControl.Add(Me.UniverseSelection.Name, Me.btnRemoveAll)
        mapNextControl.Add(Me.btnRemoveAll.Name, Me.btnGoToStepTwo)
        mapNextControl.Add(Me.btnGoToStepTwo.Name, Me.txtCompanySearch) 'index = 0 is not used in the wizard =>best to return to the first

        ' Step two: the data-type options lead on to the adjustment options. All three adjustment
        ' options then lead to rbVertical.
        mapNextControl.Add(GroupBoxStepTwo.Name, Me.rbQuotes)
        mapNextControl.Add(Me.rbQuotes.Name, Me.rbBasicAdjustedData)
        mapNextControl.Add(Me.rbMarketCapitalisation.Name, Me.rbBasicAdjustedData)
        mapNextControl.Add(Me.rbDividend.Name, Me.rbBasicAdjustedData)
        mapNextControl.Add(Me.rbEstimatesSP.Name, Me.rbBasicAdjustedData)
        mapNextControl.Add(Me.rbTargetPrice.Name, Me.rbIntradayQuotes)
        mapNextControl.Add(Me.rbIntradayQuotes.Name, Me.rbBasicAdjustedData)
        mapNextControl.Add(Me.rbETA.Name, Me.rbBasicAdjustedData)
        mapNextControl.Add(rbBasicAdjustedData.Name, Me.rbVertical)
        mapNextControl.Add(rbFullAdjustedData.Name, Me.rbVertical)
        mapNextControl.Add(rbBasicNonAdjustedData.Name, Me.rbVertical)
        mapNextControl.Add(Me.rbVertical.Name, Me.cmbFrequency)
        mapNextControl.Add(Me.rbHorizontal.Name, Me.cmbFrequency)
        mapNextControl.Add(Me.cmbRangeIntraday.Name, Me.cmbIntervalIntraday)
        mapNextControl.Add(Me.cmbIntervalIntraday.Name, Me.txtBackPadding)
        mapNextControl.Add(Me.cmbFrequency.Name, Me.rbEndOfPeriod)
        mapNextControl.Add(Me.rbEndOfPeriod.Name, Me.rbRolling)

        mapNextControl.Add(Me.rbRolling.Name, Me.rbPeriodLast)
        mapNextControl.Add(Me.rbPeriodLast.Name, Me.CMBNb)
        mapNextControl.Add(Me.CMBNb.Name, Me.CMBPeriod)
        mapNextControl.Add(Me.CMBPeriod.Name, Me.rbPeriodFullHistory)
        mapNextControl.Add(Me.rbPeriodFullHistory.Name, Me.rbPeriodRange)
        mapNextControl.Add(Me.rbPeriodRange.Name, Me.dtStartPeriod)
        mapNextControl.Add(Me.dtStartPeriod.Name, Me.cmbDateEnd)

        ' Both end-date controls and the intraday interval lead to the same next field, so the
        ' date and intraday paths join again here.
        mapNextControl.Add(Me.cmbDateEnd.Name, Me.txtBackPadding)
        mapNextControl.Add(Me.dtEndPeriod.Name, Me.txtBackPadding)
        mapNextControl.Add(Me.txtBackPadding.Name, Me.btnBackToStepOne)
        mapNextControl.Add(Me.btnBackToStepOne.Name, Me.btnGoToStepThree)
        mapNextControl.Add(Me.btnGoToStepThree.Name, Me.rbQuotes) 'index = 0 is not used in the wizard =>best to return to the first

        ' Step three has no entry for its group box. Its loop starts from GenerateTS.
        mapNextControl.Add(Me.GenerateTS.Name, Me.cmbCurrency)
        mapNextControl.Add(Me.cmbCurrency.Name, Me.cmbSorting)
        mapNextControl.Add(Me.cmbSorting.Name, Me.txtNAValue)
        mapNextControl.Add(Me.txtNAValue.Name, Me.cmbTableHeader)
        mapNextControl.Add(Me.cmbTableHeader.Name, Me.cmbOutputLocation)
        mapNextControl.Add(Me.cmbOutputLocation.Name, Me.ChkConvertGBXGBP)
        mapNextControl.Add(Me.ChkConvertGBXGBP.Name, Me.btnBackToStepTwo)
        mapNextControl.Add(Me.btnBackToStepTwo.Name, Me.GenerateTS)
    End Sub

End Class
