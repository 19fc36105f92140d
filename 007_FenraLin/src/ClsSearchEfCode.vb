' Looks up company and instrument codes from free-text names. A name search builds a query with
' GetEndParameter and sends it through NameQuerySearch, and FillFromServerRange turns the server's
' rows into CompanyInfo entries keyed by code. Three public finders then narrow that list in
' different ways: a chooser dialog, a strict batch rule, or the first hit. Each leaves the pick in
' myCompany or a reason in ErrorMsg. A separate shared path, FindEfCodeQuickLookUp feeding
' anotherCodeLookup, resolves one code per output row, either from parallel local searches or from
' a callback search that signals through the shared SearchLantetixCompleted flag.
Imports System.Collections.Generic
Imports System.Threading.Tasks
Imports Lantetix.Excel.Common.Business
Imports Lantetix.Excel.Common.IDP
Imports log4net

Public Class ClsSearchEfCode
    ''' <summary>
    ''' One search result as read from a server row. ConfidenceLevel and MatchType are declared
    ''' without a type, so they are Object and start as Nothing.
    ''' </summary>
    Public Structure CompanyInfo
        Dim EfCode As String
        Dim ISIN As String
        Dim Name As String
        Dim WebUrl As String
        Dim CtryCode As String
        Dim Sector1 As String
        Dim Sector2 As String
        Dim Status As String
        Dim Ticker As String
        Dim RIC As String
        Dim Sedol As String
        ''' <summary>
        ''' Filled from column 12 only when that value is numeric; otherwise it stays Nothing, which
        ''' compares equal to 0 below.
        ''' </summary>
        Dim ConfidenceLevel
        Dim MatchType
    End Structure
    Private Shared ReadOnly Log As ILog = log4net.LogManager.GetLogger("ClsSearchEfCode")
    ''' <summary>
    ''' Shared across all instances. FillFromLantetixNew sets it and anotherCodeLookup polls it.
    ''' </summary>
    Private Shared SearchLantetixCompleted As Boolean

    ''' <summary>
    ''' The result picked by the last finder call. It is reset to Nothing at the start of each call
    ''' and again when the chooser is cancelled.
    ''' </summary>
    Public myCompany As CompanyInfo
    Public myCompany2 As ClsCompany
    ''' <summary>
    ''' Set only by the batch and skip-best finders; FindEfCodeFromName reports errors in a message
    ''' box instead.
    ''' </summary>
    Public ErrorMsg As String

    Public Sub New()
        Class_Init()
    End Sub

    ''' <summary>
    ''' Every finder calls this first, so results from an earlier search never leak into a later
    ''' one.
    ''' </summary>
    Private Sub Class_Init()
        myCompany = Nothing
        ErrorMsg = ""
    End Sub

    ''' <summary>
    ''' Expects a two-dimensional array with rows in the first dimension and fields in columns 1 to
    ''' 13. Cell (0,0) serves as a status value: a negative status yields an empty collection, and a
    ''' cell that cannot be read reports internal error 7878 and yields Nothing.
    ''' </summary>
    Private Function FillFromServerRange(ServerRange As Object) As Collection
        Dim i As Integer
        Dim Col As New Collection
        Dim lim As Integer
        Dim company As CompanyInfo


        Try
            lim = ServerRange(0, 0)
        Catch ex As Exception
            Call EfInternalError(7878, "", True)
            Return Nothing
        End Try

        If lim >= 0 Then
            ' Walks every row up to the upper bound of the first dimension, including row 0, whose
            ' columns still carry a result.
            For i = 0 To UBound(ServerRange)
                ' Resets every field so that values from the previous row do not carry over.
                company = Nothing

                company.EfCode = ServerRange(i, 1)
                company.ISIN = ServerRange(i, 2)
                company.Name = ServerRange(i, 3)
                company.WebUrl = ServerRange(i, 4)
                company.CtryCode = ServerRange(i, 5)
                company.Sector1 = ServerRange(i, 6)

                company.Sector2 = ServerRange(i, 7)
                company.Status = ServerRange(i, 8)
                company.Ticker = ServerRange(i, 9)
                company.RIC = ServerRange(i, 10)
                company.Sedol = ServerRange(i, 11)
                company.MatchType = ServerRange(i, 13)

                ' Parsed with the invariant culture, so a value such as "0.72" reads the same
                ' whatever the user's locale is.
                Dim match As String = ServerRange(i, 12)
                If EfIsNumeric(match) Then company.ConfidenceLevel = Convert.ToDouble(match, Globalization.CultureInfo.InvariantCulture)

                ' A missing or non-numeric value is still Nothing, which compares equal to 0, so
                ' it becomes 0.9999. For example, "0" becomes 0.9999, "1.5" is capped to 1, and
                ' "0.72" is kept.
                If company.ConfidenceLevel = 0 Then        ' codelookup mech... servidor no contesta amb un valor...
                    company.ConfidenceLevel = 0.9999
                End If

                If company.ConfidenceLevel > 1 Then        ' codelookup mech... servidor no contesta amb un valor...
                    company.ConfidenceLevel = 1
                End If

                ' Rows with a negative confidence are dropped.
                If company.ConfidenceLevel >= 0 Then
                    ' Keyed by EfCode, so when two rows share a code only the first one is kept
                    ' and later lookups by code find it.
                    If Not Col.Contains(company.EfCode) Then Call Col.Add(company, company.EfCode)
                End If

            Next
        End If
        Return Col
    End Function

    ''' <summary>
    ''' Interactive finder. It returns True when exactly one result comes back or the user picks one
    ''' from the chooser dialog, and False on a server error, a cancel, or a dialog closed with
    ''' nothing selected.
    ''' </summary>
    Public Function FindEfCodeFromName(SearchString As String, Optional OptionalField As String = "", Optional MatchLevel As Double = 0.5, Optional ModeGuess As Boolean = True, Optional IncludeInactive As Boolean = True, Optional FromGN As Boolean = False) As Boolean

        Dim i As Integer
        Dim xcol As Collection
        Class_Init()

        xcol = NameQuerySearch(SearchString, GetEndParameter(OptionalField, MatchLevel, ModeGuess, False))

        ' Nothing means a server or parse failure, not an empty result.
        If IsNothing(xcol) Then
            FormMain.InvoqueIfMessageBox(GetQueryError(-1), Windows.MessageBoxButton.OK, "https://helpcenter.example/excel-add-in/latest/", Nothing, False)
            Return False
        End If


        ' An empty answer gets one retry at a loose 0.1 match level. That level only reaches the
        ' query when ModeGuess is False, because guess mode sends match=0 in both calls.
        If xcol.Count() = 0 Then
            xcol = NameQuerySearch(SearchString, GetEndParameter(OptionalField, 0.1, ModeGuess, False))
            If IsNothing(xcol) Then
                FormMain.InvoqueIfMessageBox(GetQueryError(-1), Windows.MessageBoxButton.OK, "https://helpcenter.example/excel-add-in/latest/", Nothing, False)
                Return False
            End If
        End If

        'filter by inactive
        Dim myCompany As CompanyInfo
        If Not IncludeInactive Then
            ' Walks backwards so that removing item i does not shift the items still to be
            ' checked.
            For i = xcol.Count To 1 Step -1
                myCompany = xcol.Item(i)
                If (UCase(myCompany.Status) <> "ACTIVE") Then
                    Call xcol.Remove(i)
                End If
            Next
        End If


        ' A local myCompany shadows the field here, so Me is needed to store the result. Any count
        ' other than one, including zero after filtering, falls through to the dialog.
        If xcol.Count = 1 Then
            Me.myCompany = xcol(1)
            Return 1
        End If

        ' The dialog receives the candidate list, this instance and the original search options,
        ' so the user can refine the search inside it.
        FormChooseCompany.InitCompleted = False
        FormChooseCompany.CompanyList = xcol
        FormChooseCompany.myCompany = Me
        FormChooseCompany.ModeGuess = ModeGuess
        FormChooseCompany.cmdCancel.Text = "Skip"
        If (FromGN = True) Then
            FormChooseCompany.cmdpause.Visible = True
        End If

        FormChooseCompany.TxtSearchName.Text = SearchString
        FormChooseCompany.ChkIncludeInActive.Checked = IncludeInactive
        ' If the modal display throws, the form is shown modelessly instead, and the checks below
        ' then run without waiting for the user.
        Try
            TestShowDialogOk()
            FormChooseCompany.ShowDialog()
        Catch ex As Exception
            FormChooseCompany.Show()
        End Try
        StartProgressBar(Nothing)

        ' The selected row's text is used as the key into CompanyList.
        If FormChooseCompany.DialogResult = DialogResult.OK And FormChooseCompany.ListView1.SelectedItems.Count > 0 Then
            Dim nameCompany = FormChooseCompany.ListView1.SelectedItems(0).Text
            Me.myCompany = FormChooseCompany.CompanyList(nameCompany)
            Return True
        End If

        Me.myCompany = Nothing
        Return False

    End Function


    ''' <summary>
    ''' Resolves a list of codes into xlOutputTable. A non-interactive job resolves every entry at
    ''' once through anotherCodeLookup; an interactive job fills the table's first column and opens
    ''' the lookup form.
    ''' </summary>
    Shared Sub FindEfCodeQuickLookUp(ByVal myJob As ClsJob, ByVal EfCodeList As Collection, ByVal xlOutputTable As String(,))
        Dim i As Integer
        Dim xcol As Collection
        Dim ExcludeInactive As Boolean = True
        Dim CodeLookUpEndJob As Boolean = False


        ' Connects first if needed, so the partner search in anotherCodeLookup has a live
        ' connection.
        If RegEfFull.isLantetixPartner() Then
            If Not ClsManageLantetixTS.Instance().IsLantetixConnected() Then
                ClsManageLantetixTS.Instance().ConnectServer(True)
            End If
        End If


        ' Rebuilds the shared item lists that anotherCodeLookup later reads under the keys
        ' "Index", "Sector" and "Currency".
        If Not myJob.interativeCommand Then
            FormCodeLookUp.myAllItems = New Microsoft.VisualBasic.Collection
            Call FormCodeLookUp.FillIndexComponents()
            Call FormCodeLookUp.FillIndex()
            Call FormCodeLookUp.FillSector()
            Call FormCodeLookUp.FillCurrency()
            FormCodeLookUp.xlOutputTable = xlOutputTable
            ' With nothing to look up, a call with Nothing goes straight to the failure path and
            ' finishes the job.
            If EfCodeList.Count() = 0 Then
                myJob.CodeLookUpEndJob = True
                anotherCodeLookup(myJob, Nothing, 0)
            Else
                ' EfCodeList is a 1-based Collection, while the output table rows are 0-based.
                ' Item i+1 is therefore written to row i, and the end flag is set just before the
                ' last call.
                For i = 0 To EfCodeList.Count() - 1
                    If (i = EfCodeList.Count() - 1) Then
                        myJob.CodeLookUpEndJob = True
                    End If
                    anotherCodeLookup(myJob, EfCodeList(i + 1).ToString, i)
                Next
            End If


        Else
            TheFormCodeLookUp = New FormCodeLookUp
            TheFormCodeLookUp.InitCompleted = False

            TheFormCodeLookUp.xlCompanyList = EfCodeList
            FormCodeLookUp.xlOutputTable = xlOutputTable
            TheFormCodeLookUp.ModeGuess = False

            TheFormCodeLookUp.chkExcludeInactive.Checked = ExcludeInactive
            TheFormCodeLookUp.CompNameSearch.Text = "Company Name/EfCode/Isin/Ticker ..."
            ' Each trimmed entry is copied into row i-1 of the output table, and the first entry
            ' is placed in the form's search box with index 0.
            For i = 1 To EfCodeList.Count()
                Dim myString As String
                Dim searchstring As String
                Application.DoEvents()
                myString = Trim(EfCodeList(i).ToString)

                searchstring = myString.Replace(Chr(160), " ")
                xlOutputTable(i - 1, 0) = myString

                If i = 1 Then
                    FormCodeLookUp.index = i - 1
                    TheFormCodeLookUp.CompNameSearch.Text = myString
                End If
            Next

            myMainForm.InvoqueActivateOrOpenForm(TheFormCodeLookUp.Name, myJob, False)

        End If

    End Sub

    ''' <summary>
    ''' Resolves one search string into a code written to FormCodeLookUp.xlOutputTable(index, 0). A
    ''' blank string, no result, or an exception sets syncCommandSuccess to False and calls
    ''' LaunchPostMarco; a success returns without calling it.
    ''' </summary>
    Shared Sub anotherCodeLookup(ByVal myJob As ClsJob, ByVal searchString As String, ByVal index As Integer)

        Dim myCompany2 As ClsCompany = Nothing

        Try
            If String.IsNullOrWhiteSpace(searchString) Then
                GoTo CodeLookUpFinished
            End If

            ' InstrumentType is compared without regard to case. "COMPANYCODE" forces the local
            ' searches, while "INSTRUMENTCODE" or "all" selects matching on galsato_key.
            Dim autoSearchLantetixInstrument As Boolean = UCase(myJob.InstrumentType).Equals("COMPANYCODE")
            Dim autoSearchGalsato As Boolean = UCase(myJob.InstrumentType).Equals("INSTRUMENTCODE") Or LCase(myJob.InstrumentType).Equals("all")
            Dim newCode As String

            Application.DoEvents()
            Log.Info("anotherCodeLookup : Starting")
            Dim taskList As List(Of Task(Of Collection)) = New List(Of Task(Of Collection))

            ' Four searches run in parallel, one over instruments and three over the index, sector
            ' and currency lists, and the code waits for all of them. The copy searchname gives
            ' the lambdas a local variable to capture.
            If (autoSearchLantetixInstrument) Or (Not RegEfFull.isLantetixPartner()) Then
                Dim searchname As String = searchString
                taskList.Add(Task.Run(Function() SearchJaltarelInstrument(searchname, False)))
                taskList.Add(Task.Run(Function() FormCodeLookUp.SearchOthers(FormCodeLookUp.myAllItems.Item("Index"), searchname.ToLower())))
                taskList.Add(Task.Run(Function() FormCodeLookUp.SearchOthers(FormCodeLookUp.myAllItems.Item("Sector"), searchname.ToLower())))
                taskList.Add(Task.Run(Function() FormCodeLookUp.SearchOthers(FormCodeLookUp.myAllItems.Item("Currency"), searchname.ToLower())))
                Task.WaitAll(taskList.ToArray())
            Else
                If RegEfFull.isLantetixPartner Then
                    Application.UseWaitCursor = True
                    ' The flag is cleared before the search starts, and the callback
                    ' FillFromLantetixNew sets it again.
                    SearchLantetixCompleted = False
                    Log.Info("anotherCodeLookup : Starting SearchLantetixInstrument")
                    SearchLantetixInstrument(searchString, AddressOf FillFromLantetixNew)
                    ' Polls up to 101 times at 100 ms each, about 10 seconds, then goes on whether
                    ' or not the callback has fired.
                    For i As Integer = 0 To 100
                        If SearchLantetixCompleted Then
                            Exit For
                        End If
                        Sleep(100)
                    Next
                End If
                Log.Info($"anotherCodeLookup : End WaitAll -> {InstrumentDetailsList.Count}")
                ' Reads the shared InstrumentDetailsList whether or not the wait ended early.
                If InstrumentDetailsList.Count = 0 Then
                    GoTo CodeLookUpFinished
                End If
            End If

            ' The first non-empty list wins, in the order instrument, index, sector, currency. For
            ' example, if the instrument search is empty and the sector list has hits, the first
            ' sector item is used.
            If (autoSearchLantetixInstrument) Or (Not RegEfFull.isLantetixPartner()) Then
                Dim lista1 As Collection = taskList.Item(0).Result
                Dim lista2 As Collection = taskList.Item(1).Result
                Dim lista3 As Collection = taskList.Item(2).Result
                Dim lista4 As Collection = taskList.Item(3).Result

                If (lista1 IsNot Nothing) AndAlso (lista1.Count > 0) Then
                    myCompany2 = CType(lista1.Item(1), ClsCompany)
                Else
                    If (lista2 IsNot Nothing) AndAlso (lista2.Count > 0) Then
                        myCompany2 = CType(lista2.Item(1), ClsCompany)
                    Else
                        If (lista3 IsNot Nothing) AndAlso (lista3.Count > 0) Then
                            myCompany2 = CType(lista3.Item(1), ClsCompany)
                        Else
                            If (lista4 IsNot Nothing) AndAlso (lista4.Count > 0) Then
                                myCompany2 = CType(lista4.Item(1), ClsCompany)
                            Else
                                myCompany2 = Nothing
                            End If
                        End If
                    End If
                End If
            Else


                Dim companylist As Microsoft.VisualBasic.Collection = InstrumentDetailsList
                If autoSearchGalsato Then
                    ' Starts from the first entry and switches to one whose galsato_key equals the
                    ' search text, ignoring case.
                    myCompany2 = companylist(1)
                    For Each xc As ClsCompany In companylist
                        If Not IsNothing(xc.galsato_key) AndAlso xc.galsato_key.ToLower().Equals(searchString.ToLower()) Then
                            myCompany2 = xc
                            Exit For
                        End If
                    Next
                Else
                    ' Takes the first entry whose type name equals InstrumentType; if no entry
                    ' matches, myCompany2 stays Nothing and the job fails below.
                    For Each xc As ClsCompany In companylist
                        Dim tipo As String = IDPUtils.GetLantetixTypeName(xc.LantetixType)
                        ' Both the type name and InstrumentType are lowercased, so the match
                        ' ignores case.
                        If LCase(tipo).Equals(LCase(myJob.InstrumentType)) Then
                            myCompany2 = xc
                            Exit For
                        End If
                    Next
                End If

            End If


            If myCompany2 Is Nothing Then
                GoTo CodeLookUpFinished
            End If

            ' Entries with a feed id are mapped to their instrument code through
            ' LantetixInstrument; all others use Code directly.
            If myCompany2.LantetixFeedId Then
                Dim lantetixInstrument As New LantetixInstrument(myCompany2.Code)
                newCode = lantetixInstrument.instrumentCode
            Else
                newCode = myCompany2.Code
            End If
            FormCodeLookUp.xlOutputTable(index, 0) = newCode
            ExcelUpdateCell(myJob, FormCodeLookUp.xlOutputTable)
            Return
CodeLookUpFinished:
            myJob.syncCommandSuccess = False
            LaunchPostMarco(myJob)

        Catch ex As Exception
            ' Errors are logged, and the job is marked failed and finished.
            Log.Error(ex.Message, ex)
            myJob.syncCommandSuccess = False
            LaunchPostMarco(myJob)
        End Try

    End Sub

    ''' <summary>
    ''' Callback handed to SearchLantetixInstrument. Setting the flag ends the polling loop in
    ''' anotherCodeLookup early.
    ''' </summary>
    Public Shared Function FillFromLantetixNew() As Collection
        SearchLantetixCompleted = True
        Return InstrumentDetailsList
    End Function

    ''' <summary>
    ''' Non-interactive finder. It succeeds only when exactly one result survives the filters, and
    ''' otherwise explains why in ErrorMsg; unlike FindEfCodeFromName, it does not retry at a lower
    ''' match level.
    ''' </summary>
    Public Function FindEfCodeFromNameBatch(SearchString As String, Optional OptionalField As String = "", Optional MatchLevel As Double = 0.6, Optional ModeGuess As Boolean = True, Optional IncludeInactive As Boolean = True) As Boolean

        Dim myCompany As CompanyInfo
        Dim xcol As Collection
        Dim i As Integer
        Class_Init()

        xcol = NameQuerySearch(SearchString, GetEndParameter(OptionalField, MatchLevel, ModeGuess, False))

        If IsNothing(xcol) Then
            ErrorMsg = GetQueryError(-1)
            Return False
        End If

        If Not IncludeInactive Then
            For i = xcol.Count To 1 Step -1
                myCompany = xcol.Item(i)
                If (UCase(myCompany.Status) <> "ACTIVE") Then
                    Call xcol.Remove(i)
                End If
            Next
        End If

        ' FillFromServerRange caps confidence at 1, so only entries whose confidence is exactly 1
        ' survive. For example, 0.8, 1 and 0.9999 leave the single entry with 1. A lone result is
        ' kept whatever its confidence.
        If xcol.Count() > 1 Then
            For i = xcol.Count To 1 Step -1
                myCompany = xcol.Item(i)
                If (myCompany.ConfidenceLevel < 98 And myCompany.ConfidenceLevel <> 1) Then
                    Call xcol.Remove(i)
                End If
            Next
        End If


        If xcol.Count = 1 Then
            Me.myCompany = xcol(1)
            Return True
        Else
            If xcol.Count() = 0 Then
                ErrorMsg = "No answers found"
            Else
                ErrorMsg = "Multiple answers found"
            End If

            Return False

        End If

    End Function

    ''' <summary>
    ''' Returns the first result that is left after the inactive filter. The 0 and 1 it returns
    ''' become False and True.
    ''' </summary>
    Public Function FindEfCodeFromNameSkipBest(SearchString As String, Optional OptionalField As String = "", Optional MatchLevel As Double = 0.6, Optional IncludeInactive As Boolean = True) As Boolean

        Dim i As Integer
        Dim xcol As Collection
        Dim myCompany As CompanyInfo
        Class_Init()

        ' Sends the match level with guess mode off and asks the server to skip its best match.
        ' With the defaults, the query ends "&match=0.6000&mode=nogues&skipbest=true".
        xcol = NameQuerySearch(SearchString, GetEndParameter(OptionalField, MatchLevel, False, True))

        If IsNothing(xcol) Then
            ErrorMsg = GetQueryError(-1)
            Return False
        End If

        If Not IncludeInactive Then
            For i = xcol.Count To 1 Step -1
                myCompany = xcol.Item(i)
                If (UCase(myCompany.Status) <> "ACTIVE") Then
                    Call xcol.Remove(i)
                End If
            Next
        End If

        If xcol.Count = 0 Then
            ErrorMsg = "No answers found"
            Return 0
        End If

        Me.myCompany = xcol(1)
        Return 1

    End Function

    ''' <summary>
    ''' Returns an empty collection for a blank search and Nothing when the server call fails.
    ''' Otherwise it returns whatever FillFromServerRange yields, which can also be Nothing if the
    ''' response cannot be read.
    ''' </summary>
    Public Function NameQuerySearch(SearchString As String, EndParameter As String) As Collection

        Dim WebAddress As String
        Dim ServerRange As Object = Nothing
        Dim RetVal As Integer
        Dim xCol As New Collection

        ' Non-breaking spaces are turned into spaces and the ends trimmed. If nothing is left, an empty
        ' collection comes back, which callers treat as no answer rather than a server error.
        SearchString = Trim(SearchString.Replace(Chr(160), " ")) 'replace non-breaking spaces

        If SearchString = "" Then Return xCol

        ' The search text is URL-encoded and the filter string from GetEndParameter is appended as
        ' is.
        WebAddress = UserProfile.RootUrl & "xlsearch.jsp?searchview=2&searchco=" & EncodeURL(SearchString, True) & EndParameter

        RetVal = GetDataFromServer(WebAddress, ServerRange)

        If RetVal < 0 Then
            Return Nothing
        End If

        Return FillFromServerRange(ServerRange)

    End Function

    ''' <summary>
    ''' Builds the query suffix. For example, ("isin", 0.5, False) gives
    ''' "&amp;optionalfield=ISIN&amp;match=0.5000&amp;mode=nogues". In guess mode only
    ''' "&amp;match=0" is sent, and MatchLevel is ignored.
    ''' </summary>
    Public Function GetEndParameter(OptionalField As String, MatchLevel As Double, ModeGuess As Boolean, Optional SkipBest As Boolean = False)

        Dim MyAnswer As String = ""
        Dim MatchLevelString As String
        ' In the invariant culture, so the server is always sent "0.5000", never "0,5000".
        MatchLevelString = MatchLevel.ToString("0.0000", Globalization.CultureInfo.InvariantCulture)
        If Len(OptionalField) > 0 Then MyAnswer = MyAnswer + "&optionalfield=" + UCase(OptionalField)
        If ModeGuess = True Then
            MyAnswer = MyAnswer + "&match=0"
        Else
            MyAnswer = MyAnswer + "&match=" + MatchLevelString
            MyAnswer = MyAnswer + "&mode=nogues"
        End If
        If (SkipBest = True) Then
            MyAnswer = MyAnswer + "&skipbest=true"
        End If

        Return MyAnswer

    End Function

End Class
