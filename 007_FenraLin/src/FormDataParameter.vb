''' <summary>
''' Builds the collections of time-series keys for one entry of TheQRWizard.ItemsSelection, the
''' entry whose key is in txtkey.Text. Load fills the combo boxes and picks defaults, and it needs
''' txtkey.Text to be set already, because TestFieldIsDailyOrWeekly reads it. On OK the form reads
''' either range mode or point mode. Range mode covers the last N periods through LastPeriod, or a
''' span between two dates through FromToTS. Point mode covers a single offset key through TSPoint.
''' Every key is txtkey.Text, then "/", then a suffix; the results go on TheQRWizard.MyPeriod and on
''' the list entry's subitems.
''' </summary>
Public Class FormDataParameter
    ''' <summary>
    ''' Given to FormCalendar before each calendar opens and passed to OnOpenWindows on load.
    ''' </summary>
    Public myJob As ClsJob
    ''' <summary>
    ''' Putting focus on either date box selects the "from" range option and opens the calendar tied
    ''' to that box.
    ''' </summary>
    Private Sub StartPeriod_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartPeriod.GotFocus
        RBPFrom.Checked = True
        FormCalendar.myJob = myJob
        FormCalendar.Control(StartPeriod)
    End Sub

    Private Sub EndPeriod_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndPeriod.GotFocus
        RBPFrom.Checked = True
        FormCalendar.myJob = myJob
        FormCalendar.Control(EndPeriod)
    End Sub

    Private Sub DataParameter_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Runs before the defaults are set, so the daily and weekly options are already enabled or
        ' disabled for this field.
        TestFieldIsDailyOrWeekly()

        RBTSPoint.Checked = True
        RBPLast.Checked = True
        RBMonthly.Checked = True
        RBSortLeft.Checked = True
        RBEndOfPeriod.Checked = True

        CMBNb.Items.Clear()
        ' The items are Integers, and SelectedItem = 1 matches the Integer item, not a string.
        For counter = 1 To 30
            CMBNb.Items.Add(counter)
        Next
        CMBNb.SelectedItem = 1

        CMBPeriod.Items.Clear()
        CMBPeriod.Items.Add("Year")
        CMBPeriod.Items.Add("Month")
        CMBPeriod.Items.Add("Week")
        CMBPeriod.SelectedItem = "Year"

        ' The default range ends yesterday and starts one year before yesterday, so the span is
        ' about 365 days.
        StartPeriod.Text = FormatDateTime(DateAdd(DateInterval.Year, -1, DateAdd(DateInterval.Day, -1, Now)), DateFormat.ShortDate)
        EndPeriod.Text = FormatDateTime(DateAdd(DateInterval.Day, -1, Now), DateFormat.ShortDate)

        CMBTSPointRef.Items.Clear()
        CMBTSPointRef.Items.Add("Today")
        CMBTSPointRef.Items.Add("Last Fiscal Year End (LFYE)")
        CMBTSPointRef.Items.Add("Last Close Date (LCD)")
        CMBTSPointRef.Items.Add("Current Year Start (PYE)")
        CMBTSPointRef.Items.Add("Current Month Start (PME)")
        CMBTSPointRef.Items.Add("Current Week Start (PWE)")
        CMBTSPointRef.Items.Add("Manual Date")

        CMBTSPointPeriod.Items.Clear()
        CMBTSPointPeriod.Items.Add("Day (D)")
        CMBTSPointPeriod.Items.Add("Week (W)")
        CMBTSPointPeriod.Items.Add("Month (M)")
        CMBTSPointPeriod.Items.Add("Quarter (Q)")
        CMBTSPointPeriod.Items.Add("Semi-Annual (S)")
        CMBTSPointPeriod.Items.Add("Year (Y)")

        CMBTSPointNb.Items.Clear()
        ' Lists +100 down to -100. Positive values get a "+" so the sign appears in the text that
        ' TSPoint copies into the key.
        For counter = 100 To -100 Step -1
            If counter <= 0 Then
                CMBTSPointNb.Items.Add(CStr(counter))
            ElseIf counter > 0 Then
                CMBTSPointNb.Items.Add("+" & CStr(counter))
            End If
        Next
        CMBTSPointNb.SelectedItem = "0"

        OnOpenWindows(Me, myJob, True)

    End Sub

    Private Sub cmdok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdok.Click
        Dim RefCode As String = ""
        Dim NbBackP As String = ""
        Dim BackP As String = ""
        Dim str As String
        Dim str2 As String
        Dim TSPeriodInt As Integer
        Dim TSDiff As Long

        ' In range mode, "last" and "from" are two separate If blocks, so only the option that is
        ' checked writes to TheQRWizard.MyPeriod.
        If RBTSRange.Checked Then
            If RBPLast.Checked Then
                str = ""
                str2 = ""
                ' str is the reference code and str2 is the unit letter. TSPeriodInt is how many
                ' units fit in one CMBPeriod period. A pairing with no branch, such as quarterly
                ' with Month, leaves TSPeriodInt at 0, so LastPeriod returns only the bare
                ' reference key.
                If RBDaily.Checked Then
                    str = "Today"
                    str2 = "D"
                    If CMBPeriod.SelectedItem = "Year" Then ' year
                        TSPeriodInt = 365
                    ElseIf CMBPeriod.SelectedItem = "Month" Then ' month
                        TSPeriodInt = 30
                    ElseIf CMBPeriod.SelectedItem = "Week" Then
                        TSPeriodInt = 7
                    End If
                ElseIf RBWeekly.Checked Then
                    str = "CWS"
                    str2 = "W"
                    If CMBPeriod.SelectedItem = "Year" Then ' year
                        TSPeriodInt = 52
                    ElseIf CMBPeriod.SelectedItem = "Month" Then ' month
                        TSPeriodInt = 4
                    End If
                    If CMBPeriod.SelectedItem = "Week" Then
                        TSPeriodInt = 1
                    End If
                ElseIf RBMonthly.Checked Then ' monthly
                    str = "CMS"
                    str2 = "M"
                    If CMBPeriod.SelectedItem = "Year" Then ' year
                        TSPeriodInt = 12
                    ElseIf CMBPeriod.SelectedItem = "Month" Then ' month
                        TSPeriodInt = 1
                    End If
                ElseIf RBQuarterly.Checked Then ' quarterly
                    ' Quarterly steps are counted back from the current month start (CMS) and use
                    ' the letter Q.
                    str = "CMS"
                    str2 = "Q"
                    If CMBPeriod.SelectedItem = "Year" Then ' year
                        TSPeriodInt = 4
                    End If
                ElseIf RBAnnual.Checked Then ' annual
                    str = "CYS"
                    str2 = "Y"
                    If CMBPeriod.SelectedItem = "Year" Then ' year
                        TSPeriodInt = 1
                    End If
                End If

                TheQRWizard.MyPeriod.TSPeriod = "TimeSeries"
                ' LastPeriod is called twice, so TSKeyPeriod and TSRefresh each get their own
                ' Collection instance.
                TheQRWizard.MyPeriod.TSKeyPeriod = LastPeriod(CMBPeriod.SelectedItem, str, str2, TSPeriodInt, RBSortLeft.Checked)
                TheQRWizard.MyPeriod.TSRefresh = LastPeriod(CMBPeriod.SelectedItem, str, str2, TSPeriodInt, RBSortLeft.Checked)
            End If

            If RBPFrom.Checked Then
                ' DayOfYear makes DateDiff count whole days. CheckDate has already put start
                ' before end, so the count is not negative.
                TSDiff = DateDiff(DateInterval.DayOfYear, CDate(StartPeriod.Text), CDate(EndPeriod.Text))
                If RBDaily.Checked Then TSPeriodInt = 1
                If RBWeekly.Checked Then TSPeriodInt = 7
                If RBMonthly.Checked Then TSPeriodInt = 30
                If RBQuarterly.Checked Then TSPeriodInt = 30 * 3
                If RBAnnual.Checked Then TSPeriodInt = 365

                ' Example: a 365-day span with monthly frequency gives 365 / 30 = 12.17, which
                ' CInt rounds to 12, so FromToTS makes 13 keys (offsets 0 to 12).
                Dim NbPeriods As Integer = CInt(TSDiff / TSPeriodInt)
                TheQRWizard.MyPeriod.TSPeriod = "TimeSeries"
                TheQRWizard.MyPeriod.TSKeyPeriod = FromToTS(NbPeriods, RBSortLeft.Checked, RBEndOfPeriod.Checked)
                TheQRWizard.MyPeriod.TSRefresh = FromToTS(NbPeriods, RBSortLeft.Checked, RBEndOfPeriod.Checked)
            End If
        End If

        If RBTSPoint.Checked Then
            ' The text carries its sign, such as "+3" or "-2".
            NbBackP = CMBTSPointNb.Text

            If CMBTSPointRef.Text = "Today" Then RefCode = "Today"
            If CMBTSPointRef.Text = "Last Fiscal Year End (LFYE)" Then RefCode = "LFYE"
            If CMBTSPointRef.Text = "Last Close Date (LCD)" Then RefCode = "LCD"
            If CMBTSPointRef.Text = "Current Year Start (PYE)" Then RefCode = "CYS"
            If CMBTSPointRef.Text = "Current Month Start (PME)" Then RefCode = "CMS"
            If CMBTSPointRef.Text = "Current Week Start (PWE)" Then RefCode = "CWS"

            If CMBTSPointRef.Text = "Manual Date" Then
                ' A manual reference date becomes an eight-digit yyyyMMdd code in place of a named
                ' reference.
                Dim dd As DateTime = CDate(LBLManDate.Text)
                RefCode = Format(dd, "yyyyMMdd")
            End If

            If CMBTSPointPeriod.Text = "Day (D)" Then BackP = "D"
            If CMBTSPointPeriod.Text = "Week (W)" Then BackP = "W"
            If CMBTSPointPeriod.Text = "Month (M)" Then BackP = "M"
            If CMBTSPointPeriod.Text = "Quarter (Q)" Then BackP = "Q"
            If CMBTSPointPeriod.Text = "Semi-Annual (S)" Then BackP = "S"
            If CMBTSPointPeriod.Text = "Year (Y)" Then BackP = "Y"

            TheQRWizard.MyPeriod.TSPeriod = "TimeSeries"
            ' Example: reference Today, offset "-2" and Month give the single key
            ' "<txtkey>/Today-2M".
            TheQRWizard.MyPeriod.TSKeyPeriod = TSPoint(RefCode, NbBackP, BackP)
            TheQRWizard.MyPeriod.TSRefresh = TSPoint(RefCode, NbBackP, BackP)
        End If

        ' Collection is 1-based, so this replaces "TimeSeries" with the text of the first key.
        ' That is the label shown in the list.
        TheQRWizard.MyPeriod.TSPeriod = TheQRWizard.MyPeriod.TSKeyPeriod(1).ToString

        ' Late-bound: the entry is found by the same key used to prefix every generated key.
        Dim myitem As Object = TheQRWizard.ItemsSelection.Items(txtkey.Text)

        ' If the entry held only its own text, the three new subitems sit at indexes 1 to 3. The
        ' first shows the label, and the two blank ones carry the key and refresh collections in
        ' their Tag.
        myitem.SubItems.AddRange(New String() {TheQRWizard.MyPeriod.TSPeriod, "", ""})
        myitem.SubItems(2).Tag = TheQRWizard.MyPeriod.TSKeyPeriod
        myitem.SubItems(3).Tag = TheQRWizard.MyPeriod.TSRefresh

        ' Setting DialogResult closes the form when it was shown as a modal dialog.
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' Total steps = CMBNb value × units per period (Nb). A Period other than Year, Month or Week
    ''' leaves the count at 0. Example: Monthly with Year and CMBNb 2 gives 24, so Left yields
    ''' CMS-24M down to CMS-1M, then CMS. Otherwise it yields CMS, CMS-1M … CMS-24M. Offset 0 is
    ''' always the bare reference with no "-0" suffix.
    ''' </summary>
    Function LastPeriod(ByVal Period As String, ByVal str As String, ByVal str2 As String, ByVal Nb As Integer, ByVal Left As Boolean) As Collection
        Dim NbChamps As Integer
        Dim compt As New Collection
        If Period = "Year" Then
            NbChamps = CInt(CMBNb.SelectedItem) * Nb
        End If
        If Period = "Month" Then
            NbChamps = CInt(CMBNb.SelectedItem) * Nb
        End If
        If Period = "Week" Then
            NbChamps = CInt(CMBNb.SelectedItem) * Nb
        End If
        If Left Then
            ' The first two branches produce the same string, so only the zero offset differs in
            ' form.
            For counter = NbChamps To 0 Step -1
                If counter = NbChamps And counter <> 0 Then
                    compt.Add(txtkey.Text & "/" & str & "-" & counter & str2)
                Else
                    If counter = 0 Then
                        compt.Add(txtkey.Text & "/" & str)
                    Else
                        compt.Add(txtkey.Text & "/" & str & "-" & counter & str2)
                    End If
                End If
            Next
        Else
            For counter = 0 To NbChamps
                If counter = 0 Then
                    compt.Add(txtkey.Text & "/" & str)
                Else
                    compt.Add(txtkey.Text & "/" & str & "-" & counter & str2)
                End If
            Next
        End If

        Return compt

    End Function

    ''' <summary>
    ''' Makes NbChamps + 1 dates, stepping back from EndPeriod by the checked frequency. Left orders
    ''' them oldest first and can snap them to period ends. The other order is newest first and
    ''' never snaps. With no frequency checked, strb stays empty in Left mode.
    ''' </summary>
    Function FromToTS(ByRef NbChamps As Integer, ByVal Left As Boolean, ByVal endOfPeriod As Boolean) As Collection
        Dim compt As New Collection
        Dim Interval As Integer
        Dim strb As String

        strb = ""
        Interval = 0

        If Left Then
            For counter = NbChamps To 0 Step -1
                If RBDaily.Checked Then
                    strb = DateAdd(DateInterval.DayOfYear, -CDbl(counter), CDate(EndPeriod.Text)).ToString("yyyyMMdd")
                ElseIf RBWeekly.Checked Then
                    strb = DateAdd(DateInterval.WeekOfYear, -CDbl(counter), CDate(EndPeriod.Text)).ToString("yyyyMMdd")
                ElseIf RBMonthly.Checked Then
                    ' DateAdd caps the day to fit the month, so stepping back one month from the
                    ' 31st into a 30-day month gives the 30th.
                    Dim dat As DateTime = DateAdd(DateInterval.Month, -CDbl(counter), CDate(EndPeriod.Text))
                    If endOfPeriod Then
                        Dim actualLengthOfMonth As Integer = DateTime.DaysInMonth(dat.Year, dat.Month)
                        Interval = actualLengthOfMonth
                        ' The end date itself (offset 0) keeps its own day when it falls before
                        ' month end. Example: an end date on the 15th gives the last day of each
                        ' earlier month and the 15th for the last key.
                        If counter = 0 And Interval > dat.Day Then
                            Interval = dat.Day
                        End If
                    Else
                        Interval = dat.Day
                    End If
                    strb = New Date(dat.Year, dat.Month, Interval).ToString("yyyyMMdd")
                ElseIf RBQuarterly.Checked Then
                    Dim dat As DateTime = DateAdd(DateInterval.Quarter, -CDbl(counter), CDate(EndPeriod.Text))
                    If endOfPeriod Then
                        ' Quarterly steps snap to the last day of the month they land in, three
                        ' months apart.
                        Dim actualLengthOfMonth As Integer = DateTime.DaysInMonth(dat.Year, dat.Month)
                        Interval = actualLengthOfMonth
                        If counter = 0 And Interval > dat.Day Then
                            Interval = dat.Day
                        End If
                    Else
                        Interval = dat.Day
                    End If
                    strb = New Date(dat.Year, dat.Month, Interval).ToString("yyyyMMdd")
                ElseIf RBAnnual.Checked Then
                    Dim month As Integer = 12
                    Dim dat As DateTime = DateAdd(DateInterval.Year, -CDbl(counter), CDate(EndPeriod.Text))
                    If endOfPeriod Then
                        ' Earlier keys become December 31 of each year.
                        Interval = 31
                        month = 12
                        ' When the end date is not December 31, the last key takes the end date's
                        ' month and day instead of December 31.
                        If counter = 0 And (Interval > dat.Day Or dat.Month <> month) Then
                            Interval = dat.Day
                            month = dat.Month
                        End If
                    Else
                        Interval = dat.Day
                        month = dat.Month
                    End If
                    strb = New Date(dat.Year, month, Interval).ToString("yyyyMMdd")
                End If
                compt.Add(txtkey.Text & "/" & strb)
            Next
        Else
            For counter = 0 To NbChamps
                ' Round-trips through the current culture's date text before reformatting as
                ' yyyyMMdd.
                If RBDaily.Checked Then strb = CStr(DateAdd(DateInterval.DayOfYear, -CDbl(counter), CDate(EndPeriod.Text)))
                If RBWeekly.Checked Then strb = CStr(DateAdd(DateInterval.WeekOfYear, -CDbl(counter), CDate(EndPeriod.Text)))
                If RBMonthly.Checked Then strb = CStr(DateAdd(DateInterval.Month, -CDbl(counter), CDate(EndPeriod.Text)))
                If RBQuarterly.Checked Then strb = CStr(DateAdd(DateInterval.Quarter, -CDbl(counter), CDate(EndPeriod.Text)))
                If RBAnnual.Checked Then strb = CStr(DateAdd(DateInterval.Year, -CDbl(counter), CDate(EndPeriod.Text)))
                Dim dateObj As Date = CDate(strb)
                strb = Format(dateObj, "yyyyMMdd")
                compt.Add(txtkey.Text & "/" & strb)
            Next
        End If
        Return compt
    End Function

    ''' <summary>
    ''' Always returns exactly one key. A zero offset gives just the reference code. Otherwise the
    ''' code is joined to the signed count and the unit letter, for example "CMS+3Q". CDbl accepts
    ''' the leading "+".
    ''' </summary>
    Function TSPoint(ByRef RefCode As String, ByRef NbBackP As String, ByRef BackP As String) As Collection
        Dim compt As New Collection
        If CDbl(NbBackP) = 0 Then
            compt.Add(txtkey.Text & "/" & RefCode)
        Else
            compt.Add(txtkey.Text & "/" & RefCode & NbBackP & BackP)
        End If
        Return compt
    End Function

    ''' <summary>
    ''' Limits frequencies to the chosen period. Week turns off monthly, quarterly and annual. Month
    ''' keeps only monthly of those three. Daily and weekly are governed separately by
    ''' TestFieldIsDailyOrWeekly.
    ''' </summary>
    Private Sub CMBPeriod_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CMBPeriod.SelectedIndexChanged
        If CMBPeriod.SelectedItem = "Month" Then
            RBMonthly.Enabled = True
            RBQuarterly.Enabled = False
            RBAnnual.Enabled = False
        ElseIf CMBPeriod.SelectedItem = "Week" Then
            RBMonthly.Enabled = False
            RBQuarterly.Enabled = False
            RBAnnual.Enabled = False
        Else
            RBMonthly.Enabled = True
            RBQuarterly.Enabled = True
            RBAnnual.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Any choice of reference switches to point mode. Manual Date shows the label with the current
    ''' time and opens the calendar tied to it; cmdok_Click later parses that label text.
    ''' </summary>
    Private Sub CMBTSPointRef_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CMBTSPointRef.SelectedIndexChanged
        RBTSPoint.Checked = True
        If CMBTSPointRef.SelectedItem = "Manual Date" Then
            LBLManDate.Visible = True
            LBLManDate.Text = Now()
            LBLManDate.Refresh()
            FormCalendar.myJob = myJob
            FormCalendar.Control(LBLManDate)
        Else
            LBLManDate.Visible = False
        End If
        cmdok.Enabled = True
    End Sub

    ''' <summary>
    ''' Entering groups 1 to 3 selects range mode; entering groups 4 and 5 selects point mode.
    ''' </summary>
    Private Sub GroupBox1_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox1.Enter
        RBTSRange.Checked = True
    End Sub

    Private Sub GroupBox2_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox2.Enter
        RBTSRange.Checked = True
    End Sub

    Private Sub GroupBox3_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox3.Enter
        RBTSRange.Checked = True
    End Sub

    Private Sub GroupBox4_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox4.Enter
        RBTSPoint.Checked = True
    End Sub

    Private Sub GroupBox5_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox5.Enter
        RBTSPoint.Checked = True
    End Sub

    ''' <summary>
    ''' Leaving either date box re-checks the order of the two dates.
    ''' </summary>
    Private Sub StartPeriod_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartPeriod.LostFocus
        CheckDate()
    End Sub

    Private Sub EndPeriod_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndPeriod.LostFocus
        CheckDate()
    End Sub

    Private Sub CheckDate()
        ' Swaps the texts so the start never follows the end. Non-date text in either box leaves
        ' both texts as they are.
        If IsDate(StartPeriod.Text) AndAlso IsDate(EndPeriod.Text) AndAlso CDate(StartPeriod.Text) > CDate(EndPeriod.Text) Then
            Dim tmp As String = StartPeriod.Text
            Dim tmp1 As String = EndPeriod.Text
            StartPeriod.Text = tmp1
            EndPeriod.Text = tmp
        End If
    End Sub

    ''' <summary>
    ''' Removes the list entry only while MyPeriod.TSPeriod is Nothing. If an OK has stored a period
    ''' there that is still set, cancelling keeps the entry.
    ''' </summary>
    Private Sub CmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdCancel.Click
        If IsNothing(TheQRWizard.MyPeriod.TSPeriod) Then
            TheQRWizard.ItemsSelection.Items.RemoveByKey(txtkey.Text)
        End If
    End Sub

    ''' <summary>
    ''' Changing the range option enables OK, as choosing a point reference does.
    ''' </summary>
    Private Sub RBTSRange_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBTSRange.CheckedChanged
        cmdok.Enabled = True
    End Sub

    ''' <summary>
    ''' Looks up the field for txtkey.Text. A field name containing "Monthly Hist" disables the
    ''' daily and weekly options.
    ''' </summary>
    Private Sub TestFieldIsDailyOrWeekly()
        Dim dico As ClsDicoItem = GetDicoInfo(txtkey.Text)

        If dico.GetFieldName().Contains("Monthly Hist") Then
            RBDaily.Enabled = False
            RBWeekly.Enabled = False
        Else
            RBDaily.Enabled = True
            RBWeekly.Enabled = True
        End If
    End Sub

    Private Sub StartPeriod_TextChanged(sender As Object, e As EventArgs) Handles StartPeriod.TextChanged

    End Sub
End Class
