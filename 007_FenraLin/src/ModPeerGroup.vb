' Peer group, index and user list requests for the add-in: each routine builds a request from
' UserProfile.RootUrl, fetches it through GetDataFromServer, getData or the adapter services, and
' reshapes the answer into a two-dimensional object array or a Collection of codes or companies.
' Results leave by one of two routes: ExcelUpdateCell writes straight to the sheet, or the
' OutputWritePG family writes a CSV file whose first line describes the target cell and then calls
' TriggerExcel. HandleDownloadTable dispatches table commands. Interactive paths instead pass the
' ClsJob to a form (FormDefaultPG, FormIndex, list forms), which finishes the job. The ClsJob
' passed between routines carries the shared flags: SetTitle, WideCompanyFmt, EfCodeDldOnly,
' DirectExcelUpdate and syncCommandSuccess.
Imports Lantetix.Excel.Common.Business.UserSetting
Imports log4net
Imports Portfolio.Util

Module ModPeerGroup

    ''' <summary>
    ''' Module-wide logger used by the catch blocks and by the CSV writers to record generated
    ''' files.
    ''' </summary>
    Private ReadOnly Log As ILog = LogManager.GetLogger("Module ModPeerGroup")

    ''' <summary>
    ''' Sends a delete command for the named peer group. Returns True only when the first cell of
    ''' the server answer is "OK" in any letter case. An empty user name, a negative error code, a
    ''' "-1" answer (reported as an unknown user) and any other answer all return False.
    ''' </summary>
    Public Function DeletePeerGroup(ByVal PGName As String) As Boolean

        Dim myObj As Object = Nothing

        ' Defaults the result to failure, so every early exit and the catch path report False
        ' unless the "OK" branch runs.
        DeletePeerGroup = False

        ' Checked before any request is built, because the server request depends on the logged-in
        ' user.
        If UserProfile.UserName = "" Then

            FormMain.InvoqueIfMessageBox("The Username is empty. Please reset and retry ... ", System.Windows.MessageBoxButton.OK, "https://support.example/excel-add-in/latest/", Nothing, False)

            DeletePeerGroup = False
            Exit Function

        End If
        Dim myResource As String
        Dim myErrCode As Integer

        myResource = UserProfile.RootUrl & "xlpeergroup?cmd=del&pg=" & PGName

        ' GetDataFromServer fills myObj by reference; a negative return is an error code that
        ' GetQueryError turns into readable text.
        myErrCode = GetDataFromServer(myResource, myObj)

        If myErrCode < 0 Then

            FormMain.InvoqueIfMessageBox(GetQueryError(myErrCode), System.Windows.MessageBoxButton.OK, "https://support.example/excel-add-in/latest/", Nothing, False)

            DeletePeerGroup = False

            Exit Function
        End If

        Try
            ' Indexing myObj(0, 0) throws if the answer is not a two-dimensional array; the catch
            ' below logs that and leaves the result False.
            If UCase(myObj(0, 0)) = "OK" Then
                DeletePeerGroup = True
            Else
                If UCase(myObj(0, 0)) = "-1" Then
                    FormMain.InvoqueIfMessageBox("User " & UserProfile.UserName & " does not exist", System.Windows.MessageBoxButton.OK, "https://support.example/excel-add-in/latest/", Nothing, False)
                End If
            End If
        Catch ex As Exception
            Log.Error("DeletePeerGroup", ex)
        End Try


    End Function

    ''' <summary>
    ''' Accepts a name only if every character is an ASCII letter, digit, hyphen, underscore, dot,
    ''' at sign or space. For example "Tech-2024" becomes "TECH-2024" and passes, while "A&amp;B"
    ''' fails on "&amp;". An empty name skips the loop and returns True.
    ''' </summary>
    Public Function IsValidPgName(ByVal PgName As String) As Boolean

        Dim i As Integer
        Dim One_Char As String
        Dim ValidChar As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789-_.@ "
        Dim myRet As Integer

        ' Uppercasing lets lowercase letters match the uppercase-only allowed set, so the check is
        ' case-insensitive. Letters outside A to Z, such as accented ones, are still rejected.
        PgName = UCase(PgName)

        For i = 1 To Len(PgName)

            One_Char = Mid(PgName, i, 1)

            ' InStr is 1-based and returns 0 when the character is absent from the allowed set.
            myRet = InStr(ValidChar, One_Char)

            If myRet = 0 Then
                Return False
            End If

        Next

        Return True

    End Function

    ''' <summary>
    ''' Uploads the codes in batches joined by "_", sending a request each time the joined text
    ''' grows longer than UserProfile.MaxUrlLength, then sends any remainder. With MaxUrlLength 10
    ''' and codes ABCD, EFGH, IJ, the text grows to 4, 9 and then 12 characters. It is sent at 12
    ''' and reset, so no final request is needed. The first failing batch returns False; batches
    ''' already sent stay on the server.
    ''' </summary>
    Public Function UploadPG(ByVal PeerGroupName As String, ByVal efcodeList As Collection) As Boolean

        Dim theCompanyList As String = String.Empty

        For Each It As String In efcodeList

            ' Adds the separator only between two non-empty parts, so an empty code adds nothing
            ' and the first code gets no leading "_".
            If theCompanyList <> "" AndAlso It <> "" Then
                theCompanyList = theCompanyList & "_" & It
            Else
                theCompanyList = theCompanyList & It
            End If

            ' The length check runs after appending, so a batch can exceed MaxUrlLength by up to
            ' one code plus its separator. The limit applies only to the code list, not to the
            ' full URL.
            If Len(theCompanyList) > UserProfile.MaxUrlLength Then

                Dim urlRequest As String = UserProfile.RootUrl & "xlpeergroup?cmd=add&pg=" & PeerGroupName & "&c=" & theCompanyList

                ' Cleared before the request so the next code starts a new batch. A batch that
                ' fails is not retried.
                theCompanyList = ""

                Dim returnedValue As Object = Nothing
                Dim myErrorCode As Integer = GetDataFromServer(urlRequest, returnedValue)

                If (myErrorCode < 0) Then
                    FormMain.InvoqueIfMessageBox(GetQueryError(myErrorCode), System.Windows.MessageBoxButton.OK, "https://support.example/excel-add-in/latest/", Nothing, False)
                    Return False
                End If

            End If

        Next

        ' Sends the last partial batch. An empty input list, or one whose codes were all sent
        ' inside the loop, makes no request here and returns True.
        If Not String.IsNullOrWhiteSpace(theCompanyList) Then

            Dim urlRequest As String = UserProfile.RootUrl & "xlpeergroup?cmd=add&pg=" & PeerGroupName & "&c=" & theCompanyList

            Dim returnedValue As Object = Nothing
            Dim myErrorCode As Integer = GetDataFromServer(urlRequest, returnedValue)

            If (myErrorCode < 0) Then
                FormMain.InvoqueIfMessageBox(GetQueryError(myErrorCode), System.Windows.MessageBoxButton.OK, "https://support.example/excel-add-in/latest/", Nothing, False)
                Return False
            End If

        End If

        Return True

    End Function

    ''' <summary>
    ''' Keeps, in their original order, the codes that pass EfIsValidEfCode. Duplicates are kept,
    ''' and the index runs from 1 because VB Collections are 1-based.
    ''' </summary>
    Public Function GetValidCompanyCodes(ByVal EfcodeList As Collection) As List(Of String)

        Dim myList As List(Of String) = New List(Of String)

        Dim nbr As Integer = EfcodeList.Count()

        For cnt = 1 To nbr

            Dim efCode As String = EfcodeList(cnt)

            'Test the efcode validity
            If (EfIsValidEfCode(efCode)) Then
                myList.Add(efCode)
            End If

        Next

        Return myList

    End Function

    ''' <summary>
    ''' Copies the Collection into a List(Of String) in order, converting each item to String on
    ''' assignment.
    ''' </summary>
    Public Function GetPortfolioDatas(ByVal portfolioDatas As Collection) As List(Of String)

        Dim portfolioDataList As List(Of String) = New List(Of String)

        Dim nbr As Integer = portfolioDatas.Count()

        For cnt = 1 To nbr
            Dim dataDef As String = portfolioDatas(cnt)
            portfolioDataList.Add(dataDef)
        Next

        Return portfolioDataList

    End Function

    ''' <summary>
    ''' Sets the company-download flag on the list form before the open check, so an already open
    ''' form receives the new value even though it is not reopened.
    ''' </summary>
    Public Sub DownloadMyList(ByRef myJob As ClsJob, Optional ByVal downloadCompanies As Boolean = True)

        TheFormMyLists.DownloadCompanies = downloadCompanies

        If FormMain.CheckFormOpen(TheFormMyLists) Then Exit Sub

        ' The main form opens or activates the lists form by name and hands it the job; the form
        ' completes the job from there.
        myMainForm.InvoqueActivateOrOpenForm(TheFormMyLists.Name, myJob, False)

    End Sub

    ''' <summary>
    ''' Interactive mode pre-fills FormDefaultPG from the first code in EfcodeList and shows the
    ''' form, which then completes the job. Non-interactive mode resolves that code and writes the
    ''' constituents at once, using myJob.myOptionString as the peer group mode rather than
    ''' RegionalSettings. Only the interactive branch checks that EfcodeList is present and
    ''' non-empty.
    ''' </summary>
    Public Sub Select1DefaultPG(ByRef myJob As ClsJob, ByRef RegionalSettings As String, Optional ByVal EfcodeList As Collection = Nothing, Optional ByRef Interactive As Boolean = True)

        If (Interactive) Then

            If EfcodeList IsNot Nothing AndAlso EfcodeList.Count > 0 Then

                FormDefaultPG.ThisCompany = New ClsSearchEfCode
                ' Resolves the first list entry through a name search into ThisCompany, which
                ' DisplayCompany then shows on the form.
                FormDefaultPG.ThisCompany.FindEfCodeFromName(EfcodeList(1).ToString, "", 0.5, True, True, False)
                FormDefaultPG.DisplayCompany()
                FormDefaultPG.TxtCompany.Text = EfcodeList(1).ToString

                ' REG, DOM, INT and INTL, in any case, pick the matching region option. Any other
                ' value leaves the radio buttons as they were.
                Select Case UCase(RegionalSettings)

                    Case "REG"
                        FormDefaultPG.RadioReg.Checked = True

                    Case "DOM"
                        FormDefaultPG.RadioDom.Checked = True

                    Case "INT", "INTL"
                        FormDefaultPG.RadioIntl.Checked = True

                End Select

            End If

            ' The job, the interactive flag and the reset InitCompleted are all set before Show,
            ' so the form has them when it starts. The progress bar is started here and left to
            ' the form.
            FormDefaultPG.Interactive = Interactive
            FormDefaultPG.InitCompleted = False

            FormDefaultPG.myJob = myJob
            StartProgressBar(myJob)
            FormDefaultPG.Show()

        Else

            FormDefaultPG.ThisCompany = New ClsSearchEfCode
            FormDefaultPG.ThisCompany.FindEfCodeFromName(EfcodeList(1).ToString, "", 0.5, True, True, False)

            ' Uses the resolved EfCode; if the search found nothing and the code is empty,
            ' WriteDefPGConstituants cancels the job output.
            WriteDefPGConstituants(myJob, FormDefaultPG.ThisCompany.myCompany.EfCode, myJob.myOptionString)

        End If

    End Sub

    ''' <summary>
    ''' Thin wrapper that passes MyOption through as the regional setting of Select1DefaultPG.
    ''' </summary>
    Public Sub GetAndWriteDefPGConstituants(ByRef myJob As ClsJob, Optional ByVal EfcodeList As Collection = Nothing, Optional ByVal MyOption As String = "", Optional ByVal Interactive As Boolean = True)

        Select1DefaultPG(myJob, MyOption, EfcodeList, Interactive)

    End Sub

    ''' <summary>
    ''' Fetches the constituents of the given peer group and writes them either to the sheet or to
    ''' the CSV file, then logs the download to the server. An empty name cancels the job output and
    ''' returns without a request.
    ''' </summary>
    Public Sub WriteDefPGConstituants(ByRef myJob As ClsJob, ByVal myPg As String, ByVal Mode As String)

        Dim myOutput As Object = Nothing

        If myPg = "" Then
            myJob.OutputCancel("", False)
            Exit Sub
        End If

        ' Escapes "&" as %26 so the name cannot split the query string; the escaped form is also
        ' what gets logged and written as PGName.
        myPg = Replace(myPg, "&", "%26")

        ' A failed fetch throws instead of returning, so the caller's handler decides how the job
        ' ends.
        If GetPGConstituants("", myOutput, myPg, Mode) = False Then
            Throw New ClsSydatixException(False, "Cannot get List Constituant")
        End If

        ' DirectExcelUpdate picks the path: ExcelUpdateCell writes the array to the sheet, while
        ' OutputWritePG writes a CSV file and triggers Excel to read it.
        If myJob.DirectExcelUpdate Then

            ExcelUpdateCell(myJob, myOutput)

        Else

            OutputWritePG(myJob, myOutput, myPg)

        End If

        SendLogToServer("EXCEL_DownloadDefPG_2.0", "PGName :" & myPg, "")

    End Sub

    ''' <summary>
    ''' Writes the output table to the job's CSV file behind a header of key/value pairs built with
    ''' the sheet separator: type PG when type is empty and PF otherwise, then path, file, sheet,
    ''' cell and typeRequest. Data cells are joined with OutputListSeparator and each row ends with
    ''' CRLF. Returns False when there is no output file or no separator, and wraps any failure in
    ''' ClsSydatixException after logging it.
    ''' </summary>
    Public Function OutputWritePG2(ByRef myJob As ClsJob, ByRef myOutputTable As Object, Optional ByVal type As String = "") As Boolean


        Dim Li As Integer
        Dim Co As Integer
        Dim myTextBuilder As New Text.StringBuilder

        Dim mySep As String = setSeparator(myJob.File, myJob.Sheet)

        If myJob.Outputfile = "" Or IsNothing(mySep) Then
            Return False
        End If


        Try

            If type.Equals("") Then
                myTextBuilder.Append(addElement(mySep, New List(Of String)(New String() {"type", "PG", "path"}), False))
            Else
                myTextBuilder.Append(addElement(mySep, New List(Of String)(New String() {"type", "PF", "path"}), False))
            End If
            myTextBuilder.Append(myJob.Path)
            myTextBuilder.Append(mySep & "file" & mySep)
            myTextBuilder.Append(myJob.File)
            myTextBuilder.Append(mySep & "sheet" & mySep)
            myTextBuilder.Append(myJob.Sheet)
            myTextBuilder.Append(mySep & "cell" & mySep)
            myTextBuilder.Append(myJob.Cell)
            myTextBuilder.Append(mySep & "typeRequest" & mySep)
            myTextBuilder.Append(myJob.typeRequest)

            ' GetLength(0) is the size of the first dimension, so nbCol holds the row count of the
            ' table despite its name.
            Dim nbCol As Integer = myOutputTable.GetLength(0)

            ' With titles on, more than two rows means at least one data row beyond the two title
            ' rows. Only then is the SETTILE marker added and the table written.
            If (myJob.SetTitle And nbCol > 2) Then
                myTextBuilder.Append(mySep & "SETTILE" & mySep & "YES" & mySep)
            End If

            If (myJob.SetTitle And nbCol > 2) Or (myJob.SetTitle = False) Then

                For Li = 0 To UBound(myOutputTable, 1)

                    For c = 0 To UBound(myOutputTable, 2)

                        myTextBuilder.Append(myOutputTable(Li, c))

                        If c = UBound(myOutputTable, 2) Then
                            myTextBuilder.Append(vbCrLf)
                        Else
                            myTextBuilder.Append(myJob.OutputListSeparator)
                        End If

                    Next

                Next

            ElseIf (myJob.SetTitle And nbCol = 2) Or (nbCol = 0) Then
                myJob.syncCommandSuccess = False

            End If


            ' Overwrites the file rather than appending, so each job leaves only its own output
            ' for TriggerExcel to pick up.
            My.Computer.FileSystem.WriteAllText(myJob.Outputfile, myTextBuilder.ToString(), False)

            TriggerExcel(myJob, "")

            Log.Info("CSV File generated [" & myJob.Outputfile & "]" & vbCrLf & vbTab & Li & " lines - 5 columns")

            Return True

        Catch ex As Exception

            Log.Error("OutputWritePG2", ex)
            Throw New ClsSydatixException(ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Writes a CSV file holding only the header line, of type SY, with SETTILE set to YES or NO
    ''' from SetTitle, then triggers Excel. Like the other writers it returns False without an
    ''' output file or separator and wraps failures in ClsSydatixException.
    ''' </summary>
    Public Function BuildSyncCsvFile(ByRef myJob As ClsJob) As Boolean

        Dim writeLine = ""
        Dim li, co As Integer

        Dim mySep As String = setSeparator(myJob.File, myJob.Sheet)

        If myJob.Outputfile = "" Or IsNothing(mySep) Then
            Return False
        End If


        Try

            writeLine = addElement(mySep, New List(Of String)(New String() {"type", "SY", "path", myJob.Path, "file", myJob.File, "sheet", myJob.Sheet, "cell", myJob.Cell, "typeRequest", myJob.typeRequest}), False)
            If (myJob.SetTitle) Then
                writeLine = writeLine & "SETTILE" & mySep & "YES" & mySep
            Else
                writeLine = writeLine & "SETTILE" & mySep & "NO" & mySep
            End If
            writeLine = writeLine & vbCrLf

            My.Computer.FileSystem.WriteAllText(myJob.Outputfile, writeLine, False)

            TriggerExcel(myJob, "")

            Log.Info("CSV File generated [" & myJob.Outputfile & "] " & vbCrLf & vbTab & li & "lines - " & co & "columns")


            Return True

        Catch ex As Exception

            Log.Error("BuildSyncCsvFile", ex)
            Throw New ClsSydatixException(ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Writes a peer group table as CSV in three parts: the header line of type PG with the SETTILE
    ''' flag, an optional column title row, and the data rows. String cells are wrapped in double
    ''' quotes.
    ''' </summary>
    Public Function OutputWritePG(ByRef myJob As ClsJob, ByRef myOutputTable As Object, ByRef PGName As String) As Boolean

        Dim Li, Co As Integer

        Dim writeLine = ""

        Dim mySep As String = setSeparator(myJob.File, myJob.Sheet)

        If myJob.Outputfile = "" Or IsNothing(mySep) Then
            Return False
        End If

        Try

            writeLine = addElement(mySep, New List(Of String)(New String() {"type", "PG", "path", myJob.Path, "file", myJob.File, "sheet", myJob.Sheet, "cell", myJob.Cell, "typeRequest", myJob.typeRequest}), False)
            If (myJob.SetTitle) Then
                writeLine = writeLine & "SETTILE" & mySep & "YES" & mySep
            Else
                writeLine = writeLine & "SETTILE" & mySep & "NO" & mySep
            End If
            writeLine = writeLine & vbCrLf

            ' Each title is followed by the list separator, so the title row ends with a trailing
            ' separator before CRLF. Index and user peer group commands add their extra columns
            ' here to line up with the values appended to the first data row below.
            If myJob.SetTitle Then
                writeLine = writeLine & "EfCode" & myJob.OutputListSeparator
                writeLine = writeLine & "Name" & myJob.OutputListSeparator
                If UCase(myJob.Command) = "DOWNLOADINDEXCOMPONANT" Then
                    writeLine = writeLine & "ISIN" & myJob.OutputListSeparator
                    writeLine = writeLine & "Index Name" & myJob.OutputListSeparator
                End If
                If UCase(myJob.Command) = "DOWNLOADUSERPEERGROUP" Then writeLine = writeLine & "PeerGroup Name" & myJob.OutputListSeparator
                If UCase(myJob.Command) = "DOWNLOADDEFAULTPEERGROUP" Or UCase(myJob.Command) = "DOWNLOADDEFAULTPEERGROUP2" Or UCase(myJob.Command) = "DOWNLOADDEFAULTPEERGROUP3" Then writeLine = writeLine & "Score" & myJob.OutputListSeparator
                writeLine = writeLine & vbCrLf
            End If

            For Li = 0 To UBound(myOutputTable, 1)

                For Co = 0 To UBound(myOutputTable, 2)
                    ' The quotes are written back into myOutputTable itself, so the caller's array
                    ' holds the quoted strings after this call.
                    If TypeOf myOutputTable(Li, Co) Is String Then myOutputTable(Li, Co) = Chr(34) & myOutputTable(Li, Co) & Chr(34)
                    If Co = 0 Then

                        writeLine = writeLine & myOutputTable(Li, Co)

                    Else

                        ' For a user peer group, the first row gets PGName after every column past
                        ' the first. With separator ";" and a first row of A and B for group X,
                        ' the row becomes "A";"B";X. PGName itself is not quoted.
                        If UCase(myJob.Command) = "DOWNLOADUSERPEERGROUP" And Li = 0 Then
                            writeLine = writeLine & myJob.OutputListSeparator & myOutputTable(Li, Co) & myJob.OutputListSeparator & PGName
                        ElseIf UCase(myJob.Command) = "DOWNLOADINDEXCOMPONANT" And Li = 0 And Co = 2 Then
                            writeLine = writeLine & myJob.OutputListSeparator & myOutputTable(Li, Co) & myJob.OutputListSeparator & PGName
                        Else
                            writeLine = writeLine & myJob.OutputListSeparator & myOutputTable(Li, Co)
                        End If

                    End If

                Next

                writeLine = writeLine & vbCrLf

            Next

            My.Computer.FileSystem.WriteAllText(myJob.Outputfile, writeLine, False)

            TriggerExcel(myJob, "")

            Log.Info("CSV File generated [" & myJob.Outputfile & "] " & vbCrLf & vbTab & Li & "lines - " & Co & "columns")

            Return True

        Catch ex As Exception

            Log.Error("OutputWritePG", ex)

            Throw New ClsSydatixException(ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Hands the job to FormIndex and shows it. InitCompleted is reset first, and the form
    ''' completes the job.
    ''' </summary>
    Public Sub Select1Index(ByRef myJob As ClsJob)

        FormIndex.InitCompleted = False

        FormIndex.myJob = myJob
        FormIndex.Show()


    End Sub

    ''' <summary>
    ''' Fetches an index's constituents into OutPutTable by reference, with the index name
    ''' URL-encoded. Returns False after showing a message when the transport returns a negative
    ''' code or the first cell is the number -1; otherwise returns True.
    ''' </summary>
    Public Function GetIndexConstituants(ByVal IndexSelected As String, ByRef OutPutTable As Object) As Boolean

        Dim myErrCode As Integer
        Dim myResource As String

        myResource = UserProfile.RootUrl & "magic?id=getindexconstituant&nb=1&p0=" & EncodeURL(IndexSelected, True)

        myErrCode = GetDataFromServer(myResource, OutPutTable)

        If myErrCode < 0 Then
            FormMain.InvoqueIfMessageBox(GetQueryError(myErrCode), System.Windows.MessageBoxButton.OK, "https://support.example/excel-add-in/latest/", Nothing, False)
            Return False
        End If

        ' Checked with IsNumeric first, so a first cell holding text such as a code is not
        ' compared with -1.
        If IsNumeric(OutPutTable(0, 0)) Then
            If OutPutTable(0, 0) = -1 Then
                FormMain.InvoqueIfMessageBox("Error downloading [" & IndexSelected & "] index!", System.Windows.MessageBoxButton.OK, "https://support.example/excel-add-in/latest/", Nothing, False)
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Returns the valid codes in column 0 of either an index's constituents or a user list. The
    ''' user list request adds a session id and the escaped user name. A failed request yields an
    ''' empty Collection, never Nothing.
    ''' </summary>
    Public Function GetEfcodeFromList(ByVal ListName As String, ByVal IsIndex As Boolean) As Collection
        Dim mySID As New ClsSID
        Dim EfcodeList As Collection = New Collection
        Dim nbEfCode As Integer = 0

        Dim myResource As String

        If (IsIndex) Then

            myResource = UserProfile.RootUrl & "magic?id=getindexconstituant&nb=1&p0=" & EncodeURL(ListName, True)

        Else

            Dim sidId As String
            sidId = mySID.GetSID()
            ' The user name is escaped with Uri.EscapeDataString, but ListName is appended as
            ' given.
            myResource = UserProfile.RootUrl & "magic?id=peergroupwvb2&nb=2&p0=" & Uri.EscapeDataString(UserProfile.UserName) & "&p1=" & ListName
            myResource = myResource & "&sid=" & sidId
        End If

        Dim myObj As Object = Nothing

        Dim myErrCode = GetDataFromServer(myResource, myObj)

        If myErrCode < 0 Then
            Return EfcodeList
        End If

        ' UBound without a dimension argument is the upper bound of the first dimension, so this
        ' walks every row. Rows whose first cell fails EfIsValidEfCode are skipped.
        For i = 0 To UBound(myObj)

            If EfIsValidEfCode(myObj(i, 0)) Then
                EfcodeList.Add(myObj(i, 0))
            End If

        Next

        Return EfcodeList

    End Function


    Public Function GetIndexesWithComponents() As Array

        Dim myResource As String

        myResource = UserProfile.RootUrl & "magic?id=getallidxwithcomp&nb=1&p0=1"

        ' The p0=1 parameter is passed as is to the all-indexes-with-components query.
        Return getData(myResource)

    End Function

    ''' <summary>
    ''' When ConnectionMode is not 4, delegates to GetIndexConstituants and returns whatever table
    ''' it left, ignoring its Boolean result. When ConnectionMode is 4, posts the JSON export
    ''' request built above and returns getIndexDataJson's parsed array.
    ''' </summary>
    Public Function GetMyIndexConstituants(ByVal IndexSelected As String) As Array

        Dim OutPutTable As Array = Nothing

        ' Replaces "&" with %26 before the name is placed in either request form.
        IndexSelected = Replace(IndexSelected, "&", "%26")

        Dim myResource As String = UserProfile.RootUrl & "api_internal?parameters={""component"":{""id"":30, ""mcsfull"":false,""requesttype"":""export"",""mcsuniverse"":{""mcslocation"" :{""include"":[],""exclude"":[]},""mcsindex"":{""include"":[""" & IndexSelected & """],""exclude"":[]},""mcsmarketplace"":[],""mcsmylists"":[],""mcsinactivecompanies"" :true,""mcsonlyestimates"":false},""mcsindustry"":{""mcskeywords"":"""",""mcsinfinsector"":{""include"":[],""exclude"" :[]},""mcsnaicssector"":{""include"":[],""exclude"":[]},""mcsfactsetsector"":{""include"":[],""exclude"":[]},""mcssicsector"" :{""include"":[],""exclude"":[]},""mcsincludesecondary"":false},""mcsfinancials"":{""mcscriteria"":[],""mcscurrency"" :false}}}"


        If UserProfile.ConnectionMode <> 4 Then

            GetIndexConstituants(IndexSelected, OutPutTable)

            Return OutPutTable

        End If

        Return getIndexDataJson(myResource)

    End Function

    Public Function GetMyListsOld() As Array

        Dim myResource As String

        ' Legacy list query keyed by the raw user name, returned as getData gives it.
        myResource = UserProfile.RootUrl & "magic?id=peergroupuser2&nb=1&p0=" & UserProfile.UserName

        GetMyListsOld = getData(myResource)

    End Function

    ''' <summary>
    ''' Builds an (n+1) by 3 array from the adapter's list details. Row 0 is a marker row holding
    ''' -3, a space and the date one day after today, and rows 1 to n hold each list's size, name
    ''' and date as yyyyMMdd. Two lists give ReDim(2, 2), rows 0 to 2. No data or an exception gives
    ''' a single empty row from New Object(0, 2).
    ''' </summary>
    Public Function GetMyLists() As Array
        Dim listOfMyLists(,) As Object = Nothing
        Dim adapterService As New AdapterService()
        Try
            Dim listOfWatchListDetails As Lantetix.Excel.Common.Model.UserLists.GetWatchListsDetailsResponse = adapterService.GetUserListsDetails()

            If Not IsNothing(listOfWatchListDetails) AndAlso Not IsNothing(listOfWatchListDetails.Data) AndAlso listOfWatchListDetails.Data.Any() Then
                Dim maxLines As Integer = listOfWatchListDetails.Data.Count + 1
                ReDim listOfMyLists(maxLines - 1, 2)
                Dim today As String = DateTime.Today.AddDays(1).ToString("yyyyMMdd")
                listOfMyLists(0, 0) = -3
                listOfMyLists(0, 1) = " "
                listOfMyLists(0, 2) = today
                For itemIndex As Integer = 0 To listOfWatchListDetails.Data.Count - 1
                    Dim item = listOfWatchListDetails.Data(itemIndex)
                    listOfMyLists(itemIndex + 1, 0) = item.Size
                    listOfMyLists(itemIndex + 1, 1) = item.Name
                    listOfMyLists(itemIndex + 1, 2) = item.Date.ToString("yyyyMMdd")
                Next
            Else
                Log.Info("GetMyLists: API response is null or Data is null/empty")
                Return New Object(0, 2) {}
            End If
        Catch ex As Exception
            Log.Error("GetMyLists", ex)
            Return New Object(0, 2) {}
        End Try
        Return listOfMyLists
    End Function

    ''' <summary>
    ''' Turns GetMyLists into a sheet table. Length/3 counts all rows, marker included, so two lists
    ''' give nbLists 3. With titles the array then has rows 0 to 3: a title row, a header row and
    ''' two list rows. Without titles the ReDim to nbLists-2 leaves rows 0 to 1.
    ''' </summary>
    Public Function GetAllUserLists(ByRef myJob As ClsJob)

        Dim myUserLists As Array = GetMyLists()

        If myUserLists Is Nothing Then
            Return Nothing
        End If

        Dim nbLists = CInt(myUserLists.Length / 3)
        Dim nbCol As Integer = 0

        Dim myOutput(nbLists, nbCol) As Object
        Dim iLine = 0

        ' Column count follows the layout: All gives name, size and last modification; Name gives
        ' name and size; any other layout gives only the name column.
        If myJob.WideCompanyFmt = ClsJob.OutputLayout.All Then
            nbCol = 2
            ReDim myOutput(nbLists, nbCol)
        ElseIf myJob.WideCompanyFmt = ClsJob.OutputLayout.Name Then
            nbCol = 1
            ReDim myOutput(nbLists, nbCol)
        End If

        If myJob.SetTitle Then
            myOutput(0, 0) = "All User Lists"
            myOutput(1, 0) = "List Name"
            If myJob.WideCompanyFmt = ClsJob.OutputLayout.Name Or myJob.WideCompanyFmt = ClsJob.OutputLayout.All Then
                myOutput(1, 1) = "Nb. Comp."
                If myJob.WideCompanyFmt = ClsJob.OutputLayout.All Then myOutput(1, 2) = "Last Modification"
            End If
            iLine = 2
        Else
            ReDim myOutput(nbLists - 2, nbCol)
        End If

        ' Starts at row 1 to skip the marker row from GetMyLists. iLine starts at 2 when two title
        ' rows were written.
        For li = 1 To myUserLists.GetLength(0) - 1
            myOutput(iLine, 0) = myUserLists(li, 1)
            If myJob.WideCompanyFmt = ClsJob.OutputLayout.Name Or myJob.WideCompanyFmt = ClsJob.OutputLayout.All Then
                myOutput(iLine, 1) = myUserLists(li, 0)
                ' The yyyyMMdd string stored by GetMyLists is converted back into a date for the
                ' last modification column.
                If myJob.WideCompanyFmt = ClsJob.OutputLayout.All Then myOutput(iLine, 2) = ConvertIsoStringToDate(myUserLists(li, 2))
            End If
            iLine += 1
        Next

        Return myOutput

    End Function

    ''' <summary>
    ''' Maps the peer group type to a request after lowercasing it. Text containing "domestic", or
    ''' exactly "dom" or "est_ctry", is domestic; "regional", "reg" or "est_zone" is regional;
    ''' anything else, such as "intl", falls to the last branch. When ConnectionMode is not 4 a
    ''' session id is required and an empty one throws. When it is 4, a JSON request with the
    ''' matching EST_ name is sent instead.
    ''' </summary>
    Public Function GetDefPGOld(ByVal efcode As String, ByVal TypePG As String) As Collection

        TypePG = TypePG.ToLower

        Dim myResource As String
        Dim typePgStr As String = ""

        If UserProfile.ConnectionMode <> 4 Then

            Dim mySID As New ClsSID
            Dim sidId As String = mySID.GetSID()

            If sidId = "" Then
                Throw New ClsSydatixException(ClsSydatixException.ErrId.SidFailed)
            End If

            If TypePG.Contains("domestic") Or TypePG.Equals("dom") Or TypePG.Equals("est_ctry") Then
                myResource = UserProfile.RootUrl & "sembis?cmd=getlist&dpg4=" & Trim(efcode)
            ElseIf TypePG.Contains("regional") Or TypePG.Equals("reg") Or TypePG.Equals("est_zone") Then
                myResource = UserProfile.RootUrl & "sembis?cmd=getlist&dpg3=" & Trim(efcode)
            Else
                myResource = UserProfile.RootUrl & "sembis?cmd=getlist&dpg1=" & Trim(efcode)
            End If
            myResource = myResource & "&sid=" & sidId

        Else

            If TypePG.Contains("domestic") Or TypePG.Equals("dom") Or TypePG.Equals("est_ctry") Then
                typePgStr = "EST_CTRY"
            ElseIf TypePG.Contains("regional") Or TypePG.Equals("reg") Or TypePG.Equals("est_zone") Then
                typePgStr = "EST_ZONE"
            Else
                typePgStr = "EST_INTL"
            End If
            myResource = (UserProfile.RootUrl & "api_internal?parameters={""component"":{""id"":32,""pglimited"":false, ""pgaction"":""getpredef"",""company"":""" & Trim(efcode) & """,""pgname"":""" & typePgStr & """}}")

        End If

        Return GetCompanyListOld(myResource)

    End Function

    ''' <summary>
    ''' Same type mapping as GetDefPGOld, but the list comes from GetPeerGroupList with the matching
    ''' PeerTypeEnum. typePG must not be Nothing, since ToLower on Nothing throws
    ''' NullReferenceException.
    ''' </summary>
    Public Function GetDefPGNew(ByVal efcode As String, ByVal typePG As String) As Collection
        typePG = typePG.ToLower
        If typePG.Contains("domestic") Or typePG.Equals("dom") Or typePG.Equals("est_ctry") Then
            Return GetPeerGroupList(Lantetix.Excel.Common.Business.AppFolder.PeerTypeEnum.ByCountry, efcode)
        ElseIf typePG.Contains("regional") Or typePG.Equals("reg") Or typePG.Equals("est_zone") Then
            Return GetPeerGroupList(Lantetix.Excel.Common.Business.AppFolder.PeerTypeEnum.ByZone, efcode)
        Else
            Return GetPeerGroupList(Lantetix.Excel.Common.Business.AppFolder.PeerTypeEnum.Generic, efcode)
        End If
    End Function

    ''' <summary>
    ''' Same request choice as GetMyIndexConstituants, but the answer is parsed by GetCompanyListOld
    ''' into a Collection instead of being returned as an array.
    ''' </summary>
    Public Function GetMyIndexConstituantsNew(ByVal IndexSelected As String) As Collection

        IndexSelected = Replace(IndexSelected, "&", "%26")

        Dim myResource As String

        If UserProfile.ConnectionMode <> 4 Then

            myResource = UserProfile.RootUrl & "magic?id=getindexconstituant&nb=1&p0=" & EncodeURL(IndexSelected, True)

        Else

            myResource = UserProfile.RootUrl & "api_internal?parameters={""component"":{""id"":30, ""mcsfull"":false,""requesttype"":""export"",""mcsuniverse"":{""mcslocation"" :{""include"":[],""exclude"":[]},""mcsindex"":{""include"":[""" & IndexSelected & """],""exclude"":[]},""mcsmarketplace"":[],""mcsmylists"":[],""mcsinactivecompanies"" :true,""mcsonlyestimates"":false},""mcsindustry"":{""mcskeywords"":"""",""mcsinfinsector"":{""include"":[],""exclude"" :[]},""mcsnaicssector"":{""include"":[],""exclude"":[]},""mcsfactsetsector"":{""include"":[],""exclude"":[]},""mcssicsector"" :{""include"":[],""exclude"":[]},""mcsincludesecondary"":false},""mcsfinancials"":{""mcscriteria"":[],""mcscurrency"" :false}}}"

        End If

        Return GetCompanyListOld(myResource)

    End Function

    ''' <summary>
    ''' Requests a user list's companies by name, escaping "&amp;" first. Without a session id it
    ''' reports internal error 4523 and returns Nothing rather than throwing, so callers must check
    ''' for Nothing.
    ''' </summary>
    Public Function GetMyListsConstituantsOld(ByVal myListName As String) As Collection

        Dim myResource As String

        myListName = Replace(myListName, "&", "%26")

        If UserProfile.ConnectionMode <> 4 Then

            Dim mySID As New ClsSID
            Dim sidId As String = mySID.GetSID()

            If sidId = "" Then
                Call EfInternalError(4523, "Cannot retrieve SID from server !", True)
                Return Nothing
            End If

            myResource = UserProfile.RootUrl & "magic?id=peergroupwvb2&nb=2&p0=" & Uri.EscapeDataString(UserProfile.UserName) & "&p1=" & myListName & "&sid=" & sidId

        Else

            myResource = UserProfile.RootUrl & "api_internal?parameters={""component"":{""id"":32,""pglimited"":false, ""pgaction"":""getlist"",""pgname"":""" & myListName & """}}"

        End If

        Return GetCompanyListOld(myResource)

    End Function

    ''' <summary>
    ''' Delegates the user list lookup to GetCompanyList by name.
    ''' </summary>
    Public Function GetMyListsConstituantsNew(ByVal myListName As String) As Collection

        Return GetCompanyList(myListName)

    End Function

    ''' <summary>
    ''' Sizes and fills the output array from a Collection of ClsCompany items. The extra column
    ''' count is 4 for layout All, 1 for layout Name or when titles are on, and 0 otherwise. Three
    ''' companies with titles and layout Name give ReDim(4, 1): a title row, a header row, then
    ''' three rows of code and name.
    ''' </summary>
    Public Function fillInstrumentsOutputTable(ByRef myJob As ClsJob, ByVal myList As Collection, Optional ByVal myTitle1 As String = "", Optional ByVal myTitle2 As String = "")

        Dim myOutput(0, 0) As Object
        Dim li As Integer = 0

        Dim nbcol As Long
        If myJob.WideCompanyFmt = ClsJob.OutputLayout.All Then
            nbcol = 4
        ElseIf myJob.WideCompanyFmt = ClsJob.OutputLayout.Name Or myJob.SetTitle Then
            nbcol = 1
        End If

        If myJob.SetTitle Then
            ReDim myOutput(myList.Count + 1, nbcol)
        ElseIf myJob.EfCodeDldOnly And Not myJob.DirectExcelUpdate Then
            ReDim myOutput(myList.Count, nbcol)
            myOutput(0, 0) = ""
            li += 1
        Else
            ' Without titles and without the blank row, an empty list gives ReDim(-1, nbcol), an
            ' array with no rows.
            ReDim myOutput(myList.Count - 1, nbcol)
        End If

        If myJob.SetTitle Then
            myOutput(0, 0) = myTitle1
            myOutput(0, 1) = myTitle2
            myOutput(1, 0) = "Company code"
            myOutput(1, 1) = "Company name"
            ' The ISIN, ticker and country headers are written only for layout All, where nbcol is
            ' 4 and those columns exist.
            If myJob.WideCompanyFmt = ClsJob.OutputLayout.Name Or myJob.WideCompanyFmt = ClsJob.OutputLayout.All Then
                If myJob.WideCompanyFmt = ClsJob.OutputLayout.All Then
                    myOutput(1, 2) = "Isin"
                    myOutput(1, 3) = "Ticker"
                    myOutput(1, 4) = "Country"
                End If
            End If
            li += 2
        End If

        For Each comp As ClsCompany In myList
            myOutput(li, 0) = comp.Code
            ' The code is always written. The name and the All-layout columns are skipped when
            ' EfCodeDldOnly is set, leaving those cells Nothing.
            If Not myJob.EfCodeDldOnly And (myJob.WideCompanyFmt = ClsJob.OutputLayout.Name Or myJob.WideCompanyFmt = ClsJob.OutputLayout.All) Then
                myOutput(li, 1) = comp.Name
                If myJob.WideCompanyFmt = ClsJob.OutputLayout.All Then

                    myOutput(li, 2) = comp.Isin
                    myOutput(li, 3) = comp.Ticker
                    myOutput(li, 4) = comp.Country
                End If
            End If
            li = li + 1
        Next

        Return myOutput

    End Function

    ''' <summary>
    ''' Builds a one-column reference table by name: currencies, sorted, for CURRENCY or CUR, market
    ''' indexes, or sector indexes. ALL_USER_LISTS is handed off entirely to GetAllUserLists. Any
    ''' other name returns Nothing, which HandleDownloadTable treats as a failed command.
    ''' </summary>
    Private Function fillTableOutput(ByRef myJob As ClsJob, ByVal tableName As String)

        Dim myOutput(0, 0) As Object
        Dim nbCol As Long = 0
        Dim myTitle As String

        Dim myCollection As Collection
        Dim li As Integer

        Select Case (UCase(tableName))
            Case "CURRENCY", "CUR"
                myCollection = GetListCurrencyCollection()
                myCollection = SortCollection(myCollection)
                myTitle = "Currency"

            Case "MARKET_INDEX"
                myCollection = GetListMarketIndexes()
                myTitle = "Market Indexes"

            Case "SECTOR_INDEX"
                myCollection = GetListSectorIndexes()
                myTitle = "Sector Indexes"

            Case "ALL_USER_LISTS"
                Return GetAllUserLists(myJob)

            Case Else
                Return Nothing

        End Select

        li = 0

        ' With titles, two header rows ("Table" and the table's title) come before the items.
        ' Without them an empty collection gives an array with no rows.
        If myJob.SetTitle Then
            ReDim myOutput(myCollection.Count + 1, nbCol)
        Else
            ReDim myOutput(myCollection.Count - 1, nbCol)
        End If

        If myJob.SetTitle Then
            myOutput(0, 0) = "Table"
            myOutput(1, 0) = myTitle
            li = li + 2
        End If

        For Each item As String In myCollection
            myOutput(li, 0) = item
            li += 1
        Next

        Return myOutput

    End Function

    ''' <summary>
    ''' Case-insensitive search of one column, starting at row 1 so that a header or marker row 0 is
    ''' skipped. Every cell visited must hold a string, since ToLower is called on it.
    ''' </summary>
    Public Function checkIsInArray(ByRef myArr As Array, ByRef findValue As String, ByRef myIndexCol As Integer) As Boolean

        For rowIndex As Integer = 1 To myArr.GetLength(0) - 1
            If myArr(rowIndex, myIndexCol).ToLower.Equals(findValue.ToLower) Then
                Return True
            End If
        Next

        Return False

    End Function


    ''' <summary>
    ''' Dispatches a table download on the lowercase table name and writes the result with
    ''' ExcelUpdateCell. A missing or "?" option, or an interactive command, opens the matching
    ''' picker form and returns without writing. An empty index, an unknown table, or any path that
    ''' leaves the output Nothing marks the command unsuccessful and launches the post macro.
    ''' </summary>
    Public Sub HandleDownloadTable(myJob As ClsJob)

        Dim myOutput As Object = Nothing

        Select Case LCase(myJob.Table)

            Case "constituant"

                ' With layout None, titles decide what is written: without titles only codes are
                ' output, and fillInstrumentsOutputTable adds its blank leading row when the
                ' update is not direct.
                If myJob.WideCompanyFmt = ClsJob.OutputLayout.None Then
                    myJob.EfCodeDldOnly = Not myJob.SetTitle
                End If

                If myJob.myOptionString = "" Or myJob.myOptionString = "?" Then
                    DownloadList(myJob, TheFormListIndex)
                    Exit Sub
                End If

                Dim myIndex As Collection = GetMyIndexConstituantsNew(myJob.myOptionString)

                If myIndex.Count = 0 Then
                    myJob.syncCommandSuccess = False
                    ' Exit Select leaves myOutput as Nothing, so the failure branch after the
                    ' Select runs.
                    Exit Select
                End If

                myOutput = fillInstrumentsOutputTable(myJob, myIndex, "Constituants", myJob.myOptionString)

            Case "userlist"

                If myJob.WideCompanyFmt = ClsJob.OutputLayout.None Then
                    myJob.EfCodeDldOnly = Not myJob.SetTitle
                End If

                If myJob.interativeCommand Or myJob.myOptionString = "" Or myJob.myOptionString = "?" Then
                    DownloadMyList(myJob, False)
                    Exit Sub
                End If

                Dim myListName As String
                myListName = myJob.myOptionString

                Dim mylist As Collection = GetMyListsConstituantsNew(myListName)

                myOutput = fillInstrumentsOutputTable(myJob, mylist, "UserList", myListName)

            Case "peergroup"

                Dim myListName As String
                myListName = myJob.myOptionString

                Dim Efcode As String
                ' The first code of the job's list is the company whose peer group is requested; a
                ' "?" there opens the default peer group picker.
                Efcode = myJob.EfCodeList(1)

                If myJob.WideCompanyFmt = ClsJob.OutputLayout.None Then
                    myJob.EfCodeDldOnly = Not myJob.SetTitle
                End If

                If myJob.interativeCommand Or Efcode = "?" Then
                    DownloadList(myJob, TheFormListDefaultPeergroup)
                    Exit Sub
                End If

                Dim mylist As Collection = GetDefPGNew(Efcode, myListName)

                myOutput = fillInstrumentsOutputTable(myJob, mylist, "PeerGroup", Efcode & " " & Trim(myJob.myOptionString))

            Case "table"

                myOutput = fillTableOutput(myJob, myJob.myOptionString)

            Case "userlists"

                ' Returns the raw GetMyLists array, marker row included, unlike the "table" route,
                ' which reshapes it through GetAllUserLists.
                myOutput = GetMyLists()

            Case Else


        End Select

        ' A Nothing result sets syncCommandSuccess to False and runs the post macro here; a real
        ' table goes to ExcelUpdateCell.
        If Not IsNothing(myOutput) Then
            ExcelUpdateCell(myJob, myOutput)
        Else
            myJob.syncCommandSuccess = False
            LaunchPostMarco(myJob)
        End If

    End Sub

    ''' <summary>
    ''' Non-dispatching variant of the peer group case: fetches the peer group of the given code,
    ''' using the job option as the peer group type, and writes it straight to the sheet.
    ''' </summary>
    Public Sub WriteOutputTable(myJob As ClsJob, ByVal myEfcode As String)

        Dim mylist As Collection = GetDefPGNew(myEfcode, myJob.myOptionString)

        Dim myOutput As Object = fillInstrumentsOutputTable(myJob, mylist, "PeerGroup", myEfcode & " " & Trim(myJob.myOptionString))

        If Not IsNothing(myOutput) Then
            ExcelUpdateCell(myJob, myOutput)
        End If

    End Sub

End Module
