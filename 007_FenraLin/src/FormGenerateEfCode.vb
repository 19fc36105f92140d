Imports System.ComponentModel

''' <summary>
''' GN dialog (ClsJob.MainGNThread): looks up a company for each name of InEfCodeList and lets the
''' user choose the rows and columns to write. On OK, MyEfcode.GenerateEfcode holds the chosen
''' columns and OutputTable the checked rows, which ClsGenerateEfCode.OutputWriteGN writes.
''' </summary>
Public Class FormGenerateEfCode
    Private Shared ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger("FormGenerateEfCode")

    Public InitCompleted As Boolean
    Public InEfCodeList As Collection
    Public myJob As ClsJob
    Public MyEfcode As ClsGenerateEfCode
    ''' <summary>
    ''' Rows are the checked names, columns EfCode, Name, then ISIN, Country Code, Status, Ticker and
    ''' Confidence Level when chosen, in the order of OutputWriteGN's titles. Nothing when no row
    ''' is checked.
    ''' </summary>
    Public OutputTable As Object(,)

    Private NextIndex As Integer
    Private Searching As Boolean
    Private Paused As Boolean

    Private Sub FormGenerateEfCode_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ModSettings.OnOpenWindows(Me, myJob, True)
        InitForm()
    End Sub

    Private Sub FormGenerateEfCode_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        InitForm()
    End Sub

    ''' <summary>
    ''' The names are listed once each time the caller resets InitCompleted, as the form is reused.
    ''' </summary>
    Private Sub InitForm()
        If InitCompleted Then Exit Sub
        InitCompleted = True

        MyEfcode = New ClsGenerateEfCode
        MyEfcode.SetNames(InEfCodeList)
        OutputTable = Nothing
        NextIndex = 0
        Paused = False

        ListViewResults.Items.Clear()
        If Not IsNothing(InEfCodeList) Then
            For Each myName As Object In InEfCodeList
                Dim item As ListViewItem = ListViewResults.Items.Add(Trim(CStr(myName)))
                item.SubItems.AddRange(New String() {"", "", "", "", "", "", ""})
                item.Checked = True
            Next
        End If
        cmdSearch.Text = "&Find codes"
        UpdateStatus()
    End Sub

    Private Sub UpdateStatus()
        LblStatus.Text = NextIndex & " / " & ListViewResults.Items.Count & " names searched"
    End Sub

    ''' <summary>
    ''' Starts or resumes the search from the first name not yet searched; while searching the
    ''' button pauses it.
    ''' </summary>
    Private Sub CmdSearch_Click(sender As Object, e As EventArgs) Handles cmdSearch.Click
        If Searching Then
            Paused = True
        Else
            FindCodes()
        End If
    End Sub

    Private Sub FindCodes()
        Searching = True
        Paused = False
        cmdSearch.Text = "&Pause"
        cmdOK.Enabled = False
        StartProgressBar(myJob)
        Try
            Do While NextIndex < ListViewResults.Items.Count AndAlso Not Paused
                Dim item As ListViewItem = ListViewResults.Items(NextIndex)
                Dim search As New ClsSearchEfCode
                Dim found As Boolean

                item.EnsureVisible()
                If rbAskUser.Checked Then
                    FormChooseCompany.DialogResult = DialogResult.None
                    found = search.FindEfCodeFromName(item.Text, "", 0.5, True, ChkIncludeInactive.Checked, True)
                    ' Pause in the chooser keeps this name for the next run.
                    If Not found AndAlso FormChooseCompany.DialogResult = DialogResult.Abort Then
                        Paused = True
                        Exit Do
                    End If
                ElseIf rbExactOnly.Checked Then
                    found = search.FindEfCodeFromNameBatch(item.Text, "", 0.6, True, ChkIncludeInactive.Checked)
                Else
                    found = search.FindEfCodeFromNameSkipBest(item.Text, "", 0.6, ChkIncludeInactive.Checked)
                End If

                FillRow(item, found, search)
                NextIndex += 1
                UpdateStatus()
                ' Lets Pause and Cancel be clicked between two names.
                Application.DoEvents()
            Loop
        Catch ex As Exception
            Log.Error("FindCodes", ex)
            LblStatus.Text = "Search stopped: " & ex.Message
            Paused = True
        Finally
            Searching = False
            cmdSearch.Text = If(NextIndex < ListViewResults.Items.Count, "&Resume", "&Find codes")
            cmdOK.Enabled = True
            StopProgressBar(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' A found company goes in the row's Tag and columns; otherwise the row shows why.
    ''' </summary>
    Private Sub FillRow(item As ListViewItem, found As Boolean, search As ClsSearchEfCode)
        If found AndAlso Not String.IsNullOrEmpty(search.myCompany.EfCode) Then
            Dim c As ClsSearchEfCode.CompanyInfo = search.myCompany
            item.Tag = c
            item.SubItems(1).Text = c.EfCode
            item.SubItems(2).Text = c.Name
            item.SubItems(3).Text = c.ISIN
            item.SubItems(4).Text = c.CtryCode
            item.SubItems(5).Text = c.Status
            item.SubItems(6).Text = c.Ticker
            item.SubItems(7).Text = If(IsNumeric(c.ConfidenceLevel), Format(CDbl(c.ConfidenceLevel), "0%"), "")
            item.ForeColor = ListViewResults.ForeColor
        Else
            item.Tag = Nothing
            item.SubItems(1).Text = ""
            item.SubItems(2).Text = If(String.IsNullOrEmpty(search.ErrorMsg), "No company selected", search.ErrorMsg)
            For k As Integer = 3 To 7
                item.SubItems(k).Text = ""
            Next
            item.ForeColor = Color.Gray
        End If
    End Sub

    ''' <summary>
    ''' One row per checked name, in the list order; a name without a company gives empty cells so
    ''' the rows stay in line with the names.
    ''' </summary>
    Private Function BuildOutputTable() As Object(,)
        If ListViewResults.CheckedItems.Count = 0 Then Return Nothing

        Dim rows As New List(Of List(Of Object))
        For Each item As ListViewItem In ListViewResults.CheckedItems
            Dim c As ClsSearchEfCode.CompanyInfo = Nothing
            If Not IsNothing(item.Tag) Then c = CType(item.Tag, ClsSearchEfCode.CompanyInfo)
            Dim row As New List(Of Object) From {If(c.EfCode, ""), If(c.Name, "")}
            If chkISIN.Checked Then row.Add(If(c.ISIN, ""))
            If chkCtryCode.Checked Then row.Add(If(c.CtryCode, ""))
            If chkStatus.Checked Then row.Add(If(c.Status, ""))
            If chkTicker.Checked Then row.Add(If(c.Ticker, ""))
            If chkConfidence.Checked Then row.Add(If(IsNothing(c.ConfidenceLevel), CObj(""), c.ConfidenceLevel))
            rows.Add(row)
        Next

        Dim table(rows.Count - 1, rows(0).Count - 1) As Object
        For j As Integer = 0 To rows.Count - 1
            For k As Integer = 0 To rows(j).Count - 1
                table(j, k) = rows(j)(k)
            Next
        Next
        Return table
    End Function

    Private Sub CmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        MyEfcode.GenerateEfcode.ISINSel = chkISIN.Checked
        MyEfcode.GenerateEfcode.CtryCodeSel = chkCtryCode.Checked
        MyEfcode.GenerateEfcode.StatusSel = chkStatus.Checked
        MyEfcode.GenerateEfcode.TickerSel = chkTicker.Checked
        MyEfcode.GenerateEfcode.ConfidenceLevelSel = chkConfidence.Checked
        OutputTable = BuildOutputTable()
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub CmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Paused = True
        Me.DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Closing without OK answers the job as cancelled; a search still running stops.
    ''' </summary>
    Private Sub FormGenerateEfCode_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Paused = True
        If Me.DialogResult = DialogResult.OK Then Exit Sub
        ModSettings.OnClosingForm(Me, myJob, e)
    End Sub
End Class
