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
