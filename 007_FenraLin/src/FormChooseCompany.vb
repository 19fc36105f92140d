''' <summary>
''' Lets the user choose one company among the matches of a name search (ClsSearchEfCode
''' .FindEfCodeFromName). The caller reads DialogResult and the selected item, whose text is the
''' EfCode that keys CompanyList.
''' </summary>
Public Class FormChooseCompany
    Private Const DefaultMatchLevel As Double = 0.5

    Public InitCompleted As Boolean
    Public CompanyList As Collection
    Public myCompany As ClsSearchEfCode
    Public ModeGuess As Boolean

    Private Sub FormChooseCompany_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ModSettings.OnOpenWindows(Me, Nothing, True)
        InitForm()
    End Sub

    Private Sub FormChooseCompany_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        StopProgressBar(Nothing)
        InitForm()
    End Sub

    ''' <summary>
    ''' The list is filled once each time the caller resets InitCompleted, as the form is reused.
    ''' </summary>
    Private Sub InitForm()
        If InitCompleted Then Exit Sub
        InitCompleted = True
        FillCompanyList()
        ListView1.Select()
    End Sub

    ''' <summary>
    ''' One row per company: EfCode (the item text), name, ISIN, country, status, ticker and
    ''' confidence. Inactive companies are left out unless ChkIncludeInActive is checked.
    ''' </summary>
    Private Sub FillCompanyList()
        ListView1.Items.Clear()
        If Not IsNothing(CompanyList) Then
            For Each company As ClsSearchEfCode.CompanyInfo In CompanyList
                If ChkIncludeInActive.Checked OrElse UCase(company.Status) = "ACTIVE" Then
                    Dim item As ListViewItem = ListView1.Items.Add(company.EfCode, company.EfCode, "")
                    item.SubItems.AddRange(New String() {company.Name, company.ISIN, company.CtryCode, company.Status, company.Ticker,
                                                         If(IsNumeric(company.ConfidenceLevel), Format(CDbl(company.ConfidenceLevel), "0%"), "")})
                    If UCase(company.Status) <> "ACTIVE" Then item.ForeColor = Color.Gray
                End If
            Next
        End If
        If ListView1.Items.Count > 0 Then ListView1.Items(0).Selected = True
        LblCount.Text = ListView1.Items.Count & If(ListView1.Items.Count = 1, " company found", " companies found")
        CheckEnableButtonStatus()
    End Sub

    ''' <summary>
    ''' Searches again with the text of TxtSearchName, in the caller's guess mode.
    ''' </summary>
    Private Sub SearchAgain()
        If Trim(TxtSearchName.Text) = "" Then
            Beep()
            Exit Sub
        End If
        If IsNothing(myCompany) Then myCompany = New ClsSearchEfCode
        Cursor = Cursors.WaitCursor
        Dim xcol As Collection = myCompany.NameQuerySearch(Trim(TxtSearchName.Text), myCompany.GetEndParameter("", DefaultMatchLevel, ModeGuess))
        Cursor = Cursors.Default
        If IsNothing(xcol) Then
            FormMain.InvoqueIfMessageBox(GetQueryError(-1), Windows.MessageBoxButton.OK, "https://helpcenter.example/excel-add-in/latest/", Nothing, False)
            Exit Sub
        End If
        CompanyList = xcol
        FillCompanyList()
    End Sub

    Private Sub CmdSearch_Click(sender As Object, e As EventArgs) Handles cmdSearch.Click
        SearchAgain()
    End Sub

    ''' <summary>
    ''' Enter searches while the search box has the focus, and chooses the company elsewhere.
    ''' </summary>
    Private Sub TxtSearchName_Enter(sender As Object, e As EventArgs) Handles TxtSearchName.Enter
        AcceptButton = cmdSearch
    End Sub

    Private Sub TxtSearchName_Leave(sender As Object, e As EventArgs) Handles TxtSearchName.Leave
        AcceptButton = cmdOK
    End Sub

    ''' <summary>
    ''' The first list may already have lost its inactive companies, so the search is run again.
    ''' </summary>
    Private Sub ChkIncludeInActive_CheckedChanged(sender As Object, e As EventArgs) Handles ChkIncludeInActive.CheckedChanged
        If InitCompleted Then SearchAgain()
    End Sub

    Private Sub CheckEnableButtonStatus()
        cmdOK.Enabled = ListView1.SelectedItems.Count > 0
    End Sub

    Private Sub ListView1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView1.SelectedIndexChanged
        CheckEnableButtonStatus()
    End Sub

    Private Sub ListView1_DoubleClick(sender As Object, e As EventArgs) Handles ListView1.DoubleClick
        CmdOK_Click(sender, e)
    End Sub

    Private Sub CmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        If ListView1.SelectedItems.Count = 0 Then
            Beep()
            Exit Sub
        End If
        EndChoice(DialogResult.OK)
    End Sub

    ''' <summary>
    ''' Cancel (shown as "Skip" by the name search) leaves the name without a company.
    ''' </summary>
    Private Sub CmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        EndChoice(DialogResult.Cancel)
    End Sub

    ''' <summary>
    ''' Pause, shown only for the code generation (GN), stops its run of searches at this name.
    ''' </summary>
    Private Sub Cmdpause_Click(sender As Object, e As EventArgs) Handles cmdpause.Click
        EndChoice(DialogResult.Abort)
    End Sub

    Private Sub EndChoice(result As DialogResult)
        Me.DialogResult = result
        If Not Me.Modal Then Me.Hide()
    End Sub

    ''' <summary>
    ''' The form is reused by the next search, which shows Pause again only when it comes from GN.
    ''' </summary>
    Private Sub FormChooseCompany_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        cmdpause.Visible = False
    End Sub
End Class
