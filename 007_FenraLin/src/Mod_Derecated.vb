' Downloads peer groups, user lists, reference tables and index constituents, then hands the
' results to the job's output. Queries are built from ModInit.UserProfile.RootUrl and fetched into
' a two-dimensional table by GetDataFromServer; a negative status goes through GetQueryError to
' FormMain.InvoqueIfMessageBox. GetAndWriteUserList either runs DownloadMyList or goes through
' WriteUserList, which calls GetPGConstituants, then OutputWritePG, then SendLogToServer.
' GetAndWriteTables builds a Collection and sends it to ExportTable, which writes a delimited text
' file and only then calls TriggerExcel.
Imports log4net

Module Mod_Derecated
    ''' <summary>
    ''' Logger named after the module; ExportTable uses it to record write and trigger failures and
    ''' the line count.
    ''' </summary>
    Private ReadOnly Log As ILog = LogManager.GetLogger("Mod_Derecated")

    ''' <summary>
    ''' Runs in two modes. With RefComp empty, it fetches the user's named group through
    ''' peergroupwvb2, passing the user name as p0 and PGSelected as p1. Otherwise PGSelected is
    ''' overwritten with a label and a default-peer list is chosen from Est: "INT" uses dpg1, "REG"
    ''' uses dpg3, and any other value uses dpg4. For example, Est "REG" with RefComp "X" gives the
    ''' label "Default REGPeers for : X" (no space before "Peers") and the query
    ''' "...getlist&amp;dpg3=X". The label appears only in the error message.
    ''' </summary>
    Public Function GetPGConstituants(PGSelected As String, ByRef OutPutTable As Object,
                                      Optional RefComp As String = "", Optional Est As String = "INT") As Boolean
        Dim MyQuery As String
        Dim status As Integer
        Dim myClsSid As New ClsSID
        Dim bRes As Boolean = False
        ' The session id is fetched before the query is built and appended as "&sid=" in both
        ' modes.
        Dim mySID As String = myClsSid.GetSID()

        If RefComp = "" Then
            MyQuery = ModInit.UserProfile.RootUrl + "magic?id=peergroupwvb2&nb=2&p0=" & ModInit.UserProfile.UserName +
                      "&p1=" & PGSelected
        Else
            PGSelected = "Default " + Est + "Peers for : " + RefComp
            If Est = "INT" Then
                MyQuery = ModInit.UserProfile.RootUrl + "sembis?cmd=getlist&dpg1=" & RefComp
            ElseIf Est = "REG" Then
                MyQuery = ModInit.UserProfile.RootUrl + "sembis?cmd=getlist&dpg3=" & RefComp
            Else
                MyQuery = ModInit.UserProfile.RootUrl + "sembis?cmd=getlist&dpg4=" & RefComp
            End If
        End If

        MyQuery = MyQuery + "&sid=" + mySID
        status = GetDataFromServer(MyQuery, OutPutTable)
        ' A negative status means the request failed before any table came back; GetQueryError
        ' turns the code into message text.
        If status < 0 Then

            FormMain.InvoqueIfMessageBox(GetQueryError(status), System.Windows.MessageBoxButton.OK,
                                         ROOT_URL_HELP, Nothing, False)
            bRes = False
        Else
            ' The server reports a failed download as -1 in the first cell; the IsNumeric check
            ' keeps a text first cell from being compared with a number.
            If IsNumeric(OutPutTable(0, 0)) Then
                If OutPutTable(0, 0) = -1 Then
                    FormMain.InvoqueIfMessageBox("Error downloading [" & PGSelected & "] peer group!",
                                                 System.Windows.MessageBoxButton.OK, ROOT_URL_HELP, Nothing, False)
                    bRes = False
                    ' Exit Function returns the function's default value, False, which here
                    ' matches bRes.
                    Exit Function
                End If
            End If
            bRes = True
        End If

        Return bRes

    End Function

    ''' <summary>
    ''' Returns False only when the request itself fails. A "-1" first cell (unknown user) shows a
    ''' message but still returns True with that table, so callers have to inspect the table
    ''' themselves.
    ''' </summary>
    Public Function ListUserPG(ByRef OutPutTable As Object) As Boolean
        Dim myQuery As String = ModInit.UserProfile.RootUrl + UrlMagicPGListExt & ModInit.UserProfile.UserName
        Dim ret As Integer
        ret = GetDataFromServer(myQuery, OutPutTable)
        If ret < 0 Then
            FormMain.InvoqueIfMessageBox(GetQueryError(ret), System.Windows.MessageBoxButton.OK,
                                         ROOT_URL_HELP, Nothing, False)
            Return False

        End If
        If OutPutTable(0, 0) = "-1" Then
            FormMain.InvoqueIfMessageBox("User " + ModInit.UserProfile.UserName + " does not exist",
                                         System.Windows.MessageBoxButton.OK, ROOT_URL_HELP, Nothing, False)
        End If
        Return True
    End Function

    Public Sub GetAndWriteUserList(ByRef myJob As ClsJob)
        ' An empty option or "?" downloads the user's list through DownloadMyList, after setting
        ' direct-update and code-only flags on the job; any other option is taken as a group name.
        If myJob.myOptionString = "" Or myJob.myOptionString = "?" Then
            myJob.DirectExcelUpdate = True
            myJob.EfCodeDldOnly = True

            DownloadMyList(myJob, False)
        Else
            Dim myPg As String = myJob.myOptionString

            WriteUserList(myJob, myPg)
        End If
    End Sub

    Public Sub WriteUserList(ByRef myJob As ClsJob, myPG As String)
        Dim OutputTable
        OutputTable = Nothing
        ' An empty name cancels the job's output quietly, with no exception.
        If myPG = "" Then
            myJob.OutputCancel("", False)
            Exit Sub
        End If
        ' "&" is encoded as "%26" so the name is not read as a parameter separator in the query;
        ' the encoded form also goes to OutputWritePG and to the activity log.
        myPG = Replace(myPG, "&", "%26")
        If Not GetPGConstituants(myPG, OutputTable) Then
            Throw New ClsSydatixException(False, "Cannot get List Constituant")
        End If
        OutputWritePG(myJob, OutputTable, myPG)


        ' The activity is logged only after the output has been written, because a failure above
        ' throws first.
        SendLogToServer("EXCEL_DownloadPG_2.0", "PGName :" & myPG, "")
    End Sub

    Public Sub GetAndWriteTables(ByRef myJob As ClsJob, ByRef myOptionString As String)
        Dim myCol As Collection
        Dim myTitle As String
        ' UCase makes the option case-insensitive; only the currency list is sorted before export.
        Select Case UCase(myOptionString)
            Case "CURRENCY", "CUR"
                myCol = ModServerTables.GetListCurrencyCollection
                myCol = ModServerTables.SortCollection(myCol)
                myTitle = "Currency Table"
            Case "MARKET_INDEX"
                myCol = ModServerTables.GetListMarketIndexes()
                myTitle = "Market Indexes Table"
            Case "SECTOR_INDEX"
                myCol = ModServerTables.GetListSectorIndexes()
                myTitle = "Sector Indexes Table"
            Case Else
                ' An unknown table name still goes through ExportTable, as a one-item collection
                ' titled "ERROR", so the error text reaches the output file.
                myCol = New Collection

                myTitle = "ERROR"

                myCol.Add("Invalid Table :""" & myOptionString & "!")
        End Select
        ExportTable(myJob, myCol, myTitle)
    End Sub

    Private Function ExportTable(ByRef myJob As ClsJob, ByRef myCol As Collection, myTitle As String) As Boolean
        Dim myString As String = ""
        Dim myLines As Integer
        Dim myCols As Integer
        Dim mySeparator As String = ModCommon.setSeparator(myJob.File, myJob.Sheet)

        ' With no output file or no separator for the file and sheet, the function returns False
        ' without writing or triggering anything.
        If myJob.Outputfile = "" Or IsNothing(mySeparator) Then
            Return False
        End If


        Try
            ' The first line of the file is built by ModCommon.addElement from key-value pairs
            ' describing the job and its target cell.
            myString = ModCommon.addElement(mySeparator, New List(Of String) From {"type", "PG", "path", myJob.Path,
                                                                                   "file", myJob.File, "sheet",
                                                                                   myJob.Sheet, "cell", myJob.Cell,
                                                                                   "typeRequest", myJob.typeRequest}, False)
            ' The key is written as "SETTILE" exactly as shown; a title line follows only when
            ' SetTitle is True.
            If myJob.SetTitle Then
                myString = myString & "SETTILE" & mySeparator & "YES" & mySeparator & vbCrLf
                myString = myString & myTitle & vbCrLf
            Else
                myString = myString & "SETTILE" & mySeparator & "NO" & mySeparator & vbCrLf
            End If

            ' One line per item. myCols becomes 1 once any item is written and stays 0 for an
            ' empty collection; it feeds only the log message.
            For Each myCell As Object In myCol
                myString = myString & CStr(myCell) & vbCrLf
                myLines = myLines + 1
                myCols = 1
            Next


            ' The False argument overwrites any existing file instead of appending to it.
            My.Computer.FileSystem.WriteAllText(myJob.Outputfile, myString, False)
        Catch ex As Exception
            Log.Error("ExportTable", ex)
            Throw New ClsSydatixException(" Cannot write file : " & ex.Message)
        End Try

        ' TriggerExcel runs only after the file write has succeeded, and each stage wraps its
        ' failure in its own message, so the error shows which stage failed.
        Try
            TriggerExcel(myJob, "")
        Catch ex As Exception
            Log.Error("TriggerExcel", ex)
            Throw New ClsSydatixException("Error Trigger excel :  " & ex.Message)

        End Try
        Log.Info("CSV File generated [" & myJob.Outputfile & "] " & vbCrLf & vbTab & myLines & "lines - " & myCols &
                 "columns")
        Return True
    End Function

    Public Sub GetAndWriteIndexConstituants(ByRef myJob As ClsJob)
        ' All the work is delegated to Select1Index.
        Select1Index(myJob)
    End Sub

    ''' <summary>
    ''' Same flow as WriteUserList, but fetches through GetIndexConstituants. myPg is ByRef, so the
    ''' caller's variable receives the "%26"-encoded name.
    ''' </summary>
    Public Sub WriteIndexConstituants(myJob As ClsJob, ByRef myPg As String)
        Dim clsRes As Object
        clsRes = Nothing
        If myPg = "" Then
            myJob.OutputCancel("", False)
            Exit Sub
        End If
        myPg = Replace(myPg, "&", "%26")
        If Not GetIndexConstituants(myPg, clsRes) Then
            Throw New ClsSydatixException("Cannot get List Constituant")
        End If
        OutputWritePG(myJob, clsRes, myPg)

        ' Logged under an index-specific event name once the output has been written.
        SendLogToServer("EXCEL_DownloadIndex_2.0", "IndexName :" & myPg, "")
    End Sub

End Module
