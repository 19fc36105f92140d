Imports Lantetix.Excel.Common
Imports Lantetix.Excel.Common.Business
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

    ''' <summary>
    ''' The prompt that txtCompanySearch shows while it is empty.
    ''' </summary>
    Private Const SEARCH_PROMPT As String = "Enter a Company Name, Code, ISIN or Ticker"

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
        txtCompanySearch.Text = SEARCH_PROMPT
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
        ' The period is chosen after its count, unit and end date, whose changes select Last or From.
        If myTsOption.QuotesLast Then
            rbPeriodLast.Checked = True
        ElseIf myTsOption.QuotesAll Then
            rbPeriodFullHistory.Checked = True
        Else
            rbPeriodRange.Checked = True
            If myTsOption.QuotesMinDate >= DateTimePicker.MinimumDateTime Then dtStartPeriod.Value = myTsOption.QuotesMinDate
        End If

        Dim currency As Business.CurrencyItem = Business.CurrencyItem.getCurrencyItemBycode(Business.CurrencyItem.transformLocalCurrencies(myTsOption.CurrencyToDisplay))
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
    ''' Step two needs at least one instrument; otherwise only the warning of step one shows.
    ''' </summary>
    Private Sub GotoStepTwo()
        If UniverseSelection.Items.Count = 0 Then
            lblWarningNoComp.Visible = True
            Return
        End If
        RefreshSeriesKinds()
        RefreshDataOptions()
        FlpStepOne.Visible = False
        FlpStepTwo.Visible = True
        FlpStepThree.Visible = False
        Me.Size = New Size(FlpStepTwo.Width + PADDING_SIZE, Me.Height)
        LinkTitleOne.LinkColor = Color.LightGray
        LinkTitleTwo.LinkColor = Color.White
        LinkTitleThree.LinkColor = Color.LightGray
        GroupBoxStepTwo.Select()
        _wizardStep = ModEnumHelper.WizardStep.Two
    End Sub

    ''' <summary>
    ''' Step three needs instruments and a period whose end is not before its start.
    ''' </summary>
    Private Sub GotoStepThree()
        If UniverseSelection.Items.Count = 0 Then
            lblWarningNoComp.Visible = True
            Return
        End If
        If Not CheckPeriod() Then Return
        RefreshSeriesKinds()
        ' Currency series are rates to USD, so USD is the only conversion that fits them.
        lblWarningCurrency.Visible = hasCurrency
        FlpStepOne.Visible = False
        FlpStepTwo.Visible = False
        FlpStepThree.Visible = True
        Me.Size = New Size(FlpStepThree.Width + PADDING_SIZE, Me.Height)
        LinkTitleOne.LinkColor = Color.LightGray
        LinkTitleTwo.LinkColor = Color.LightGray
        LinkTitleThree.LinkColor = Color.White
        GenerateTS.Select()
        _wizardStep = ModEnumHelper.WizardStep.Three
    End Sub

    ''' <summary>
    ''' A From period must not end before it starts. Otherwise step two shows, with a tip on the
    ''' period, and False is returned. Intraday quotes use their range, not the period.
    ''' </summary>
    Private Function CheckPeriod() As Boolean
        If Not rbPeriodRange.Checked OrElse rbIntradayQuotes.Checked Then Return True
        Dim endOption As New ClsTSOPtion With {.QuotesMaxDate = GetEndValue()}
        If endOption.MaxDate.Date >= dtStartPeriod.Value.Date Then Return True
        If _wizardStep <> ModEnumHelper.WizardStep.Two Then GotoStepTwo()
        Beep()
        ToolTip1.Show("The end date is before the start date.", pnlPeriod, 0, pnlPeriod.Height, 5000)
        dtStartPeriod.Select()
        Return False
    End Function

    ''' <summary>
    ''' The end of a From period: the manual date, or the keyword that ClsTSOPtion.MaxDate resolves.
    ''' </summary>
    Private Function GetEndValue() As Object
        Select Case cmbDateEnd.SelectedValue
            Case DateEnd.Today
                Return "Today"
            Case DateEnd.Yesterday
                Return "Yesterday"
            Case DateEnd.CurrentYear
                Return "cys"
            Case DateEnd.CurrentMonth
                Return "cms"
            Case DateEnd.CurrentWeek
                Return "cws"
            Case Else
                Return dtEndPeriod.Value.Date
        End Select
    End Function

    ''' <summary>
    ''' What the selection holds, from the type column of its rows: instrument codes are the
    ''' terminal's series, currencies rates to USD, every other code a series of the server.
    ''' </summary>
    Private Sub RefreshSeriesKinds()
        hasInfinSeries = False
        hasLantetixSeries = False
        hasCurrency = False
        For Each item As ListViewItem In UniverseSelection.Items
            Dim label As String = If(item.SubItems.Count > 1, item.SubItems(1).Text, "")
            If label = GetInstrumentLabel(SerieType_Lantetix) OrElse item.Name.Contains(":") Then
                hasLantetixSeries = True
            ElseIf label = GetInstrumentLabel(SerieType_Currency) Then
                hasCurrency = True
            Else
                hasInfinSeries = True
            End If
        Next
    End Sub

    Private Function GetDataType() As ModEnumHelper.DataTypeEnum
        If rbMarketCapitalisation.Checked Then Return ModEnumHelper.DataTypeEnum.MarketCapitalisation
        If rbDividend.Checked Then Return ModEnumHelper.DataTypeEnum.Dividend
        If rbEstimatesSP.Checked Then Return ModEnumHelper.DataTypeEnum.EstimatesSNP
        If rbTargetPrice.Checked Then Return ModEnumHelper.DataTypeEnum.TargetPrice
        If rbIntradayQuotes.Checked Then Return ModEnumHelper.DataTypeEnum.QuotesIntraday
        If rbETA.Checked Then Return ModEnumHelper.DataTypeEnum.ETA
        Return ModEnumHelper.DataTypeEnum.QuotesDaily
    End Function

    ''' <summary>
    ''' The model code, as FormTS builds it: the letter of the data type and the adjustment (SA, FA
    ''' or SNA). Market capitalisation is always MSNA, intraday quotes IFA and ETA the code ETB.
    ''' </summary>
    Private Function GetQuotesModel() As String
        Dim dataType As ModEnumHelper.DataTypeEnum = GetDataType()
        Dim model As String = GetEnumDescription(dataType)
        Select Case dataType
            Case ModEnumHelper.DataTypeEnum.ETA
                Return model
            Case ModEnumHelper.DataTypeEnum.QuotesIntraday
                Return model & "FA"
            Case ModEnumHelper.DataTypeEnum.MarketCapitalisation
                Return model & "SNA"
        End Select
        If rbFullAdjustedData.Checked Then Return model & "FA"
        If rbBasicNonAdjustedData.Checked Then Return model & "SNA"
        Return model & "SA"
    End Function

    ''' <summary>
    ''' Enables what the data type offers, as FormTS does: market capitalisation has only its basic
    ''' data and no cents adjustment, dividends, estimates, target prices and ETA come in vertical
    ''' tables, estimates and target prices monthly, dividends without frequency, and intraday
    ''' quotes (full data only) take a range and an interval instead of the period.
    ''' </summary>
    Private Sub RefreshDataOptions()
        Dim dataType As ModEnumHelper.DataTypeEnum = GetDataType()
        Dim isQuotes As Boolean = dataType = ModEnumHelper.DataTypeEnum.QuotesDaily
        Dim isIntraday As Boolean = dataType = ModEnumHelper.DataTypeEnum.QuotesIntraday
        Dim isMarketCap As Boolean = dataType = ModEnumHelper.DataTypeEnum.MarketCapitalisation
        Dim isMonthly As Boolean = dataType = ModEnumHelper.DataTypeEnum.EstimatesSNP OrElse dataType = ModEnumHelper.DataTypeEnum.TargetPrice

        rbBasicAdjustedData.Enabled = Not isIntraday AndAlso dataType <> ModEnumHelper.DataTypeEnum.ETA
        rbFullAdjustedData.Enabled = Not isMarketCap AndAlso dataType <> ModEnumHelper.DataTypeEnum.ETA
        rbBasicNonAdjustedData.Enabled = isQuotes OrElse dataType = ModEnumHelper.DataTypeEnum.Dividend
        ' A choice that the type does not offer moves to the first one it does.
        For Each rb As RadioButton In {rbBasicAdjustedData, rbFullAdjustedData, rbBasicNonAdjustedData}
            If rb.Checked AndAlso Not rb.Enabled Then rb.Checked = False
        Next
        If Not (rbBasicAdjustedData.Checked OrElse rbFullAdjustedData.Checked OrElse rbBasicNonAdjustedData.Checked) Then
            If rbBasicAdjustedData.Enabled Then
                rbBasicAdjustedData.Checked = True
            ElseIf rbFullAdjustedData.Enabled Then
                rbFullAdjustedData.Checked = True
            End If
        End If
        ChkAdjusteDividend.Enabled = isQuotes

        rbHorizontal.Enabled = isQuotes OrElse isIntraday OrElse isMarketCap
        If Not rbHorizontal.Enabled Then rbVertical.Checked = True

        pnlFrequency.Enabled = Not isIntraday AndAlso dataType <> ModEnumHelper.DataTypeEnum.Dividend
        If isMonthly Then cmbFrequency.SelectedValue = ModEnumHelper.FrequencyEnum.Monthly
        cmbFrequency.Enabled = Not isMonthly

        pnlPeriod.Visible = Not isIntraday
        pnlIntervalIntraday.Visible = isIntraday
        lblBackPadding.Visible = Not isIntraday
        txtBackPadding.Visible = Not isIntraday
        imgBackPaddingQuestion.Visible = Not isIntraday
        ' Intraday quotes and the dividend adjustment come from the terminal only.
        lnkIntradayWarning.Visible = isIntraday AndAlso hasInfinSeries
        lnkAdjustDividendWarning.Visible = ChkAdjusteDividend.Enabled AndAlso ChkAdjusteDividend.Checked AndAlso hasInfinSeries

        If isMarketCap Then ChkConvertGBXGBP.Checked = False
        ChkConvertGBXGBP.Enabled = Not isMarketCap
        ShowPreview()
    End Sub

    ''' <summary>
    ''' Shows the table that the model and the layout give; ETA has no preview.
    ''' </summary>
    Private Sub ShowPreview()
        If IsNothing(mapPreview) Then
            mapPreview = New Dictionary(Of String, Bitmap) From {
                {"QSA1", My.Resources.quotes_basic_adjusted_data_horizontal}, {"QSA2", My.Resources.quotes_basic_adjusted_data_vertical},
                {"QFA1", My.Resources.quotes_full_adjusted_horizontal}, {"QFA2", My.Resources.quotes_full_adjusted_vertical},
                {"QSNA1", My.Resources.quotes_basic_non_adjusted_horizontal}, {"QSNA2", My.Resources.quotes_basic_non_adjusted_vertical},
                {"MSNA1", My.Resources.marketcap_horizontal}, {"MSNA2", My.Resources.marketcap_vertical},
                {"DSA2", My.Resources.dividend_basic_adjusted_vertical}, {"DSNA2", My.Resources.dividend_basic_non_adjusted_vertical},
                {"DFA2", My.Resources.dividend_full_vertical},
                {"ESA2", My.Resources.estimates_fact_basic_adjusted_vertical}, {"EFA2", My.Resources.estimates_fact_full_adjusted_vertical},
                {"TSA2", My.Resources.targetPrice_basic_adjusted_vertical}, {"TFA2", My.Resources.targetPrice_full_adjusted_vertical},
                {"IFA1", My.Resources.intraday_horizontal}, {"IFA2", My.Resources.intraday_vertical}}
        End If
        Dim preview As Bitmap = Nothing
        mapPreview.TryGetValue(GetQuotesModel() & If(rbVertical.Checked, "2", "1"), preview)
        Me.Preview.Image = preview
    End Sub

    ''' <summary>
    ''' Builds the request from the choices and hands it on as a time series from Excel ends:
    ''' EndTsThread gets the series and writes them into the job's answer for Excel, on its own
    ''' thread, and the wizard closes. Without instruments, or with a period that ends before it
    ''' starts, the wizard stays on the step to mend.
    ''' </summary>
    Private Sub GenerateTimeSeries()
        If UniverseSelection.Items.Count = 0 Then
            GotoStepOne()
            lblWarningNoComp.Visible = True
            Return
        End If
        If Not CheckPeriod() Then Return

        Dim job As ClsJob = myJob
        Dim ts As ClsTimeSeries = BuildTimeSeries()
        ModCompany.currentListView = Nothing
        ' Set before Close, so that the Disposed handler does not cancel the job.
        Me.DialogResult = DialogResult.OK
        Dim thGenerateTS As New Threading.Thread(Sub() ClsJob.EndTsThread(job, ts, DialogResult.OK))
        thGenerateTS.Name = "Thread End of TS"
        thGenerateTS.Start()
        Me.Close()
    End Sub

    ''' <summary>
    ''' The request of the choices: the selection's codes in the job and the options in the time
    ''' series, as ClsJob.MainEditTSThread builds them from a request of Excel. The options that
    ''' persist are saved for the next wizard.
    ''' </summary>
    Friend Function BuildTimeSeries() As ClsTimeSeries
        SetUniverse()
        SetOptions()
        myTsOption.SaveOptions()
        If IsNothing(myTs) Then myTs = New ClsTimeSeries(myJob)
        myTs.TSOptions = myTsOption
        myTs.SetEfCode(myJob.EfCodeList)
        Return myTs
    End Function

    ''' <summary>
    ''' The codes of the selection, in its order, become the job's codes.
    ''' </summary>
    Private Sub SetUniverse()
        myJob.EfCodeList.Clear()
        For Each item As ListViewItem In UniverseSelection.Items
            myJob.EfCodeList.Add(item.Name)
        Next
    End Sub

    ''' <summary>
    ''' Writes the choices of steps two and three into myTsOption, as FormTS.CMDOk_Click does for
    ''' its own controls.
    ''' </summary>
    Private Sub SetOptions()
        myTsOption.QuotesModel = GetQuotesModel()
        myTsOption.isDividendAdj = ChkAdjusteDividend.Enabled AndAlso ChkAdjusteDividend.Checked
        myTsOption.QuotesMultiTable = If(rbVertical.Checked OrElse Not rbHorizontal.Enabled, 2, 1)
        myTsOption.Frequency = CType(cmbFrequency.SelectedValue, ModEnumHelper.FrequencyEnum)
        ' Padding is on only for the daily frequency that shows the weekends, as in FormTS.
        myTsOption.QuotesPadding = myTsOption.Frequency = ModEnumHelper.FrequencyEnum.Daily
        myTsOption.IsEndOfPeriod = rbEndOfPeriod.Checked
        myTsOption.IntradayRange = CType(cmbRangeIntraday.SelectedValue, ModEnumHelper.RangeIntradayEnum)
        myTsOption.IntradayInterval = CType(cmbIntervalIntraday.SelectedValue, ModEnumHelper.IntervalIntradayEnum)
        Dim backDays As Integer
        ' As in FormTS: a text that is no number gives 5 days.
        If Not Integer.TryParse(txtBackPadding.Text, backDays) Then backDays = 5
        myTsOption.MaxDaysBackPadding = Math.Max(backDays, 0)
        SetPeriod()

        ' Nothing chosen keeps the market currency; REF, the reporting currency, is LOCINF here.
        If IsNothing(cmbCurrency.SelectedValue) Then
            myTsOption.CurrencyToDisplay = "LOCAL"
        Else
            myTsOption.CurrencyToDisplay = Business.CurrencyItem.transformLocalCurrencies(CStr(cmbCurrency.SelectedValue))
        End If
        myTsOption.QuotesSortAscending = cmbSorting.SelectedIndex = 1
        myTsOption.DefaultValue = Trim(txtNAValue.Text)
        ' The table always has its header, whose content cmbTableHeader chooses.
        myTsOption.QuotesGenHeader = True
        myTsOption.TsDisplayName = CInt(cmbTableHeader.SelectedValue)
        myTsOption.TsDisplay = CInt(cmbOutputLocation.SelectedValue)
        myTsOption.ConvertCentsToDevise = ChkConvertGBXGBP.Checked
    End Sub

    ''' <summary>
    ''' Last and Full History end yesterday and From ends at its end date; the start is then worked
    ''' out as SetGeneralOption does for a request read from Excel.
    ''' </summary>
    Private Sub SetPeriod()
        Dim isNonAdjusted As Boolean = myTsOption.QuotesModel.EndsWith("SNA")
        myTsOption.QuotesLast = rbPeriodLast.Checked
        myTsOption.QuotesAll = rbPeriodFullHistory.Checked
        If rbPeriodRange.Checked Then
            myTsOption.QuotesMaxDate = GetEndValue()
            myTsOption.QuotesMinDate = dtStartPeriod.Value.Date
            myTsOption.CalculateMinDate(isNonAdjusted, True)
            Return
        End If
        myTsOption.QuotesMaxDate = Date.Today.AddDays(-1)
        If rbPeriodLast.Checked Then
            myTsOption.QuotesLastPeriod = Strings.Left(CStr(CMBPeriod.SelectedItem), 1)
            myTsOption.QuotesLastPeriodN = GetLastPeriodCount()
        Else
            myTsOption.QuotesLastPeriod = "A"
        End If
        myTsOption.CalculateMinDate(isNonAdjusted, False)
    End Sub

    ''' <summary>
    ''' CMBNb offers 1 to 30 and takes a typed count too; anything else counts as 1.
    ''' </summary>
    Private Function GetLastPeriodCount() As Integer
        Dim count As Integer
        If Integer.TryParse(CMBNb.Text, count) AndAlso count > 0 Then Return count
        Return 1
    End Function

    ''' <summary>
    ''' Searches the text of txtCompanySearch among the companies of the server, its indexes,
    ''' sectors and currencies (as FormCodeLookUp) and, for a terminal user, the instrument codes of
    ''' the terminal. The results are listed by category; a single result is added at once.
    ''' </summary>
    Private Sub FillAutoCompleteListView()
        CompanyItems = New Collection
        mapCategoryItems = New Dictionary(Of String, List(Of ListViewItem))
        AutoCompleteListView.Items.Clear()
        AutoCompleteListView.Groups.Clear()
        textSearch = Trim(txtCompanySearch.Text)
        If String.IsNullOrEmpty(textSearch) OrElse textSearch = SEARCH_PROMPT Then Return

        Cursor = Cursors.WaitCursor
        gifWait.Visible = True
        gifWait.Refresh()
        Try
            Dim companies As Collection = SearchJaltarelInstrument(textSearch, False, chkExcludeInactive.Checked)
            If Not IsNothing(companies) Then
                For Each company As ClsCompany In companies
                    AddFoundItem(company, GetInstrumentLabel(SerieType_Company))
                Next
            End If

            If IsNothing(myAllItems) Then
                myAllItems = New Collection
                myAllItems.Add(GetListMarketIndexes(), GetInstrumentLabel(SerieType_MarketIndex))
                myAllItems.Add(GetListSectorIndexes(), GetInstrumentLabel(SerieType_SectorIndex))
                myAllItems.Add(GetListCurrencyCollection(), GetInstrumentLabel(SerieType_Currency))
            End If
            For Each category As String In {SerieType_MarketIndex, SerieType_SectorIndex, SerieType_Currency}.Select(Function(t) GetInstrumentLabel(t))
                For Each name As String In CType(myAllItems(category), Collection)
                    If name.IndexOf(textSearch, StringComparison.OrdinalIgnoreCase) >= 0 Then
                        AddFoundItem(New ClsCompany With {.Code = name, .Name = name}, category)
                    End If
                Next
            Next

            If RegEfFull.isLantetixPartner() AndAlso Not RegEfFull.GetDisableConnectionWindows() Then
                ' The terminal answers through the callback; its results are waited for up to 10 s.
                SearchLantetixCompleted = False
                SearchLantetixInstrument(textSearch, Sub() SearchLantetixCompleted = True)
                For i As Integer = 0 To 100
                    If SearchLantetixCompleted Then Exit For
                    Threading.Thread.Sleep(100)
                Next
                If Not IsNothing(InstrumentDetailsList) Then
                    SyncLock InstrumentDetailsList
                        For Each instrument As ClsCompany In InstrumentDetailsList
                            AddFoundItem(instrument, GetInstrumentLabel(SerieType_Lantetix))
                        Next
                    End SyncLock
                End If
            End If
        Catch ex As Exception
            Log.Error("FillAutoCompleteListView", ex)
        End Try
        gifWait.Visible = False
        Cursor = Cursors.Default
        ShowFoundItems()
    End Sub

    ''' <summary>
    ''' Keeps a search result, keyed by its code in CompanyItems and listed under its category.
    ''' Inactive companies are left out while chkExcludeInactive is checked.
    ''' </summary>
    Private Sub AddFoundItem(ByVal company As ClsCompany, ByVal category As String)
        If IsNothing(company) OrElse String.IsNullOrEmpty(company.Code) OrElse CompanyItems.Contains(company.Code) Then Return
        If Not company.IsActive AndAlso chkExcludeInactive.Checked Then Return
        CompanyItems.Add(company, company.Code)
        Dim item As New ListViewItem(String.Format("[{0}]  {1}", company.Code, company.Name), GetFlagImage(company.Country))
        item.Name = company.Code
        item.Tag = category
        item.SubItems.Add(If(String.IsNullOrEmpty(company.Ticker), category, company.Ticker))
        If Not company.IsActive Then item.ForeColor = Color.Gray
        If Not mapCategoryItems.ContainsKey(category) Then mapCategoryItems.Add(category, New List(Of ListViewItem))
        mapCategoryItems(category).Add(item)
    End Sub

    Private Sub ShowFoundItems()
        AutoCompleteListView.BeginUpdate()
        For Each category As KeyValuePair(Of String, List(Of ListViewItem)) In mapCategoryItems
            Dim group As ListViewGroup = AutoCompleteListView.Groups.Add(category.Key, category.Key)
            For Each item As ListViewItem In category.Value
                item.Group = group
                AutoCompleteListView.Items.Add(item)
            Next
        Next
        AutoCompleteListView.EndUpdate()

        If AutoCompleteListView.Items.Count = 0 Then
            AutoCompleteListView.Visible = False
            Beep()
            Return
        End If
        ' As in the Quick Report wizard: 20 pixels a row, between 100 and 400.
        AutoCompleteListView.Size = New Size(AutoCompleteListView.Width, Math.Min(Math.Max(AutoCompleteListView.Items.Count * 20 + 20, 100), 400))
        AutoCompleteListView.Items(0).Selected = True
        AutoCompleteListView.Visible = True
        AutoCompleteListView.Select()
        AutoCompleteListView.Items(0).Focused = True
        If AutoCompleteListView.Items.Count = 1 Then AddSelectedInstrument()
    End Sub

    ''' <summary>
    ''' Adds the selected search result to the selection, which then no longer follows a list.
    ''' </summary>
    Private Sub AddSelectedInstrument()
        If AutoCompleteListView.SelectedItems.Count = 0 Then Return
        Dim item As ListViewItem = AutoCompleteListView.SelectedItems(0)
        If Not CompanyItems.Contains(item.Name) Then Return
        AddToSelection(CType(CompanyItems(item.Name), ClsCompany), CStr(item.Tag))
        myTsOption.TSListActivated = False
        AutoCompleteListView.Visible = False
        txtCompanySearch.Text = SEARCH_PROMPT
        ChangeTitleUniverseSelection()
        If UniverseSelection.Items.Count > 0 Then btnGoToStepTwo.Select()
    End Sub

    Private Sub AddToSelection(ByVal company As ClsCompany, ByVal category As String)
        If UniverseSelection.Items.ContainsKey(company.Code) Then Return
        AddCompanyToSelection(UniverseSelection, company, False)
        UniverseSelection.Items(company.Code).SubItems(1).Text = category
    End Sub

    ''' <summary>
    ''' Adds the companies of a list or of an index. A list that fills an empty selection becomes
    ''' the request's list; anything else breaks that link, as in the Quick Report wizard.
    ''' </summary>
    Friend Sub AddCompanies(ByVal companies As IEnumerable(Of ClsCompany), Optional ByVal listName As String = "", Optional ByVal indexName As String = "")
        gifWait.Visible = True
        myTsOption.TSListActivated = UniverseSelection.Items.Count = 0 AndAlso listName <> ""
        myTsOption.TSListPeerGroup = If(myTsOption.TSListActivated, listName, "")
        myTsOption.TSListIndex = indexName
        Dim index As Integer = 0
        For Each company As ClsCompany In companies
            AddToSelection(company, GetInstrumentLabel(SerieType_Company))
            gifWait.Refresh()
            ' Large lists are redrawn every 250 companies only.
            If index Mod 250 = 0 Then UniverseSelection.Refresh()
            index += 1
        Next
        gifWait.Visible = False
        lblWarningNoComp.Visible = False
        ChangeTitleUniverseSelection()
    End Sub

    Friend Sub AddCompaniesFromMyList(ByVal listName As String)
        Dim investorDtList As Collection = GetMyListsConstituantsNew(listName)
        If IsNothing(investorDtList) Then Return
        AddCompanies(investorDtList.Cast(Of ClsCompany)(), listName)
    End Sub

    ''' <summary>
    ''' Each row of the index holds the code in column 0, the country in column 3 and the name in
    ''' column 4.
    ''' </summary>
    Friend Sub AddIndexConstituents(ByVal indexName As String)
        Dim myListArray As Array = GetMyIndexConstituants(indexName)
        If IsNothing(myListArray) Then Return
        Dim companies As New List(Of ClsCompany)
        For row As Integer = 0 To myListArray.GetLength(0) - 1
            companies.Add(New ClsCompany With {.Code = myListArray(row, 0).ToString, .Name = myListArray(row, 4).ToString, .Country = myListArray(row, 3).ToString})
        Next
        AddCompanies(companies, indexName:=indexName)
    End Sub

    Private Sub CleanSelectedCompanies()
        UniverseSelection.Items.Clear()
        myTsOption.TSListActivated = False
        ChangeTitleUniverseSelection()
    End Sub

    Private Sub ChangeTitleUniverseSelection()
        ' For example "My Selection - 3 Instruments".
        Select Case UniverseSelection.Items.Count
            Case 0
                lblUniverseSelection.Text = "My Selection"
            Case 1
                lblUniverseSelection.Text = "My Selection - 1 Instrument"
            Case Else
                lblUniverseSelection.Text = "My Selection - " & UniverseSelection.Items.Count & " Instruments"
        End Select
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
