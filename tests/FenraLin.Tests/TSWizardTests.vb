Imports FenraLin

''' <summary>
''' The time-series wizard, opened with a job as ModMain.HandleCommand NEW_TS opens it. Under Mono its
''' Load stops at ShowOptions, on the currency list (CurrencyItem holds a WPF BitmapImage); the steps
''' run behind it. Generate hands its request to ClsJob.EndTsThread, which needs the server (GetData)
''' and ModCommon.setSeparator (WPF) to write the answer, so the tests stop at the request it hands on.
''' The forms' tests share one collection: Mono's drawing libraries take one thread at a time.
''' </summary>
<Collection("WinForms")>
Public Class TSWizardTests
    Implements IDisposable

    Private ReadOnly job As ClsJob
    Private ReadOnly wizard As FormTSWizard

    Public Sub New()
        AddHandler Application.ThreadException, AddressOf IgnoreLoadStop
        job = New ClsJob(0, "CD") With {.Command = "NEW_TS", .newReport = True, .OnEdit = False}
        wizard = New FormTSWizard(job)
        wizard.myTs = New ClsTimeSeries(job)
        wizard.myTsOption = New ClsTSOPtion
        wizard.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        wizard.Dispose()
        RemoveHandler Application.ThreadException, AddressOf IgnoreLoadStop
    End Sub

    Private Sub IgnoreLoadStop(sender As Object, e As Threading.ThreadExceptionEventArgs)
    End Sub

    Private Function Find(Of T As Control)(name As String) As T
        Return CType(wizard.Controls.Find(name, True).Single(), T)
    End Function

    Private Sub Click(name As String)
        Find(Of Button)(name).PerformClick()
    End Sub

    Private Sub PickTwoCompanies()
        wizard.AddCompanies({New ClsCompany With {.Code = "C1001EF", .Name = "Aurore", .Country = "FRA"},
                             New ClsCompany With {.Code = "C1002EF", .Name = "Lantex", .Country = "GBR"}})
    End Sub

    Private Sub SetRange(start As Date, finish As Date)
        Find(Of RadioButton)("rbPeriodRange").Checked = True
        Find(Of DateTimePicker)("dtStartPeriod").Value = start
        Find(Of ComboBox)("cmbDateEnd").SelectedIndex = 5 ' Manual Date
        Find(Of DateTimePicker)("dtEndPeriod").Value = finish
    End Sub

    <Fact>
    Public Sub GenerateGivesTheTimeSeriesOfTwoCompaniesQuotesAndDates()
        PickTwoCompanies()
        Click("btnGoToStepTwo")
        Assert.False(Find(Of FlowLayoutPanel)("FlpStepOne").Visible)
        Find(Of RadioButton)("rbQuotes").Checked = True
        SetRange(New Date(2024, 1, 2), New Date(2024, 6, 28))
        Assert.True(Find(Of DateTimePicker)("dtEndPeriod").Visible)
        Click("btnGoToStepThree")
        Assert.False(Find(Of FlowLayoutPanel)("FlpStepTwo").Visible)

        Dim ts As ClsTimeSeries = wizard.BuildTimeSeries()

        Assert.Equal({"C1001EF", "C1002EF"}, job.EfCodeList.Cast(Of String)().ToArray())
        Assert.Equal("QSA", ts.TSOptions.QuotesModel)
        ' The request reads back as a time series from Excel does (ClsJob.MainTSThread).
        Dim fromExcel As New ClsTimeSeries(job)
        fromExcel.SetOption(ts.TSOptions.GetOptionString())
        Assert.Equal("QSA", fromExcel.TSOptions.QuotesModel)
        Assert.Equal(ModEnumHelper.DataTypeEnum.QuotesDaily, fromExcel.TSOptions.DataType)
        Assert.False(fromExcel.TSOptions.QuotesLast)
        Assert.Equal(New Date(2024, 1, 2), fromExcel.TSOptions.QuotesMinDate)
        Assert.Equal(New Date(2024, 6, 28), fromExcel.TSOptions.MaxDate)
        Assert.Equal(ts.TSOptions.QuotesMultiTable, fromExcel.TSOptions.QuotesMultiTable)
    End Sub

    <Fact>
    Public Sub StepsRefuseAnEmptySelectionAndAnEndBeforeTheStart()
        Click("btnGoToStepTwo")
        Assert.True(Find(Of Label)("lblWarningNoComp").Visible)

        PickTwoCompanies()
        Click("btnGoToStepTwo")
        SetRange(New Date(2024, 6, 28), New Date(2024, 1, 2))
        Click("btnGoToStepThree")
        Assert.False(Find(Of FlowLayoutPanel)("FlpStepThree").Visible)

        ' Generate checks again: it goes back to step two and hands nothing on.
        SetRange(New Date(2024, 1, 2), New Date(2024, 6, 28))
        Click("btnGoToStepThree")
        Find(Of DateTimePicker)("dtStartPeriod").Value = New Date(2024, 7, 1)
        Click("GenerateTS")
        Assert.True(Find(Of FlowLayoutPanel)("FlpStepTwo").Visible)
        Assert.False(wizard.IsDisposed)
        Assert.Equal(0, job.EfCodeList.Count)
    End Sub

    <Fact>
    Public Sub DataTypeDecidesTheModelTheLayoutAndThePeriod()
        PickTwoCompanies()
        Click("btnGoToStepTwo")
        ' Dividends come in vertical tables only.
        Find(Of RadioButton)("rbDividend").Checked = True
        Find(Of RadioButton)("rbBasicNonAdjustedData").Checked = True
        Find(Of RadioButton)("rbHorizontal").Checked = True
        Find(Of RadioButton)("rbPeriodLast").Checked = True
        Find(Of ComboBox)("CMBNb").Text = "3"
        Find(Of ComboBox)("CMBPeriod").SelectedIndex = 1 ' Month
        Dim options As ClsTSOPtion = wizard.BuildTimeSeries().TSOptions
        Assert.Equal("DSNA", options.QuotesModel)
        Assert.Equal(2, options.QuotesMultiTable)
        Assert.Contains("Last Period:<3M>", options.GetOptionString())
        ' A count chosen from the list selects Last too; the back padding refuses a letter.
        Find(Of RadioButton)("rbPeriodRange").Checked = True
        Find(Of ComboBox)("CMBNb").SelectedIndex = 4
        Assert.True(Find(Of RadioButton)("rbPeriodLast").Checked)
        Dim letter As New KeyPressEventArgs("x"c), digit As New KeyPressEventArgs("7"c)
        Dim keyPress = GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        keyPress.Invoke(Find(Of TextBox)("txtBackPadding"), {letter})
        keyPress.Invoke(Find(Of TextBox)("txtBackPadding"), {digit})
        Assert.True(letter.Handled)
        Assert.False(digit.Handled)

        ' Intraday quotes have their full data only; a non-adjusted choice moves to it.
        Find(Of RadioButton)("rbQuotes").Checked = True
        Find(Of RadioButton)("rbBasicNonAdjustedData").Checked = True
        Find(Of RadioButton)("rbIntradayQuotes").Checked = True
        Assert.False(Find(Of Panel)("pnlPeriod").Visible)
        Assert.Equal("IFA", wizard.BuildTimeSeries().TSOptions.QuotesModel)
    End Sub

End Class
