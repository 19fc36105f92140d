''' <summary>
''' Dialog that edits the time-series retrieval options held in TSOptions for the job in myJob. On
''' load it applies default selections and, when EditTS is True, LoadData decodes the stored option
''' codes back onto the radio buttons, combos and text boxes. Each data-type radio handler first
''' re-enables every option through EnabledAll, then disables and preselects the ones that type
''' cannot use, and RefreshCountCol compares the output's column count with the columns left on the
''' sheet. CMDOk_Click encodes the controls back into TSOptions codes, checks the market-cap period
''' limit, and closes. Set myJob, EditTS and TSOptions before the form loads, because Load reads all
''' three.
''' </summary>
Public Class FormTS

    ''' <summary>
    ''' Edited in place: LoadData reads it when EditTS is True, and CMDOk_Click overwrites its
    ''' fields before validating, so a rejected OK has already changed it.
    ''' </summary>
    Public TSOptions As New ClsTSOPtion
    ''' <summary>
    ''' When True, Load calls LoadData so the stored options replace the defaults set by CheckedAll.
    ''' </summary>
    Public EditTS As Boolean = False
    Public InitCompleted As Boolean
    ''' <summary>
    ''' Passed to the calendar and the window open/close helpers; RefreshCountCol reads its
    ''' ExcelVersion and Col and returns without updating anything while it is Nothing.
    ''' </summary>
    Public myJob As ClsJob
    ''' <summary>
    ''' Set once RefreshCountCol has shown the column overflow warning, so the warning appears at
    ''' most once per form instance even though the red label keeps updating.
    ''' </summary>
    Public DisplayMessage As Boolean = False


    ''' <summary>
    ''' Focusing either date box switches the period mode to the explicit range and opens the shared
    ''' calendar form bound to that box.
    ''' </summary>
    Private Sub TSStartPeriod_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSStartPeriod.GotFocus
        RBPFrom.Checked = True
        FormCalendar.myJob = myJob
        FormCalendar.Control(TSStartPeriod)
    End Sub

    Private Sub TSEndPeriod_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSEndPeriod.GotFocus
        RBPFrom.Checked = True
        FormCalendar.myJob = myJob
        FormCalendar.Control(TSEndPeriod)
    End Sub

    ''' <summary>
    ''' Tests whether horizontal layout is enabled, not whether it is checked; after a type handler
    ''' disables RBMultiHorizontal, callers therefore fall back to vertical.
    ''' </summary>
    Private Function CheckedHorizontal() As Boolean
        CheckedHorizontal = False
        If RBMultiHorizontal.Enabled Then
            CheckedHorizontal = True
        End If
    End Function

    ''' <summary>
    ''' Each type handler calls this first, so restrictions left by the previously selected type are
    ''' cleared before the new type applies its own.
    ''' </summary>
    Private Sub EnabledAll()
        RBBA.Enabled = True
        RBFA.Enabled = True
        RBNA.Enabled = True
        RBMultiHorizontal.Enabled = True
        RBMultiVertical.Enabled = True
        RBDaily.Enabled = True
        RBDailyRebased.Enabled = True
        RBWeekly.Enabled = True
        RBMonthly.Enabled = True
        RBQuarterly.Enabled = True
        RBAnnual.Enabled = True
        GBType.Enabled = True
        GBFields.Enabled = True
        GBFrequency.Enabled = True
        ChkConvertGBXGBP.Enabled = True
        If EditTS Then
            'Do nothing
        Else
        End If
    End Sub

    ''' <summary>
    ''' Default selections, used on load before LoadData and again after OK saves.
    ''' </summary>
    Private Sub CheckedAll()
        RBQuo.Checked = True
        RBBA.Checked = True
        RBPLast.Checked = True
        RBDaily.Checked = True
        RBCurrLOCAL.Checked = True
        RBHeaderY.Checked = True
        RBSortDesc.Checked = True
        If CheckedHorizontal() = True Then
            RBMultiHorizontal.Checked = True
        Else
            RBMultiVertical.Checked = True
        End If
        ChkConvertGBXGBP.Checked = True
    End Sub

    ''' <summary>
    ''' CMBNb holds the Integers 1 to 30, so setting SelectedItem to the Integer 1 matches an item;
    ''' the period combo defaults to one year.
    ''' </summary>
    Private Sub LoadCbLastPeriod()
        CMBNb.Items.Clear()
        Dim i As Integer
        For i = 1 To 30
            CMBNb.Items.Add(i)
        Next
        CMBNb.SelectedItem = 1
        CMBPeriod.Items.Clear()
        CMBPeriod.Items.Add("Year")
        CMBPeriod.Items.Add("Month")
        CMBPeriod.Items.Add("Week")
        CMBPeriod.SelectedItem = "Year"
    End Sub

    ''' <summary>
    ''' QuotesModel's first character picks the data type and the next two pick the detail level:
    ''' "QFA" gives Quotes with full detail, and any Quotes or Dividend suffix other than SA or FA
    ''' (such as "SNA") selects non-adjusted. Market cap always maps to basic, and for "R" the
    ''' suffix is read from the third character.
    ''' </summary>
    Private Sub LoadData()
        'Quote Model
        Select Case Strings.Left(TSOptions.QuotesModel, 1)
            Case "Q"
                RBQuo.Checked = True
                If Mid(TSOptions.QuotesModel, 2, 2) = "SA" Then
                    RBBA.Checked = True
                ElseIf Mid(TSOptions.QuotesModel, 2, 2) = "FA" Then
                    RBFA.Checked = True
                Else
                    RBNA.Checked = True
                End If
            Case "M"
                RBMcap.Checked = True
                RBBA.Checked = True
            Case "D"
                RBDiv.Checked = True
                If Mid(TSOptions.QuotesModel, 2, 2) = "SA" Then
                    RBBA.Checked = True
                ElseIf Mid(TSOptions.QuotesModel, 2, 2) = "FA" Then
                    RBFA.Checked = True
                Else
                    RBNA.Checked = True
                End If
            Case "E"
                RBEstSP.Checked = True
                If Mid(TSOptions.QuotesModel, 2, 2) = "SA" Then
                    RBBA.Checked = True
                Else

                    RBFA.Checked = True
                End If
            Case "T"
                RbTGP.Checked = True
                If Mid(TSOptions.QuotesModel, 2, 2) = "SA" Then
                    RBBA.Checked = True
                Else

                    RBFA.Checked = True
                End If
            Case "R"
                RBEtb.Checked = True
                If Mid(TSOptions.QuotesModel, 3, 2) = "SA" Then
                    RBBA.Checked = True
                Else
                    RBFA.Checked = True
                End If
        End Select
        ' "ETB" starts with "E", so the Select above has already checked the estimates type and
        ' full detail; this line overrides that with RBEtb.
        If TSOptions.QuotesModel = "ETB" Then RBEtb.Checked = True
        'Quote Period
        If TSOptions.QuotesLast Then
            RBPLast.Checked = True
            CMBNb.SelectedItem = TSOptions.QuotesLastPeriodN

            ' FindString matches the start of an item case-insensitively, so the one-letter code
            ' stored by CMDOk_Click, such as "Y", selects "Year".
            CMBPeriod.SelectedIndex = CMBPeriod.FindString(TSOptions.QuotesLastPeriod)
        Else
            If TSOptions.QuotesAll Then
                RBFull.Checked = True
            Else
                RBPFrom.Checked = True
                TSStartPeriod.Text = LocalDate2String(TSOptions.QuotesMinDate)
                TSEndPeriod.Text = LocalDate2String(TSOptions.QuotesMaxDate)
            End If
        End If
        'Quote Frequency
        Select Case TSOptions.QuotesFreq
            Case "D"
                RBDaily.Checked = True
            Case "W"
                RBWeekly.Checked = True
            Case "E"
                RBDailyRebased.Checked = True
            Case "M"
                RBMonthly.Checked = True
            Case "Q"
                RBQuarterly.Checked = True
            Case "Y"
                RBAnnual.Checked = True
        End Select
        'Sorting
        If TSOptions.QuotesSortAscending Then
            RBSortAsc.Checked = True
        Else
            RBSortDesc.Checked = True
        End If
        'Table Header
        If TSOptions.QuotesGenHeader Then
            RBHeaderY.Checked = True
        Else
            RBHeaderN.Checked = True
        End If
        ' 2 means vertical and 1 horizontal; any other value keeps the layout chosen by
        ' CheckedAll.
        Select Case TSOptions.QuotesMultiTable
            Case 2
                RBMultiVertical.Checked = True
            Case 1
                RBMultiHorizontal.Checked = True
        End Select
        Select Case TSOptions.CurrencyToDisplay
            Case "LOCAL"
                RBCurrLOCAL.Checked = True
            Case "EUR"
                RBCurrEUR.Checked = True
            Case "USD"
                RBCurrUSD.Checked = True
        End Select
        TSBackDays.Text = TSOptions.MaxDaysBackPadding
        ChkConvertGBXGBP.Checked = TSOptions.ConvertCentsToDevise
        txtNAValue.Text = TSOptions.DefaultValue
    End Sub

    Private Sub FormTS_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        StopProgressBar(Nothing)
        If InitCompleted Then
        End If
    End Sub

    ''' <summary>
    ''' Order matters: defaults are applied and the period combos filled before LoadData, so stored
    ''' values overwrite the defaults and LoadData can select existing combo items. Each Checked
    ''' assignment raises that radio's CheckedChanged handler, which may enable, disable or check
    ''' other options.
    ''' </summary>
    Private Sub FormTS_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        OnOpenWindows(Me, myJob, True)
        ' Start defaults to one year before yesterday and end to yesterday, both as short dates.
        TSStartPeriod.Text = FormatDateTime(DateAdd(DateInterval.Year, -1, DateAdd(DateInterval.Day, -1, Now)), DateFormat.ShortDate)
        TSEndPeriod.Text = FormatDateTime(DateAdd(DateInterval.Day, -1, Now), DateFormat.ShortDate)
        TSBackDays.Text = "10"
        txtNAValue.Text = "#NA"
        EnabledAll()
        CheckedAll()
        LoadCbLastPeriod()

        If EditTS Then
            LoadData()
        End If

        ' The trade booster type can only be chosen by admin users, as it is not made visible
        ' otherwise.
        If UserProfile.IsAdmin Then
            RBEtb.Visible = True
        End If
        ToolTip1.SetToolTip(PictureBox1, "If no Close Price is available, retrieves the last available Close Price " & vbCrLf & " within the specified number of days. Useful for illiquid companies")
        ' True suppresses the overflow popup during load; only the label text and colour are
        ' updated.
        RefreshCountCol(True)
        TSOptions.OutputWrite(myJob)
    End Sub

    ''' <summary>
    ''' Runs on both check and uncheck; GetInfos, EnabledAll and the recount always run, while the
    ''' restrictions apply only when market cap becomes checked.
    ''' </summary>
    Private Sub RBMcap_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBMcap.CheckedChanged
        GetInfos()
        EnabledAll()
        If RBMcap.Checked Then
            RBNA.Enabled = False
            RBFA.Enabled = False
            RBDaily.Enabled = True
            RBDailyRebased.Enabled = True
            RBWeekly.Enabled = True
            ' Market cap has no cents conversion and only basic detail, and defaults to monthly
            ' frequency.
            ChkConvertGBXGBP.Checked = False
            ChkConvertGBXGBP.Enabled = False
            RBBA.Checked = True
            RBMonthly.Checked = True
            If CheckedHorizontal() Then
                RBMultiHorizontal.Checked = True
            Else
                RBMultiVertical.Checked = True
            End If
        End If
        RefreshCountCol(False)
    End Sub

    ''' <summary>
    ''' Quotes resets to its own defaults, which differ from CheckedAll by choosing daily rebased
    ''' rather than daily frequency.
    ''' </summary>
    Private Sub RBQuo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBQuo.CheckedChanged
        GetInfos()
        EnabledAll()
        If RBQuo.Checked Then
            RBBA.Checked = True
            RBPLast.Checked = True
            RBDailyRebased.Checked = True
            RBCurrLOCAL.Checked = True
            RBHeaderY.Checked = True

            RBSortDesc.Checked = True
            If CheckedHorizontal() Then
                RBMultiHorizontal.Checked = True

            Else
                RBMultiVertical.Checked = True
            End If
        End If
        RefreshCountCol(False)
    End Sub

    ''' <summary>
    ''' Disabling the frequency group and horizontal layout makes CheckedHorizontal return False, so
    ''' dividends always switch to vertical.
    ''' </summary>
    Private Sub RBDiv_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBDiv.CheckedChanged
        GetInfos()
        EnabledAll()
        If RBDiv.Checked Then
            GBFrequency.Enabled = False
            RBMultiHorizontal.Enabled = False
            RBBA.Checked = True
            If CheckedHorizontal() Then
                RBMultiHorizontal.Checked = True
            Else
                RBMultiVertical.Checked = True
            End If
        End If
        RefreshCountCol(False)
    End Sub

    ''' <summary>
    ''' Estimates allow only monthly frequency and basic or full detail; horizontal is disabled, so
    ''' vertical is chosen below.
    ''' </summary>
    Private Sub RBEstSP_CheckedChanged(sender As Object, e As EventArgs) Handles RBEstSP.CheckedChanged
        GetInfos()
        EnabledAll()
        If RBEstSP.Checked Then
            RBNA.Enabled = False
            RBDaily.Enabled = False
            RBDailyRebased.Enabled = False
            RBWeekly.Enabled = False
            RBQuarterly.Enabled = False
            RBAnnual.Enabled = False
            RBMultiHorizontal.Enabled = False
            RBMonthly.Checked = True
            RBBA.Checked = True
            If CheckedHorizontal() Then
                RBMultiHorizontal.Checked = True
            Else
                RBMultiVertical.Checked = True
            End If
        End If
        RefreshCountCol(False)
    End Sub

    ''' <summary>
    ''' Trade booster unchecks and disables all three detail options; CMDOk_Click then appends no
    ''' suffix and stores "ETB" anyway.
    ''' </summary>
    Private Sub RBEstR_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBEtb.CheckedChanged
        GetInfos()
        EnabledAll()
        If RBEtb.Checked Then
            RBNA.Enabled = False
            RBFA.Enabled = False
            RBBA.Enabled = False
            RBMultiHorizontal.Enabled = False
            RBDaily.Checked = True
            RBNA.Checked = False
            RBFA.Checked = False
            RBBA.Checked = False
            RBMultiVertical.Checked = True
        End If
        RefreshCountCol(False)
    End Sub

    Private Sub RBDaily_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBDaily.CheckedChanged
        If RBDaily.Checked Then
        End If
    End Sub

    ''' <summary>
    ''' Non-adjusted quotes cannot use daily rebased frequency, so it moves to daily; the rebased
    ''' option stays disabled until a type handler calls EnabledAll.
    ''' </summary>
    Private Sub RBNA_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBNA.CheckedChanged
        GetInfos()
        If RBNA.Checked And RBQuo.Checked Then
            If RBDailyRebased.Checked Then RBDaily.Checked = True
            RBDailyRebased.Enabled = False
        End If
        RefreshCountCol(False)
    End Sub

    ''' <summary>
    ''' QuotesModel is rebuilt as type letter plus detail suffix: Quotes with full gives "QFA",
    ''' market cap with basic gives "MSNA" rather than "MSA", and trade booster replaces the whole
    ''' code with "ETB".
    ''' </summary>
    Private Sub CMDOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMDOk.Click
        'Quote Model
        If RBQuo.Checked Then
            TSOptions.QuotesModel = "Q"
        End If
        If RBMcap.Checked Then
            TSOptions.QuotesModel = "M"
        End If
        If RBDiv.Checked Then
            TSOptions.QuotesModel = "D"
        End If
        If RBEstSP.Checked Then
            TSOptions.QuotesModel = "E"
        End If
        If RbTGP.Checked Then
            TSOptions.QuotesModel = "T"
        End If
        If RBBA.Checked Then
            If TSOptions.QuotesModel = "M" Then
                TSOptions.QuotesModel = TSOptions.QuotesModel & "SNA"
            Else
                TSOptions.QuotesModel = TSOptions.QuotesModel & "SA"
            End If
        ElseIf RBFA.Checked Then
            TSOptions.QuotesModel = TSOptions.QuotesModel & "FA"
        ElseIf RBNA.Checked Then
            TSOptions.QuotesModel = TSOptions.QuotesModel & "SNA"
        End If
        If RBEtb.Checked Then
            TSOptions.QuotesModel = "ETB"
        End If
        'Quote with header
        TSOptions.QuotesGenHeader = RBHeaderY.Checked
        'Quote Period
        If RBDaily.Checked Then
            TSOptions.QuotesFreq = "D"
        ElseIf RBDailyRebased.Checked Then
            TSOptions.QuotesFreq = "E"
        ElseIf RBWeekly.Checked Then
            TSOptions.QuotesFreq = "W"
        ElseIf RBMonthly.Checked Then
            TSOptions.QuotesFreq = "M"
        ElseIf RBQuarterly.Checked Then
            TSOptions.QuotesFreq = "Q"
        ElseIf RBAnnual.Checked Then
            TSOptions.QuotesFreq = "Y"
        End If
        ' Padding is True exactly when daily rebased is the frequency.
        TSOptions.QuotesPadding = RBDailyRebased.Checked
        'Table format output
        If RBMultiVertical.Checked Then
            TSOptions.QuotesMultiTable = 2
        ElseIf RBMultiHorizontal.Checked Then
            TSOptions.QuotesMultiTable = 1
        End If
        'Sorting
        TSOptions.QuotesSortAscending = RBSortAsc.Checked
        'Quote Period
        TSOptions.QuotesLast = RBPLast.Checked
        If RBPLast.Checked Then
            'Quote Last
            TSOptions.QuotesLastPeriod = Strings.Left(CMBPeriod.SelectedItem, 1)
            TSOptions.QuotesLastPeriodN = CMBNb.SelectedItem
            ' DateSerial rolls day 0 back to the last day of the previous month, so this is always
            ' yesterday. CalculateMinDate is then called with the non-adjusted flag.
            TSOptions.QuotesMaxDate = DateSerial(Now.Year, Now.Month, Now.Day - 1)
            TSOptions.CalculateMinDate(RBNA.Checked, False)
        End If
        ' Full history stores the period code "A" and ends at yesterday.
        TSOptions.QuotesAll = RBFull.Checked
        If RBFull.Checked Then
            TSOptions.QuotesAll = True
            TSOptions.QuotesLastPeriod = "A"
            TSOptions.QuotesMaxDate = DateSerial(Now.Year, Now.Month, Now.Day - 1)
            TSOptions.CalculateMinDate(RBNA.Checked, False)
        End If
        ' The explicit range is taken from the two text boxes, parsed by LocalDateConv.
        If RBPFrom.Checked Then
            TSOptions.QuotesMaxDate = LocalDateConv(TSEndPeriod.Text)
            TSOptions.QuotesMinDate = LocalDateConv(TSStartPeriod.Text)
        End If
        If RBCurrEUR.Checked Then
            TSOptions.CurrencyToDisplay = "EUR"
        ElseIf RBCurrUSD.Checked Then
            TSOptions.CurrencyToDisplay = "USD"
        Else
            TSOptions.CurrencyToDisplay = "LOCAL"
        End If
        ' Non-numeric text makes CInt throw and falls back to 5; negatives clamp to 0, so "-3"
        ' becomes 0 and "abc" becomes 5. The normalised value is then written back to the box.
        Try
            TSOptions.MaxDaysBackPadding = Math.Max(CInt(TSBackDays.Text), 0)
        Catch ex As Exception
            TSOptions.MaxDaysBackPadding = 5
        End Try
        TSBackDays.Text = TSOptions.MaxDaysBackPadding
        TSOptions.ConvertCentsToDevise = ChkConvertGBXGBP.Checked
        TSOptions.DefaultValue = Trim(txtNAValue.Text)
        ' Daily, rebased and weekly market caps are limited to two years: more than 2 "Year" or
        ' more than 24 "Month" periods is rejected, as is an explicit range over 730 days.
        ' Rejection clears the dialog result and exits before Close, so the dialog stays open.
        If (RBMcap.Checked And (RBDaily.Checked Or RBDailyRebased.Checked Or RBWeekly.Checked)) Then
            Dim strMessageCheck As String = "Daily and Weekly Historical Market Capitalisations are only available for the past 2 years. Please change your Frequency or reduce your Period."
            If RBPLast.Checked = True Then
                If CMBPeriod.SelectedItem.Equals("Year") And CMBNb.SelectedItem > 2 Then
                    FormMain.InvoqueIfMessageBox(strMessageCheck, System.Windows.MessageBoxButton.OK, "https://helpcenter.example/excel-add-in/latest/", Nothing, False)
                    Me.DialogResult = Windows.Forms.DialogResult.None
                    Exit Sub
                ElseIf CMBPeriod.SelectedItem.Equals("Month") And CMBNb.SelectedItem > 24 Then
                    FormMain.InvoqueIfMessageBox(strMessageCheck, System.Windows.MessageBoxButton.OK, "https://helpcenter.example/excel-add-in/latest/", Nothing, False)
                    Me.DialogResult = Windows.Forms.DialogResult.None
                    Exit Sub
                End If
            ElseIf RBPFrom.Checked = True Then
                ' DayOfYear counts whole days here, like Day, so a 731-day range is rejected and a
                ' 730-day range accepted; the texts are parsed with the current culture.
                If DateDiff(DateInterval.DayOfYear, Convert.ToDateTime(TSStartPeriod.Text), Convert.ToDateTime(TSEndPeriod.Text)) > 730 Then
                    FormMain.InvoqueIfMessageBox(strMessageCheck, System.Windows.MessageBoxButton.OK, "https://helpcenter.example/excel-add-in/latest/", Nothing, False)
                    Me.DialogResult = Windows.Forms.DialogResult.None
                    Exit Sub
                End If
            End If
        End If
        ' After saving, controls are reset to defaults before the form closes.
        EnabledAll()
        CheckedAll()
        Me.Close()
    End Sub

    Private Sub TSStartPeriod_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSStartPeriod.LostFocus
        CheckDate()
    End Sub

    Private Sub TSEndPeriod_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSEndPeriod.LostFocus
        CheckDate()
    End Sub

    ''' <summary>
    ''' Swaps the two dates when the start is later than the end, so the range is always ordered;
    ''' both boxes must hold text CDate can parse.
    ''' </summary>
    Private Sub CheckDate()
        If CDate(TSStartPeriod.Text) > CDate(TSEndPeriod.Text) Then
            Dim Tmp As String = TSStartPeriod.Text
            TSStartPeriod.Text = TSEndPeriod.Text
            TSEndPeriod.Text = Tmp
        End If
    End Sub

    Private Sub CMDCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMDCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The description depends on both type and detail level; when no combination matches, such as
    ''' target price with non-adjusted, the label keeps its previous text. Refresh repaints at once.
    ''' </summary>
    Private Sub GetInfos()
        If RBQuo.Checked Then
            If RBBA.Checked Then
                lblInfos.Text = "Retrieves the Adjusted Close Price"
            ElseIf RBFA.Checked Then
                lblInfos.Text = "Retrieves Adjusted Open, High, Low and Close Prices and the Volume"
            ElseIf RBNA.Checked Then
                lblInfos.Text = "Retrieves the Non Adjusted Close Price. To add the Adjustment Factor and the Currency, select Vertical Table in the Output Table setting"
            End If
        ElseIf RBMcap.Checked Then
            If RBBA.Checked Then
                lblInfos.Text = "Retrieves the Market Capitalisation"
            ElseIf RBFA.Checked Then
                lblInfos.Text = ""
            ElseIf RBNA.Checked Then
                lblInfos.Text = ""
            End If
        ElseIf RBDiv.Checked Then
            If RBBA.Checked Then
                lblInfos.Text = "Retrieves main information about the Adjusted Dividend"
            ElseIf RBFA.Checked Then
                lblInfos.Text = "Retrieves detailed information about the Adjusted Dividend"
            ElseIf RBNA.Checked Then
                lblInfos.Text = "Retrieves main information about the Non Adjusted Dividend. To add the Adjustment Factor, select Vertical Table in the Output Table setting"
            End If
        ElseIf RBEstSP.Checked Then
            If RBBA.Checked Then
                lblInfos.Text = "Retrieves main information about the Estimates"
            ElseIf RBFA.Checked Then
                lblInfos.Text = "Retrieves detailed information about the Estimates"
            ElseIf RBNA.Checked Then
                lblInfos.Text = ""
            End If
        ElseIf RBEtb.Checked Then
            lblInfos.Text = "Retrieves the Equity Trade Booster scores"
        ElseIf RbTGP.Checked Then
            If RBBA.Checked Then
                lblInfos.Text = "Retrieves main information about the Target Price"
            ElseIf RBFA.Checked Then
                lblInfos.Text = "Retrieves detailed information about the Target Price"
            End If
        End If
        Me.Refresh()
    End Sub

    Private Sub RBBA_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBBA.CheckedChanged
        GetInfos()
        RefreshCountCol(False)
    End Sub

    Private Sub RBFA_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBFA.CheckedChanged
        GetInfos()
        RefreshCountCol(False)
    End Sub

    ''' <summary>
    ''' MaxCol is 256 for ExcelVersion below 12 and 16384 otherwise, also 256 if reading the version
    ''' throws. Columns left are MaxCol minus myJob.Col. For example, with 16384 columns and Col
    ''' 16380 only 4 remain, while vertical full quotes need 5+1+2 = 8, so the label turns red.
    ''' Errors in the count are swallowed and the label left as it was.
    ''' </summary>
    Public Sub RefreshCountCol(Optional ByRef FromLoad As Object = False)
        If IsNothing(myJob) Then Exit Sub

        Dim NbCol As Long
        Dim MaxCol As Long
        Try
            If myJob.ExcelVersion < 12 Then
                MaxCol = 256
            Else
                MaxCol = 16384
            End If
        Catch ex As Exception
            MaxCol = 256
        End Try
        Try
            NbCol = GetNbCol()
            ' Horizontal tables add nothing; vertical tables add 1 column for trade booster, none
            ' for dividends and 2 for every other type.
            If RBMultiHorizontal.Checked Then
            Else
                If RBEtb.Checked Then
                    NbCol += 1
                ElseIf RBDiv.Checked Then
                Else
                    NbCol += 2
                End If
            End If
            lblCountCol.Text = NbCol & " / " & (MaxCol - myJob.Col)
            If NbCol > (MaxCol - myJob.Col) Then
                ' FromLoad is an Object, so Not works on the boxed Boolean passed by callers.
                If Not (FromLoad) Then
                    If Not DisplayMessage Then
                        FormMain.InvoqueIfMessageBox("Number of columns exceeded", System.Windows.MessageBoxButton.OK, "https://helpcenter.example/excel-add-in/latest/", Nothing, False)
                        DisplayMessage = True

                    End If
                End If
                lblCountCol.ForeColor = Color.FromArgb(245, 75, 75)
            Else
                lblCountCol.ForeColor = Color.White
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Base column count for the selected type and detail; the first matching branch wins and an
    ''' unmatched combination returns 0. Quotes basic gives 1, or 2 when vertical.
    ''' </summary>
    Public Function GetNbCol() As Integer
        GetNbCol = 0
        If RBQuo.Checked And RBBA.Checked Then
            GetNbCol = 1
            If RBMultiVertical.Checked Then
                GetNbCol += 1
            End If
        ElseIf RBEtb.Checked Then
            GetNbCol = 8
        ElseIf RBQuo.Checked And RBFA.Checked Then
            GetNbCol = 5
            If RBMultiVertical.Checked Then
                GetNbCol += 1
            End If
        ElseIf RBQuo.Checked And RBNA.Checked Then
            If RBMultiVertical.Checked Then
                GetNbCol = 3
            Else
                GetNbCol = 1
            End If
        ElseIf RBMcap.Checked And RBBA.Checked Then
            If RBMultiVertical.Checked Then
                GetNbCol = 4
            Else
                GetNbCol = 1
            End If
        ElseIf RBDiv.Checked And RBBA.Checked Then
            GetNbCol = 4
        ElseIf RBDiv.Checked And RBNA.Checked Then
            GetNbCol = 5
        ElseIf RBDiv.Checked And RBFA.Checked Then
            GetNbCol = 9
        ElseIf RBEstSP.Checked And RBBA.Checked Then
            GetNbCol = 7
        ElseIf RBEstSP.Checked And RBFA.Checked Then
            GetNbCol = 27
        ElseIf RbTGP.Checked And RBBA.Checked Then
            GetNbCol = 2
        ElseIf RbTGP.Checked And RBFA.Checked Then
            GetNbCol = 8
        End If
    End Function

    ''' <summary>
    ''' Currency choice is not read by GetNbCol, so these recounts only refresh the label and
    ''' overflow colour.
    ''' </summary>
    Private Sub RBCurrLOCAL_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBCurrLOCAL.CheckedChanged
        RefreshCountCol(False)
    End Sub

    Private Sub RBCurrEUR_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBCurrEUR.CheckedChanged
        RefreshCountCol(False)
    End Sub

    Private Sub RBCurrUSD_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBCurrUSD.CheckedChanged
        RefreshCountCol(False)
    End Sub

    Private Sub RBMultiHorizontal_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBMultiHorizontal.CheckedChanged
        RefreshCountCol(False)
    End Sub
    Private Sub RBMultiVertical_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBMultiVertical.CheckedChanged
        RefreshCountCol(False)
    End Sub

    ''' <summary>
    ''' Target price allows basic or full detail only and forces vertical layout with monthly
    ''' frequency while the frequency group is disabled.
    ''' </summary>
    Private Sub RbTGP_CheckedChanged(sender As Object, e As EventArgs) Handles RbTGP.CheckedChanged
        GetInfos()
        EnabledAll()
        If RbTGP.Checked Then
            RBNA.Enabled = False
            RBFA.Enabled = True
            RBBA.Enabled = True
            RBMultiHorizontal.Enabled = False
            GBFrequency.Enabled = False


            RBNA.Checked = False
            RBFA.Checked = False
            RBBA.Checked = True
            RBMultiVertical.Checked = True
            RBMonthly.Checked = True
        End If
        RefreshCountCol(False)
    End Sub

    ''' <summary>
    ''' Passes the cancel arguments to OnClosingForm together with the job.
    ''' </summary>
    Private Sub FormTS_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        OnClosingForm(Me, myJob, e)
    End Sub
End Class
