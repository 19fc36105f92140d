''' <summary>
''' A dialog where the user picks one period type for a selected item: Annual, Interim, or LTM at a
''' date. The result is stored in MyPeriod for the caller to read. Load fills the year and period
''' combos with defaults taken from the current date. Choosing a type shows its group box, and
''' focusing a combo checks the radio button beside it. OK then reads the checked radio and builds a
''' display label plus key and refresh collections through the helper functions below. Cancel drops
''' the item from the wizard selection when no earlier OK ever filled a label. IsInterimSupported
''' and txtkey must be set before the form loads, because Load reads both.
''' </summary>
Public Class FormYearAndPeriod
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' The Checked flags record which type OK chose. Each Period string is a display label, each
    ''' KeyPeriod collection lists period keys, and each Refresh collection holds dynamic-refresh
    ''' entries. The LTM fields are plain strings instead of collections.
    ''' </summary>
    Structure PERIOD_STRUCT
        Dim InitAnnualInterim As Boolean
        Dim CheckedAnnual As Boolean
        Dim AnnualPeriod As String
        Dim AnnualKeyPeriod As Collection
        Dim AnnualRefresh As Collection
        Dim CheckedInterim As Boolean
        Dim InterimPeriod As String
        Dim InterimKeyPeriod As Collection
        Dim InterimRefresh As Collection
        Dim InitEstimates As Boolean
        Dim SelectedEstimates As Boolean
        Dim FY01 As Boolean
        Dim FY0 As Boolean
        Dim FY1 As Boolean
        Dim FY2 As Boolean
        Dim FY3 As Boolean
        Dim InitTS As Boolean
        Dim TSPeriod As String
        Dim TSKeyPeriod As Collection
        Dim TSRefresh As Collection
        Dim initLTM As Boolean
        Dim CheckedLTM As Boolean
        Dim LTMPeriod As String
        Dim LTMKeyPeriod As String
        Dim LTMRefresh As String
        Dim InitMultiples As Boolean
        Dim MultiplesPeriod As String
        Dim MultiplesKeyPeriod As Collection
        Dim MultiplesRefresh As Collection
    End Structure
    ''' <summary>
    ''' Public so the caller can read the outcome after OK. cmdcancel tests its three Period labels
    ''' for Nothing to tell whether an earlier OK already set them.
    ''' </summary>
    Public MyPeriod As PERIOD_STRUCT
    ''' <summary>
    ''' Read only in Load, so changing it after the form is shown does not add or remove the Interim
    ''' choice.
    ''' </summary>
    Public IsInterimSupported As [Boolean]

    Public myJob As ClsJob

    Private Sub FormYearAndPeriod_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        OnOpenWindows(Me, myJob, True)
        Dim CDef As String
        Dim CDefPeriod As String

        'Annual
        Dim CurrentYear As String = Year(Now)
        Dim CurrentMonth As String = Month(Now)
        ' Guards against a bad system clock: error 6098 is raised and every combo stays empty.
        If CurrentYear < 1900 Then
            EfInternalError(6098, "", True)
            Exit Sub
        End If

        CMBAStartYear.Items.Clear()
        CMBAEndYear.Items.Clear()
        cBLastNbYears.Items.Clear()
        cBLastNbYearsGlob.Items.Clear()

        '------------------
        'Interim
        '------------------
        cBAsReportedNb.Items.Clear()
        cBLastNbReportsGlob.Items.Clear()
        cBStartPeriod.Items.Clear()
        cBEndPeriod.Items.Clear()
        cBOutputColumn.Items.Clear()

        '------------------
        'Select type
        '------------------
        cmbSelectType.Items.Clear()

        Dim i As Integer
        Dim j As Integer
        'Start in this Year previous
        j = CurrentYear
        ' Before July the latest listed year is the previous one. In March 2024, j = 2023.
        If CurrentMonth <= 6 Then
            j = CurrentYear - 1
        End If
        ' Lists j down to j-10 one year at a time, then four more entries five years apart (j-11,
        ' j-16, j-21, j-26). With j = 2023 that adds 2012, 2007, 2002 and 1997.
        For i = j To j - 10 Step -1
            CMBAStartYear.Items.Add(CStr(i))
            CMBAEndYear.Items.Add(CStr(i))
        Next i
        For i = j - 11 To j - 30 Step -5
            CMBAStartYear.Items.Add(CStr(i))
            CMBAEndYear.Items.Add(CStr(i))
        Next i

        '-------------------------------
        CMBAStartYear.SelectedItem = CStr(j - 4)
        CMBAEndYear.SelectedItem = CStr(CurrentYear - 1)
        ' Counts run 30 down to 1 so the largest count is listed first; both combos default to 3.
        For i = 30 To 1 Step -1
            cBLastNbYears.Items.Add(CStr(i))
            cBLastNbYearsGlob.Items.Add(CStr(i))
        Next i

        cBLastNbYears.SelectedItem = ("3")
        cBLastNbYearsGlob.SelectedItem = ("3")

        For i = 30 To 1 Step -1
            cBAsReportedNb.Items.Add(CStr(i))
            cBLastNbReportsGlob.Items.Add(CStr(i))
        Next i

        CDef = ""

        cBAsReportedNb.SelectedItem = ("3")
        cBLastNbReportsGlob.SelectedItem = ("3")

        'Interim Return (Default values)
        CDefPeriod = GetNearPeriod(Now)
        CDef = CDefPeriod

        For i = 1 To 20
            cBStartPeriod.Items.Add(CDefPeriod)
            cBEndPeriod.Items.Add(CDefPeriod)
            CDefPeriod = ReportAddPeriod(CDefPeriod, -1)
        Next

        ' The default start is eight quarters back: "2024-Q1" becomes "2022-Q1", which lies inside
        ' the 20 listed entries.
        cBStartPeriod.SelectedItem = ReportAddPeriod(CDef, -8)
        cBEndPeriod.SelectedItem = CDef

        'Output Column
        cBOutputColumn.Items.Add("Quarters")
        cBOutputColumn.Items.Add("Half Years")

        cBOutputColumn.SelectedItem = ("Quarters")

        '-----------------------
        'SELECT TYPE ITEMS
        '-----------------------
        cmbSelectType.Items.Add("Annual")
        ' Interim is offered only when supported, and LTM only when isLTM accepts the item key.
        ' Annual is always present and selected, which fires cmbSelectType_SelectedIndexChanged.
        If IsInterimSupported Then
            cmbSelectType.Items.Add("Interim")
        End If
        If isLTM(txtkey.Text) Then
            cmbSelectType.Items.Add("LTM at Date")
        End If
        cmbSelectType.SelectedItem = ("Annual")

        Me.Activate()
    End Sub

    ''' <summary>
    ''' Only the group matching the selected type is read. Setting DialogResult at the end closes
    ''' the modal dialog with OK.
    ''' </summary>
    Private Sub cmdok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdok.Click
        'Verify if there is any type selected (Annual, Interim, LTM)
        If IsNothing(cmbSelectType.SelectedItem) Then
            FormMain.InvoqueIfMessageBox("You have to select at least one type", System.Windows.MessageBoxButton.OK, _
                                           "https://helpcenter.example/excel-add-in/latest/", Nothing, False)
            Exit Sub
        End If
        'Set the types of input
        If cmbSelectType.SelectedItem.Equals("Annual") Then
            MyPeriod.CheckedAnnual = True
            MyPeriod.CheckedInterim = False
            MyPeriod.CheckedLTM = False
        ElseIf cmbSelectType.SelectedItem.Equals("Interim") Then
            MyPeriod.CheckedAnnual = False
            MyPeriod.CheckedInterim = True
            MyPeriod.CheckedLTM = False
        ElseIf cmbSelectType.SelectedItem.Equals("LTM at Date") Then
            MyPeriod.CheckedAnnual = False
            MyPeriod.CheckedInterim = False
            MyPeriod.CheckedLTM = True
        End If
        If MyPeriod.CheckedAnnual Then
            If RBA1.Checked Then
                MyPeriod.AnnualPeriod = "ANNUAL - From " & CMBAStartYear.SelectedItem & " to " & CMBAEndYear.SelectedItem
                MyPeriod.AnnualKeyPeriod = FromTo(CMBAStartYear.SelectedItem, CMBAEndYear.SelectedItem)
                MyPeriod.AnnualRefresh = Nothing
            ElseIf RBA2.Checked Then
                MyPeriod.AnnualPeriod = "ANNUAL - Last " & cBLastNbYearsGlob.SelectedItem & " Years - GLOBAL"
                ' The keys run from the current calendar year down N years. For 3 in 2024,
                ' FromTo(2024, 2022) gives 2024, 2023, 2022, while the refresh entries run oldest
                ' first, LAST-Y-2 to LAST-Y.
                MyPeriod.AnnualKeyPeriod = FromTo(Year(Now), Year(Now) - CInt(cBLastNbYearsGlob.SelectedItem) + 1)
                MyPeriod.AnnualRefresh = LastNbYearsPeriod(cBLastNbYearsGlob.SelectedItem, False)
            ElseIf RBA3.Checked Then
                MyPeriod.AnnualPeriod = "ANNUAL - Last " & cBLastNbYears.SelectedItem & " Years - COMPANY"
                ' Company mode stores relative keywords such as LAST-Y-2, LAST-Y-1, LAST-Y instead
                ' of calendar years.
                MyPeriod.AnnualKeyPeriod = LastNbYears(cBLastNbYears.SelectedItem)
                MyPeriod.AnnualRefresh = Nothing
            End If
        ElseIf MyPeriod.CheckedInterim Then
            MyPeriod.CheckedInterim = True

            If RBI1.Checked Then
                MyPeriod.InterimPeriod = "INTERIM - From " & cBStartPeriod.SelectedItem & " to " & cBEndPeriod.SelectedItem
                MyPeriod.InterimKeyPeriod = FromToInterim(cBStartPeriod.SelectedItem, cBEndPeriod.SelectedItem, cBOutputColumn.SelectedItem)
            End If

            If RBI2.Checked Then
                MyPeriod.InterimPeriod = "INTERIM - Last " & cBLastNbReportsGlob.SelectedItem & " Periods"
                MyPeriod.InterimKeyPeriod = LastNbInterim(cBLastNbReportsGlob.SelectedItem, cBOutputColumn.SelectedItem)
            End If

            If RBI3.Checked Then
                MyPeriod.InterimPeriod = "INTERIM - Last " & cBAsReportedNb.SelectedItem & " Reports by company"
                ' "R" matches neither output type in LastNbInterim, so the keys become LAST-R-2,
                ' LAST-R-1, LAST-R for 3.
                MyPeriod.InterimKeyPeriod = LastNbInterim(cBAsReportedNb.SelectedItem, "R")
                MyPeriod.InterimRefresh = LastNbYearsPeriod(cBAsReportedNb.SelectedItem, True)
            End If
        ElseIf MyPeriod.CheckedLTM Then
            ' The LTM key and refresh strings are identical: the item key, a slash and the date as
            ' yyyyMMdd.
            Dim dateSelected As Date = DateTimePicker1.Value
            MyPeriod.LTMPeriod = Format(dateSelected, "yyyyMMdd")
            MyPeriod.LTMKeyPeriod = txtkey.Text & "/" & Format(dateSelected, "yyyyMMdd")
            MyPeriod.LTMRefresh = txtkey.Text & "/" & Format(dateSelected, "yyyyMMdd")
        End If
        Me.DialogResult = System.Windows.Forms.DialogResult.OK

    End Sub

    Private Sub cmdcancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdcancel.Click

        ' A label is still Nothing only if OK was never pressed for this item. A newly added item
        ' is then removed, while one configured earlier keeps its settings.
        If IsNothing(MyPeriod.AnnualPeriod) And IsNothing(MyPeriod.InterimPeriod) And IsNothing(MyPeriod.LTMPeriod) Then
            'Remove from selection
            TheQRWizard.ItemsSelection.Items.RemoveByKey(txtkey.Text)
        End If

        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

    End Sub

    '---------------------------------------------------
    'Procedures to Set Current Period in Estimates
    '---------------------------------------------------

    Public Function GetNearPeriod(ByVal MyDate As Object, Optional ByVal mode As String = "Q") As String

        ' Counts months from year 0, then maps the month within the year to a period number. For
        ' 15 Aug 2024, YM Mod 12 = 7. In quarter mode Int(7/3)+1 = 3 gives "2024-Q3"; in "S" mode
        ' Int(7/6)+1 = 2 gives "2024-S2"; in "Y" mode the result is "2024-Y1".
        Dim YM As Integer
        Dim Q As Integer
        Dim PeriodDate As String

        ' Dates outside 1900 to 3000 fall back to today rather than raising an error.
        If MyDate < #1/1/1900# Or MyDate > #1/1/3000# Then
            MyDate = Now
        End If
        ' Any mode other than S or Y is treated as a quarter.
        mode = UCase(mode)
        Dim MCode As Integer
        If mode = "S" Then
            mode = "S"
            MCode = 6
        ElseIf mode = "Y" Then
            mode = "Y"
            MCode = 12
        Else
            mode = "Q"
            MCode = 3
        End If

        YM = Year(MyDate) * 12 + Month(MyDate) - 1
        Q = Int((YM Mod 12) / MCode) + 1
        PeriodDate = Format(Int(YM / 12), "0000") & "-" & mode & Q
        Return PeriodDate


    End Function

    ''' <summary>
    ''' Expects "YYYY-Mn" text such as "2024-Q1". A year not strictly between 1900 and 3000 exits
    ''' with the String default Nothing, and any conversion error jumps to L0, which returns five
    ''' spaces.
    ''' </summary>
    Public Function ReportAddPeriod(ByVal Report As String, ByVal Nbperiod As Integer) As String
        On Error GoTo L0
        Dim MCode As Integer
        Dim PeriodMode As String
        Dim by As Integer
        Dim bm As Integer
        Dim sum As Integer

        by = CLng(Strings.Left(Report, 4))
        If by <= 1900 Or by >= 3000 Then Exit Function

        PeriodMode = UCase(Mid(Report, 6, 1))

        ' Any mode letter other than Q or S steps by 12 months.
        If PeriodMode = "Q" Then
            MCode = 3
        ElseIf PeriodMode = "S" Then
            MCode = 6
        Else
            MCode = 12
        End If

        If PeriodMode = "" Then
            PeriodMode = "Y"
        End If
        ' A bare four-digit year counts as period 1, and the empty mode from Mid becomes "Y", so
        ' "2024" moved by -1 gives "2023-Y1".
        If Len(Report) = 4 Then
            bm = 1
        Else
            bm = CLng(Mid(Report, 7))
        End If
        ' Works in absolute months, then converts back. For "2024-Q1" and -1, sum = 24288 - 3 =
        ' 24285; 24285 Mod 12 = 9 gives Q4, and Int(24285/12) = 2023, so the result is "2023-Q4".
        sum = (by * 12) + ((bm - 1) * MCode) + (Nbperiod * MCode)

        bm = Int((sum Mod 12) / MCode) + 1
        ReportAddPeriod = Format(Int(sum / 12), "0000") & "-" & PeriodMode & bm

        Exit Function
L0:
        ReportAddPeriod = "     "
        Exit Function

    End Function

    '--------------------------------
    'Return From-To
    '--------------------------------
    Public Function FromTo(ByVal StartP As Integer, ByVal EndP As Integer) As Collection
        Dim i As Integer
        Dim sum As Integer

        ' Steps toward EndP from either side and includes both ends. FromTo(2019, 2023) gives 2019
        ' to 2023 ascending; FromTo(2024, 2022) gives 2024, 2023, 2022.
        sum = 1
        If EndP < StartP Then sum = -1

        Dim Irfromto As New Collection

        'i is an Incremental Year
        For i = 0 To EndP - StartP Step sum
            Irfromto.Add(StartP + i)
        Next i

        Return Irfromto

    End Function

    Public Function LastNbYears(ByVal NbYears As Integer) As Collection

        Dim i As Integer
        Dim MyPeriods As New Collection
        ' LAST-Y-1, LAST-Y
        For i = NbYears - 1 To 1 Step -1
            MyPeriods.Add("LAST-Y-" & i)
        Next i

        MyPeriods.Add("LAST-Y")
        Return MyPeriods

    End Function
    ''' <summary>
    ''' Each entry is "REFRESH MODE:DYNAMIC ", a line break, and then the period keyword with its
    ''' offset. A count of 0 or less returns an empty collection, unlike LastNbYears. IsInterim is
    ''' only read.
    ''' </summary>
    Public Function LastNbYearsPeriod(ByVal NbYears As Integer, Optional ByRef IsInterim As Boolean = False) As Collection

        Dim i As Integer
        Dim MyPeriods As New Collection
        ' LAST-Y-1, LAST-Y
        Dim PeriodString As String = "REFRESH PERIOD:LAST-Y"
        If IsInterim Then PeriodString = "REFRESH PERIOD:LAST-R"

        For i = NbYears - 1 To 0 Step -1
            If i = 0 Then
                MyPeriods.Add("REFRESH MODE:DYNAMIC " & vbCrLf & PeriodString)
            Else
                MyPeriods.Add("REFRESH MODE:DYNAMIC " & vbCrLf & PeriodString & "-" & i)
            End If

        Next i


        Return MyPeriods
    End Function

    ''' <summary>
    ''' Picks LAST-S for half years, LAST-Q for quarters and LAST-R for anything else. 4 quarters
    ''' gives LAST-Q-3 down to LAST-Q, oldest first.
    ''' </summary>
    Public Function LastNbInterim(ByVal NbYears As Integer, ByVal Period As String) As Collection

        Dim i As Integer
        Dim MyPeriods As New Collection
        Dim LastKeyword As String

        LastKeyword = "LAST-R"
        If UCase(Period) = "HALF YEARS" Then
            LastKeyword = "LAST-S"
        ElseIf UCase(Period) = "QUARTERS" Then
            LastKeyword = "LAST-Q"
        End If
        For i = NbYears - 1 To 0 Step -1
            If i = 0 Then
                MyPeriods.Add(LastKeyword)
            Else
                MyPeriods.Add(LastKeyword & "-" & i)
            End If
        Next i

        Return MyPeriods

    End Function

    ''' <summary>
    ''' Takes the year from characters 1 to 4 and the period number from character 7 on, so inputs
    ''' must look like "2022-Q3".
    ''' </summary>
    Public Function FromToInterim(ByRef StartP As String, ByRef EndP As String, ByVal Period As String) As Collection

        'Quarterly by default
        'Quarterly
        Dim PeriodMode As String = ""
        Dim StartYear As Integer = 0
        Dim StartPeriod As Integer = 0
        Dim EndYear As Integer = 0
        Dim EndPeriod As Integer = 0
        Dim MaxPeriodByMode As Integer = 0

        StartYear = CInt(Mid(StartP, 1, 4))
        StartPeriod = CInt(Mid(StartP, 7))
        EndYear = CInt(Mid(EndP, 1, 4))
        EndPeriod = CInt(Mid(EndP, 7))

        ' An unrecognised Period leaves MaxPeriodByMode at 0, so the inner loop never runs and an
        ' empty collection comes back.
        If UCase(Period) = "HALF YEARS" Then
            PeriodMode = "S"
            MaxPeriodByMode = 2
        ElseIf UCase(Period) = "QUARTERS" Then
            PeriodMode = "Q"
            MaxPeriodByMode = 4
        End If

        Dim FromToIr As New Collection

        ' Walks each year from StartPeriod to the last period, stopping after EndPeriod in the
        ' final year. Once a year's last period is emitted, StartPeriod resets to 1 for later
        ' years. 2022-Q3 to 2023-Q2 in quarters gives 2022-Q3, 2022-Q4, 2023-Q1, 2023-Q2. A start
        ' year after the end year gives nothing.
        For i = StartYear To EndYear
            For j = StartPeriod To MaxPeriodByMode
                If i = EndYear And j > EndPeriod Then
                    Exit For
                End If
                FromToIr.Add(CStr(i) & "-" & PeriodMode & CStr(j))
                If (j = MaxPeriodByMode) Then
                    StartPeriod = 1
                End If
            Next
        Next

        Return FromToIr

    End Function

    ''' <summary>
    ''' Shows only the chosen type's group box and checks its global option, RBA2 or RBI2. The
    ''' Interim and LTM boxes sit 12 pixels right of and below the Annual box.
    ''' </summary>
    Private Sub cmbSelectType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSelectType.SelectedIndexChanged
        Select Case UCase(cmbSelectType.SelectedItem)
            Case "ANNUAL"
                GBAnnual.Visible = True
                GBInterim.Visible = False
                GBLtm.Visible = False
                RBA2.Checked = True
                GBAnnual.Location = New System.Drawing.Point(8, 55)
            Case "INTERIM"
                GBAnnual.Visible = False
                GBInterim.Visible = True
                GBLtm.Visible = False
                RBI2.Checked = True
                GBInterim.Location = New System.Drawing.Point(GBAnnual.Location.X + 12, GBAnnual.Location.Y + 12)
            Case "LTM AT DATE"
                GBAnnual.Visible = False
                GBInterim.Visible = False
                GBLtm.Visible = True
                GBLtm.Location = New System.Drawing.Point(GBAnnual.Location.X + 12, GBAnnual.Location.Y + 12)

        End Select


    End Sub

    ''' <summary>
    ''' Focusing a combo checks the radio button that owns it, so cmdok reads the combo the user
    ''' last touched. The handlers below do the same for the other combos.
    ''' </summary>
    Private Sub CMBAStartYear_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles CMBAStartYear.GotFocus, CMBAEndYear.GotFocus
        RBA1.Checked = True
    End Sub
    Private Sub cBLastNbYearsGlob_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cBLastNbYearsGlob.GotFocus
        RBA2.Checked = True
    End Sub

    Private Sub cBLastNbYears_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cBLastNbYears.GotFocus
        RBA3.Checked = True
    End Sub

    Private Sub cBStartPeriod_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cBStartPeriod.GotFocus, cBEndPeriod.GotFocus
        RBI1.Checked = True
    End Sub

    Private Sub cBLastNbReportsGlob_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cBLastNbReportsGlob.GotFocus
        RBI2.Checked = True
    End Sub

    Private Sub cBAsReportedNb_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cBAsReportedNb.GotFocus
        RBI3.Checked = True
    End Sub

End Class
