' Turns request files into jobs. ConvertXmlToJOB reads XML requests node by node with
' XmlTextReader. It tracks element depth to decide which job, column list, row list or Excel
' reference each child element, attribute or text belongs to, and fills a ClsJob from them. On
' each job end tag it either runs the job at once or puts it on the shared JobsQueue. Company,
' currency and index lists go through SplitCompanies into the job's EfCodeList, while ParseJson
' passes JSON requests to ParseJsonFile under a progress bar. The XML parse uses state held
' outside this module, such as CurrentWorkBookID and UserProfile, and each job element must open
' before its children, since they write straight into the open job.
Imports System.IO
Imports System.Net
Imports System.Windows
Imports System.Xml
Imports Lantetix.Excel.Common
Imports Lantetix.Excel.Common.Business
Imports Lantetix.Excel.Common.Utils
Imports System.Reflection
Imports FenraLin.ModCommon
Imports log4net

Public Module ClsXml
        ''' <summary>
        ''' Logger named after the module. The catch blocks of ConvertXmlToJOB write every parse
        ''' failure to it, and a failure to close the reader is logged at warning level.
        ''' </summary>
        Private ReadOnly Log As ILog = LogManager.GetLogger("ClsXml")

        ''' <summary>
        ''' Splits a list of codes or names and appends each piece, trimmed, to CompanyList, which
        ''' the caller supplies (the current job's EfCodeList) and which keeps its earlier entries.
        ''' The split drops empty pieces, but a piece made only of spaces survives it and is added
        ''' as an empty string after Trim.
        ''' </summary>
        Private Sub SplitCompanies(ByRef CompanyList As Collection, ByVal CompString As String, Optional mySeparatorList As String = "")
                Dim vSplit() As String
                Dim ex As ClsSydatixException
                ' An empty separator list, the default, becomes pipe, tab, line feed and carriage
                ' return. A caller that wants pipes kept inside names, such as the COMPANIESNAME
                ' text, passes its own list.
                If mySeparatorList = "" Then
                        mySeparatorList = "|" & vbTab & vbLf & vbCr
                End If
                ' The count of 100000 caps the number of pieces, and once the cap is reached the
                ' last piece holds the unsplit rest of the string.
                vSplit = CompString.Split(mySeparatorList, 100000, StringSplitOptions.RemoveEmptyEntries)
                ' UBound is one less than the piece count, so the check fires exactly when the cap
                ' is hit. For example, 100000 pieces give UBound 99999 and raise
                ' NbCompaniesExceeded, while 99999 pieces give UBound 99998 and are accepted.
                ' Nothing is added to the collection when it throws.
                If UBound(vSplit) >= 99999 Then
                        ex = New ClsSydatixException(ClsSydatixException.ErrId.NbCompaniesExceeded)
                        Throw ex
                End If

                ' Pieces are added in their order in the string, and duplicates are not filtered
                ' out.
                For i As Integer = 0 To UBound(vSplit)
                        CompanyList.Add(Trim(vSplit(i)))
                Next
        End Sub

        ''' <summary>
        ''' Acts only on files whose extension, compared in upper case, is .JSON. For example,
        ''' data.Json qualifies, while data.xml is ignored without any message.
        ''' </summary>
        Public Sub ParseJson(ByRef myFile As String, Optional AbortMode As Boolean = False)
                If UCase(IO.Path.GetExtension(myFile)).Equals(".JSON") Then
                        Try
                                ' The progress bar is started with no job attached, and the
                                ' Finally block stops it even when parsing fails.
                                StartProgressBar(Nothing)
                                ParseJsonFile(myFile)
                        Catch ex As Exception
                                ' Any failure is reported through EfInternalError with code 1478
                                ' and the stack trace and is not rethrown, so ParseJson itself
                                ' returns normally to its caller.
                                EfInternalError(1478, "ERROR PARSING JSON FILE : " & ex.StackTrace, False)
                        Finally
                                StopProgressBar(Nothing)
                        End Try
                End If

        End Sub


        ''' <summary>
        ''' Parses one XML request file and runs or queues each job element in it. After a
        ''' complete parse the Return in the loop gives MyJobs, which is Nothing unless a
        ''' job element was never closed. The real output is the side effect of dispatching.
        ''' With AbortMode each job is handed to TriggerExcel with an empty file name and
        ''' not executed. A missing path, bad XML or any other non-I/O failure shows a
        ''' message box and throws ClsSydatixException. An IOException, such as a file still
        ''' held by its writer, makes the whole file be read again.
        ''' </summary>
        Public Function ConvertXmlToJOB(ByRef myFile As String, Optional AbortMode As Boolean = False) As ClsJob
                ' Job being built from the open job element. It is Nothing between job elements,
                ' and opening a second job element while it is set raises JobTooMany.
                Dim MyJobs As ClsJob = Nothing
                ' First job dispatched since the current workbook opened, or since the file began
                ' when no workbook is open. At the end of a WORKBOOK this is the job passed to
                ' TriggerExcel.
                Dim LastRowJob As ClsJob = Nothing
                ' Entries being filled for the current ROW and for the current FIELD or COLUMN.
                ' Each is reset to Nothing when its element closes, so the next entry starts
                ' blank.
                Dim rows_list_pos As QR_STRUCT
                Dim Columns_list_pos As QR_STRUCT

                Dim nodes As Integer = 0
                Dim nodeName As String = ""
                ' Depth of the open job element, and direct children of the job are recognised at
                ' NodeWorkbook + 1. WORKBOOK also sets it, and each job inside that workbook then
                ' overwrites it.
                Dim NodeWorkbook As Integer
                Dim workbookid As Integer
                ' These hold the depths of the open FIELDS/COLUMNS, ROWS and FIELD/COLUMN
                ' elements, while RowsPos holds the open ROW and ExcelReferencePos the open
                ' EXCEL_REFERENCE. A value of 0 means that scope is not open.
                Dim ColumnsNodePos, rowsNodePos, QRNodePos As Integer
                Dim reader As XmlTextReader = Nothing
                ' Set when a WORKBOOK opens and passed to ProgressBarWB when it closes in
                ' single-thread mode.
                Dim TimeStart As Date
                Dim NodeOptionPos As Integer
                Dim RowsPos As Integer
                ' Nothing in this method sets this to anything but 0, and it is the first argument
                ' of every ClsJob created below.
                Dim ColumnsPos As Integer
                Dim ExcelReferencePos As Integer
                ' Attempts left. Each IOException takes one away and any other failure sets it to
                ' 0. At 0 the retries end with a message box and an exception.
                Dim Cpt As Integer = 5
                Dim ErrorMessage As String = ""
                ' True from a WORKBOOK start tag to its end tag. It decides whether jobs get a
                ' WorkBookID, a numbered output file and workbook progress handling.
                Dim bWorkBook As Boolean = False
                ' Set only when a job runs on this thread, so the Finally block stops the progress
                ' bar only when one may have been started.
                Dim showProgress As Boolean = False
                ' Outer retry loop, one pass per attempt to read the whole file. It is left only
                ' by the Return after a complete parse or by the exception thrown when Cpt reaches
                ' 0.
                While True
                        Try
                                ' The per-attempt parse state is cleared, so a retried read starts
                                ' from the top of the file with no open scopes.
                                rows_list_pos = Nothing
                                Columns_list_pos = Nothing
                                nodes = 0
                                nodeName = ""
                                NodeWorkbook = 0
                                ColumnsNodePos = 0
                                rowsNodePos = 0
                                QRNodePos = 0
                                RowsPos = 0
                                ColumnsPos = 0
                                ExcelReferencePos = 0
                                reader = Nothing
                                ErrorMessage = ""
                                showProgress = False
                                bWorkBook = False

                                ' Create an XmlReader
                                reader = New XmlTextReader(myFile)
                                ' With no resolver, the reader does not fetch external resources
                                ' the document refers to, such as an external DTD.
                                reader.XmlResolver = Nothing
                                ' Nodes come one at a time in document order. Only Element, Text,
                                ' CDATA and EndElement nodes are handled, so comments, whitespace
                                ' and declarations pass through without changing the depth.
                                While reader.Read()
                                        Select Case reader.NodeType
                                                Case XmlNodeType.Element
                                                        ' nodes is the current element depth, raised on each
                                                        ' start tag and lowered at the end of the EndElement
                                                        ' branch. Children are matched by comparing depths,
                                                        ' e.g. a child of the job element is at NodeWorkbook
                                                        ' + 1. An empty element such as <X/> produces no
                                                        ' EndElement, so its depth is lowered again after
                                                        ' its attributes are read.
                                                        nodes += 1
                                                        ' The element name is kept because the attribute
                                                        ' loop moves the reader onto attribute nodes, and
                                                        ' Text or CDATA nodes carry no name of their own.
                                                        ' Text is therefore matched against the most
                                                        ' recently opened element.
                                                        nodeName = reader.Name
                                                        ' Read before the attributes are visited, because
                                                        ' the flag describes the element node and is still
                                                        ' needed after the reader has moved onto its
                                                        ' attributes.
                                                        Dim emptyElement As Boolean = reader.IsEmptyElement
                                                        Select Case UCase(reader.Name)
                                                                ' A WORKBOOK groups several jobs. It increments the
                                                                ' shared CurrentWorkBookID, clears LastRowJob so the
                                                                ' workbook keeps its own first job, and records the
                                                                ' start time. The depth takes one extra step here,
                                                                ' so a job directly inside the workbook sits two
                                                                ' levels below the WORKBOOK's depth, and that job
                                                                ' then sets NodeWorkbook to its own depth.
                                                                Case "WORKBOOK"
                                                                        NodeWorkbook = nodes
                                                                        nodes += 1
                                                                        bWorkBook = True
                                                                        CurrentWorkBookID += 1
                                                                        LastRowJob = Nothing
                                                                        TimeStart = Now
                                                                ' Every job element follows the same pattern. Its
                                                                ' depth becomes the scope for its direct children, a
                                                                ' job still open raises JobTooMany, and a new ClsJob
                                                                ' is created with a mode code, here QR. Inside a
                                                                ' workbook the job also takes the current
                                                                ' CurrentWorkBookID.
                                                                Case "QUICKREPORT"
                                                                        NodeWorkbook = nodes
                                                                        ' MyJobs is cleared only when a job element closes,
                                                                        ' so a job nested inside another job, or one started
                                                                        ' after an unclosed job, fails this check.
                                                                        If Not IsNothing(MyJobs) Then Throw New ClsSydatixException(ClsSydatixException.ErrId.JobTooMany)
                                                                        MyJobs = New ClsJob(ColumnsPos, "QR")
                                                                        If bWorkBook Then MyJobs.WorkBookID = CurrentWorkBookID
                                                                Case "EDITQR"
                                                                        NodeWorkbook = nodes
                                                                        If Not IsNothing(MyJobs) Then Throw New ClsSydatixException(ClsSydatixException.ErrId.JobTooMany)
                                                                        MyJobs = New ClsJob(ColumnsPos, "EDIT_QR")
                                                                        If bWorkBook Then MyJobs.WorkBookID = CurrentWorkBookID
                                                                Case "EDITTS"
                                                                        NodeWorkbook = nodes
                                                                        If Not IsNothing(MyJobs) Then Throw New ClsSydatixException(ClsSydatixException.ErrId.JobTooMany)
                                                                        MyJobs = New ClsJob(ColumnsPos, "EDIT_TS")
                                                                        If bWorkBook Then MyJobs.WorkBookID = CurrentWorkBookID
                                                                Case "TIMESERIES"
                                                                        NodeWorkbook = nodes
                                                                        If Not IsNothing(MyJobs) Then Throw New ClsSydatixException(ClsSydatixException.ErrId.JobTooMany)
                                                                        MyJobs = New ClsJob(ColumnsPos, "TS")
                                                                        If bWorkBook Then MyJobs.WorkBookID = CurrentWorkBookID
                                                                ' Several mode codes differ from their element
                                                                ' names: DOWNLOAD_TABLE gives PG, GENERATEEFCODE
                                                                ' gives GN, CODELOOKUP gives CL, COMMAND gives CD
                                                                ' and DOWNLOAD gives DL. The dispatch step tests
                                                                ' these codes, not the names.
                                                                Case "DOWNLOAD_TABLE"
                                                                        NodeWorkbook = nodes
                                                                        If Not IsNothing(MyJobs) Then Throw New ClsSydatixException(ClsSydatixException.ErrId.JobTooMany)
                                                                        MyJobs = New ClsJob(ColumnsPos, "PG")
                                                                        If bWorkBook Then MyJobs.WorkBookID = CurrentWorkBookID
                                                                Case "GENERATEEFCODE"
                                                                        NodeWorkbook = nodes
                                                                        If Not IsNothing(MyJobs) Then Throw New ClsSydatixException(ClsSydatixException.ErrId.JobTooMany)
                                                                        MyJobs = New ClsJob(ColumnsPos, "GN")
                                                                        If bWorkBook Then MyJobs.WorkBookID = CurrentWorkBookID
                                                                Case "CODELOOKUP"
                                                                        NodeWorkbook = nodes
                                                                        If Not IsNothing(MyJobs) Then Throw New ClsSydatixException(ClsSydatixException.ErrId.JobTooMany)
                                                                        MyJobs = New ClsJob(ColumnsPos, "CL")
                                                                        If bWorkBook Then MyJobs.WorkBookID = CurrentWorkBookID
                                                                Case "COMMAND"
                                                                        NodeWorkbook = nodes
                                                                        If Not IsNothing(MyJobs) Then Throw New ClsSydatixException(ClsSydatixException.ErrId.JobTooMany)
                                                                        MyJobs = New ClsJob(ColumnsPos, "CD")
                                                                        If bWorkBook Then MyJobs.WorkBookID = CurrentWorkBookID
                                                                Case "DOWNLOAD"
                                                                        NodeWorkbook = nodes
                                                                        If Not IsNothing(MyJobs) Then Throw New ClsSydatixException(ClsSydatixException.ErrId.JobTooMany)
                                                                        MyJobs = New ClsJob(ColumnsPos, "DL")
                                                                        If bWorkBook Then MyJobs.WorkBookID = CurrentWorkBookID
                                                                ' A FIELDS or COLUMNS list is recognised only as a
                                                                ' direct child of the job. It opens the column scope
                                                                ' and discards any half-filled column entry.
                                                                Case "FIELDS", "COLUMNS"
                                                                        If nodes = NodeWorkbook + 1 Then
                                                                                ColumnsNodePos = nodes
                                                                                Columns_list_pos = Nothing
                                                                        End If
                                                                ' ROWS opens the row scope under the same
                                                                ' direct-child rule.
                                                                Case "ROWS"
                                                                        If nodes = NodeWorkbook + 1 Then
                                                                                rowsNodePos = nodes
                                                                                rows_list_pos = Nothing
                                                                        End If
                                                                Case "OPTIONS"
                                                                        ' On an element node the reader's Value is empty, so
                                                                        ' Value reads in this branch do not see the
                                                                        ' element's text. OPTIONS and CALLBACK are set to an
                                                                        ' empty string here and get their real content from
                                                                        ' the Text branch that follows.
                                                                        If nodes = NodeWorkbook + 1 Then MyJobs.myOptionString = Trim(reader.Value)
                                                                Case "CALLBACK"
                                                                        If nodes = NodeWorkbook + 1 Then MyJobs.callBack = reader.Value
                                                                Case "MAXVAL"
                                                                        If nodes = NodeWorkbook + 1 Then
                                                                                Try
                                                                                        ' The empty element value fails to convert and the
                                                                                        ' error is swallowed, so NbTronc stays as it was
                                                                                        ' until the element's text is read.
                                                                                        MyJobs.NbTronc = CType(reader.Value, Integer)
                                                                                Catch ex As Exception
                                                                                        'No tronc given
                                                                                End Try
                                                                        End If
                                                                ' A FIELD or COLUMN counts only directly inside the
                                                                ' open FIELDS/COLUMNS scope. Its depth lets its
                                                                ' children, such as EFCODE, ID, PERIOD and REFRESH,
                                                                ' be matched at QRNodePos + 1.
                                                                Case "FIELD", "COLUMN"
                                                                        If nodes = ColumnsNodePos + 1 Then
                                                                                QRNodePos = nodes
                                                                        End If
                                                                ' A ROW counts only directly inside ROWS, and its
                                                                ' children are matched at RowsPos + 1.
                                                                Case "ROW"
                                                                        If nodes = rowsNodePos + 1 Then
                                                                                RowsPos = nodes
                                                                        End If
                                                                Case "SET"
                                                                        ' SET does not count toward depth. It undoes its own
                                                                        ' step here, and its end tag adds the step back
                                                                        ' before the shared decrement. For example, with
                                                                        ' FIELDS at depth 3, <SET> leaves the depth at 3, so
                                                                        ' a FIELD inside it is at 4 and still matches
                                                                        ' ColumnsNodePos + 1.
                                                                        nodes -= 1
                                                                Case "EXCEL_REFERENCE"
                                                                        ' An EXCEL_REFERENCE at any depth sets the shared
                                                                        ' user profile to Excel user. Its children, such as
                                                                        ' PATH, FILE and SHEET, are matched one level below
                                                                        ' its depth.
                                                                        UserProfile.IsExcelUser = True
                                                                        ExcelReferencePos = nodes
                                                                Case "TYPEREQUEST"
                                                                        ' TYPEREQUEST gets the empty element value here and
                                                                        ' its text afterwards.
                                                                        If nodes = ExcelReferencePos + 1 Then MyJobs.typeRequest = Trim(reader.Value)
                                                                Case "POSTTREATMENTMACRO"
                                                                Case "SYNC"
                                                                        ' SYNC, INTERACTIVEMODE, TIMEOUT and INSTRUMENTTYPE
                                                                        ' are accepted at any depth below the job element,
                                                                        ' not only as direct children. The blank check means
                                                                        ' the element node, whose value is empty, never
                                                                        ' changes the flag, so only the text does.
                                                                        If nodes > NodeWorkbook Then
                                                                                If Not String.IsNullOrWhiteSpace(reader.Value) Then
                                                                                        MyJobs.syncCommand = CBool(Trim(reader.Value))
                                                                                End If
                                                                        End If
                                                                Case "INTERACTIVEMODE"
                                                                        If nodes > NodeWorkbook Then
                                                                                If Not String.IsNullOrWhiteSpace(reader.Value) Then
                                                                                        MyJobs.interativeCommand = CBool(Trim(reader.Value))
                                                                                End If
                                                                        End If
                                                                Case "TIMEOUT"
                                                                        If nodes > NodeWorkbook Then
                                                                                Try
                                                                                        ' TryParse fails on the empty element value, so
                                                                                        ' Timeout is first reset to 0 and the text branch
                                                                                        ' then sets the number. For <TIMEOUT>30</TIMEOUT>
                                                                                        ' the result is 30, while text that is not a number
                                                                                        ' leaves it at 0.
                                                                                        If Not Integer.TryParse(reader.Value, MyJobs.Timeout) Then
                                                                                                MyJobs.Timeout = 0
                                                                                        End If
                                                                                Catch ex As Exception
                                                                                End Try
                                                                        End If
                                                                Case "INSTRUMENTTYPE"
                                                                        ' InstrumentType is set to empty here and then
                                                                        ' replaced by the element's text, if there is any.
                                                                        If nodes > NodeWorkbook Then MyJobs.InstrumentType = reader.Value

                                                        End Select

                                                        ' Loop through the attributes 
                                                        If reader.HasAttributes Then
                                                                While reader.MoveToNextAttribute()

                                                                        Select Case UCase(nodeName)
                                                                                Case "COMPANIES"
                                                                                        ' Company, currency and index attributes all feed
                                                                                        ' the same EfCodeList. Unlike the COMPANIES text,
                                                                                        ' attribute values are not HTML-decoded a second
                                                                                        ' time.
                                                                                        If nodes = NodeWorkbook + 1 Then SplitCompanies(MyJobs.EfCodeList, reader.Value)
                                                                                Case "EFCODE"
                                                                                        ' An EFCODE directly under a FIELD/COLUMN goes to
                                                                                        ' the open column, otherwise one directly under a
                                                                                        ' ROW goes to the open row. The column test is
                                                                                        ' checked first.
                                                                                        If nodes = QRNodePos + 1 Then
                                                                                                Columns_list_pos.EfCode = Trim(reader.Value)
                                                                                        ElseIf nodes = RowsPos + 1 Then
                                                                                                rows_list_pos.EfCode = Trim(reader.Value)
                                                                                        End If
                                                                                Case "CURRENCIES"
                                                                                        If nodes = NodeWorkbook + 1 Then SplitCompanies(MyJobs.EfCodeList, reader.Value)
                                                                                Case "INDICES"
                                                                                        If nodes = NodeWorkbook + 1 Then SplitCompanies(MyJobs.EfCodeList, reader.Value)
                                                                                Case "FIELDS"
                                                                                        If nodes = NodeWorkbook + 1 Then
                                                                                                ColumnsNodePos = nodes
                                                                                                Columns_list_pos = Nothing
                                                                                        End If
                                                                                Case "OPTIONS"
                                                                                        If nodes = NodeWorkbook + 1 Then MyJobs.myOptionString = Trim(reader.Value)
                                                                                ' TABLE is read only from attributes and text, never
                                                                                ' from the element node itself.
                                                                                Case "TABLE"
                                                                                        If nodes = NodeWorkbook + 1 Then MyJobs.Table = Trim(reader.Value)
                                                                                Case "CALLBACK"
                                                                                        If nodes = NodeWorkbook + 1 Then MyJobs.callBack = reader.Value
                                                                                Case "MAXVAL"
                                                                                        If nodes = NodeWorkbook + 1 Then
                                                                                                Try
                                                                                                        MyJobs.NbTronc = CType(reader.Value, Integer)
                                                                                                Catch ex As Exception
                                                                                                        'No tronc given
                                                                                                End Try
                                                                                        End If
                                                                                ' An OUTPUTFILE set here is replaced when the job
                                                                                ' closes, where the output path is rebuilt from the
                                                                                ' request file name.
                                                                                Case "OUTPUTFILE"
                                                                                        If nodes = NodeWorkbook + 1 Then MyJobs.Outputfile = reader.Value
                                                                                ' The list and decimal separators are read from
                                                                                ' children of EXCEL_REFERENCE, not from children of
                                                                                ' the job.
                                                                                Case "OUTPUTLISTSEPARATOR"
                                                                                        If nodes = ExcelReferencePos + 1 Then MyJobs.OutputListSeparator = reader.Value
                                                                                Case "OUTPUTDECIMALSEPARATOR"
                                                                                        If nodes = ExcelReferencePos + 1 Then MyJobs.OutputDecimalSeparator = reader.Value
                                                                                ' Unlike the element branch, a FIELD that carries
                                                                                ' attributes can also open a row entry when it sits
                                                                                ' directly under ROWS.
                                                                                Case "FIELD"
                                                                                        If nodes = ColumnsNodePos + 1 Then
                                                                                                QRNodePos = nodes
                                                                                        End If
                                                                                        If nodes = rowsNodePos + 1 Then
                                                                                                RowsPos = nodes
                                                                                        End If
                                                                                ' ID and FIELDID are two names for the same field
                                                                                ' identifier, and both are trimmed.
                                                                                Case "ID", "FIELDID"
                                                                                        If nodes = QRNodePos + 1 Then
                                                                                                Columns_list_pos.FieldID = Trim(reader.Value)
                                                                                        ElseIf nodes = RowsPos + 1 Then
                                                                                                rows_list_pos.FieldID = Trim(reader.Value)
                                                                                        End If
                                                                                Case "PERIOD"
                                                                                        If nodes = QRNodePos + 1 Then
                                                                                                Columns_list_pos.PeriodCode = Trim(reader.Value)
                                                                                        ElseIf nodes = RowsPos + 1 Then
                                                                                                rows_list_pos.PeriodCode = Trim(reader.Value)
                                                                                        End If
                                                                                ' REFRESH is stored as read, without trimming.
                                                                                Case "REFRESH"
                                                                                        If nodes = QRNodePos + 1 Then
                                                                                                Columns_list_pos.Refresh = reader.Value
                                                                                        ElseIf nodes = RowsPos + 1 Then
                                                                                                rows_list_pos.Refresh = reader.Value
                                                                                        End If
                                                                        End Select
                                                                End While
                                                        End If
                                                        ' For example, <EFCODE value="X"/> inside a FIELD at
                                                        ' depth 4 raises the depth to 5, and this line
                                                        ' brings it back to 4 because no end tag will. SET
                                                        ' is excluded because it has already removed its own
                                                        ' step.
                                                        If emptyElement AndAlso UCase(nodeName) <> "SET" Then nodes -= 1
                                                ' Text and CDATA are both treated as the content of
                                                ' the most recently opened element, under the same
                                                ' depth rules as the attribute branch.
                                                Case XmlNodeType.Text, XmlNodeType.CDATA
                                                        Select Case UCase(nodeName)
                                                                Case "COMPANIES"
                                                                        ' The reader has already decoded XML entities, and
                                                                        ' HtmlDecode decodes one more level. For example
                                                                        ' "&amp;amp;" in the file gives "&amp;" from the
                                                                        ' reader and "&" after HtmlDecode, and
                                                                        ' "&amp;eacute;" ends as "é".
                                                                        If nodes = NodeWorkbook + 1 Then SplitCompanies(MyJobs.EfCodeList, WebUtility.HtmlDecode(reader.Value))
                                                                ' DLFILE is stored as read, neither trimmed nor
                                                                ' decoded.
                                                                Case "DLFILE"
                                                                        If nodes = NodeWorkbook + 1 Then MyJobs.DownloadFile = reader.Value
                                                                Case "EFCODE"
                                                                        If nodes = QRNodePos + 1 Then
                                                                                Columns_list_pos.EfCode = Trim(reader.Value)
                                                                        ElseIf nodes = RowsPos + 1 Then
                                                                                rows_list_pos.EfCode = Trim(reader.Value)
                                                                        End If
                                                                ' Company names use only tab, line feed and carriage
                                                                ' return as separators, so a name such as "A|B"
                                                                ' stays whole. Like COMPANIES, the text is
                                                                ' HTML-decoded one extra level.
                                                                Case "COMPANIESNAME"
                                                                        If nodes = NodeWorkbook + 1 Then SplitCompanies(MyJobs.EfCodeList, WebUtility.HtmlDecode(reader.Value), vbTab & vbLf & vbCr)
                                                                ' Unlike the element branch, SYNC text that CBool
                                                                ' cannot convert is ignored here and leaves
                                                                ' syncCommand unchanged. Values such as "True",
                                                                ' "false" or "1" do convert.
                                                                Case "SYNC"
                                                                        If nodes > NodeWorkbook Then
                                                                                Try
                                                                                        MyJobs.syncCommand = CBool(Trim(reader.Value))
                                                                                Catch ex As Exception
                                                                                End Try
                                                                        End If

                                                                ' INTERACTIVEMODE text that is not blank is
                                                                ' converted with no error handler, so a value such
                                                                ' as "yes" raises an error that ends the parse in
                                                                ' the general handler, with no retry.
                                                                Case "INTERACTIVEMODE"
                                                                        If nodes > NodeWorkbook Then
                                                                                If Not String.IsNullOrWhiteSpace(reader.Value) Then
                                                                                        MyJobs.interativeCommand = CBool(Trim(reader.Value))
                                                                                End If
                                                                        End If
                                                                Case "WIDECOMPANYFMT"
                                                                        If nodes > NodeWorkbook Then
                                                                                Try
                                                                                        MyJobs.WideCompanyFmt = Trim(reader.Value)
                                                                                Catch ex As Exception
                                                                                End Try
                                                                        End If
                                                                Case "CURRENCIES"
                                                                        ' CURRENCIES and INDICES text is split with the
                                                                        ' default separators and, unlike COMPANIES, is not
                                                                        ' HTML-decoded.
                                                                        If nodes = NodeWorkbook + 1 Then SplitCompanies(MyJobs.EfCodeList, reader.Value)
                                                                Case "INDICES"
                                                                        If nodes = NodeWorkbook + 1 Then SplitCompanies(MyJobs.EfCodeList, reader.Value)
                                                                ' Text on a FIELDS or COLUMNS element reopens the
                                                                ' column scope and drops any pending column entry,
                                                                ' as the element branch does.
                                                                Case "FIELDS", "COLUMNS"
                                                                        If nodes = NodeWorkbook + 1 Then
                                                                                ColumnsNodePos = nodes
                                                                                Columns_list_pos = Nothing
                                                                        End If
                                                                Case "OPTIONS"
                                                                        If nodes = NodeWorkbook + 1 Then MyJobs.myOptionString = Trim(reader.Value)
                                                                Case "TABLE"
                                                                        If nodes = NodeWorkbook + 1 Then MyJobs.Table = Trim(reader.Value)
                                                                Case "CALLBACK"
                                                                        If nodes = NodeWorkbook + 1 Then MyJobs.callBack = reader.Value
                                                                Case "MAXVAL"
                                                                        ' Here MAXVAL text is converted with no handler, so
                                                                        ' a non-numeric value ends the parse in the general
                                                                        ' handler. The element and attribute branches
                                                                        ' swallow the same failure.
                                                                        If nodes = NodeWorkbook + 1 Then MyJobs.NbTronc = CType(reader.Value, Integer)
                                                                Case "OUTPUTFILE"
                                                                        If nodes = NodeWorkbook + 1 Then MyJobs.Outputfile = reader.Value
                                                                Case "OUTPUTLISTSEPARATOR"
                                                                        If nodes = ExcelReferencePos + 1 Then MyJobs.OutputListSeparator = reader.Value
                                                                Case "OUTPUTDECIMALSEPARATOR"
                                                                        If nodes = ExcelReferencePos + 1 Then MyJobs.OutputDecimalSeparator = reader.Value
                                                                Case "FIELD"
                                                                        If nodes = ColumnsNodePos + 1 Then
                                                                                QRNodePos = nodes
                                                                        End If
                                                                        If nodes = rowsNodePos + 1 Then
                                                                                RowsPos = nodes
                                                                        End If
                                                                Case "ID", "FIELDID"
                                                                        If nodes = QRNodePos + 1 Then
                                                                                Columns_list_pos.FieldID = Trim(reader.Value)
                                                                        ElseIf nodes = RowsPos + 1 Then
                                                                                rows_list_pos.FieldID = Trim(reader.Value)
                                                                        End If
                                                                ' PERIOD text is stored untrimmed, while the
                                                                ' attribute form is trimmed, so " Y1 " keeps its
                                                                ' spaces when given as text.
                                                                Case "PERIOD"
                                                                        If nodes = QRNodePos + 1 Then
                                                                                Columns_list_pos.PeriodCode = reader.Value
                                                                        ElseIf nodes = RowsPos + 1 Then
                                                                                rows_list_pos.PeriodCode = reader.Value
                                                                        End If
                                                                Case "REFRESH"
                                                                        If nodes = QRNodePos + 1 Then
                                                                                Columns_list_pos.Refresh = reader.Value
                                                                        ElseIf nodes = RowsPos + 1 Then
                                                                                rows_list_pos.Refresh = reader.Value
                                                                        End If
                                                                Case "PATH"
                                                                        ' PATH, FILE and SHEET are HTML-decoded one extra
                                                                        ' level, as COMPANIES is, while CELL is taken as
                                                                        ' read and HWND is only trimmed.
                                                                        If nodes = ExcelReferencePos + 1 Then MyJobs.Path = WebUtility.HtmlDecode(reader.Value)
                                                                Case "FILE"
                                                                        If nodes = ExcelReferencePos + 1 Then MyJobs.File = WebUtility.HtmlDecode(reader.Value)
                                                                Case "SHEET"
                                                                        If nodes = ExcelReferencePos + 1 Then MyJobs.Sheet = WebUtility.HtmlDecode(reader.Value)
                                                                Case "CELL"
                                                                        If nodes = ExcelReferencePos + 1 Then MyJobs.Cell = reader.Value
                                                                Case "HWND"
                                                                        If nodes = ExcelReferencePos + 1 Then MyJobs.hWnd = Trim(reader.Value)
                                                                ' SETTITLE is read at any depth. Only the text
                                                                ' FALSE, in any case and with spaces trimmed,
                                                                ' changes it, and any other text leaves SetTitle as
                                                                ' the job had it.
                                                                Case "SETTITLE"
                                                                        If UCase(Trim(reader.Value)) = "FALSE" Then MyJobs.SetTitle = False
                                                                Case "EXCEL_VERSION"
                                                                        ' Val reads the leading number and ignores the rest,
                                                                        ' so "16.0" gives 16 and text without leading digits
                                                                        ' gives 0 instead of an error.
                                                                        If nodes = ExcelReferencePos + 1 Then MyJobs.ExcelVersion = CInt(Val(reader.Value))
                                                                Case "COL"
                                                                        ' COL uses a strict conversion, so text that is not
                                                                        ' numeric fails and ends the parse in the general
                                                                        ' handler.
                                                                        If nodes = ExcelReferencePos + 1 Then MyJobs.Col = CType(reader.Value, Integer)
                                                                Case "DATEFORMAT"
                                                                        If nodes = ExcelReferencePos + 1 Then MyJobs.SetDateFmt(reader.Value)
                                                                Case "TYPEREQUEST"
                                                                        If nodes = ExcelReferencePos + 1 Then MyJobs.typeRequest = Trim(reader.Value)
                                                                Case "POSTTREATMENTMACRO"
                                                                        ' The post-treatment macro is taken at any depth,
                                                                        ' with no scope check.
                                                                        MyJobs.PostTreatmantXlMacro = Trim(reader.Value)

                                                                Case "TIMEOUT"
                                                                        If nodes > NodeWorkbook Then
                                                                                Try
                                                                                        ' TIMEOUT text that fails to convert is ignored,
                                                                                        ' leaving the 0 set by the element branch.
                                                                                        MyJobs.Timeout = CType(reader.Value, Integer)
                                                                                Catch ex As Exception
                                                                                End Try
                                                                        End If

                                                                Case "INSTRUMENTTYPE"
                                                                        If nodes > NodeWorkbook Then MyJobs.InstrumentType = reader.Value
                                                                Case "RUN"
                                                                        ' RUN supplies the job's command text, which the
                                                                        ' dispatch step compares with CHECKFORUPDATE.
                                                                        If nodes = NodeWorkbook + 1 Then MyJobs.Command = reader.Value

                                                        End Select
                                                ' On an end tag, nodes still holds the depth of the
                                                ' closing element. Each scope therefore closes only
                                                ' when that depth equals the one recorded at its
                                                ' start, and the depth is lowered after the Select.
                                                Case XmlNodeType.EndElement
                                                        Select Case UCase(reader.Name)
                                                                Case "FIELDS", "COLUMNS"
                                                                        ' Closing the list ends the column scope, so a later
                                                                        ' FIELD inside the job is not matched as a column.
                                                                        If nodes = ColumnsNodePos Then ColumnsNodePos = 0
                                                                Case "ROWS"
                                                                        If nodes = rowsNodePos Then rowsNodePos = 0
                                                                Case "ROW"
                                                                        If nodes = RowsPos Then
                                                                                ' Every closed ROW is added, even if none of its
                                                                                ' fields were set, and the entry is then cleared for
                                                                                ' the next row.
                                                                                MyJobs.RowsList.Add(rows_list_pos)
                                                                                rows_list_pos = Nothing
                                                                                RowsPos = 0
                                                                        End If
                                                                Case "FIELD", "COLUMN"
                                                                        If nodes = QRNodePos Then
                                                                                ' A column is added only when it has a FieldID or an
                                                                                ' EfCode. Otherwise the partial entry, such as a
                                                                                ' PERIOD, is dropped.
                                                                                If Not (String.IsNullOrWhiteSpace(Columns_list_pos.FieldID) AndAlso String.IsNullOrWhiteSpace(Columns_list_pos.EfCode)) Then
                                                                                        MyJobs.ColumnsList.Add(Columns_list_pos)
                                                                                End If
                                                                                Columns_list_pos = Nothing
                                                                                QRNodePos = 0
                                                                        End If
                                                                Case "QUICKREPORT", "TIMESERIES", "EDITQR", "EDITTS", "GENERATEEFCODE",
                                                                     "DOWNLOAD_TABLE", "COMMAND", "CODELOOKUP", "DOWNLOAD"
                                                                        ' The job scope ends here, and direct-child checks
                                                                        ' fall back to depth 1 until another job opens.
                                                                        If nodes = NodeWorkbook Then NodeWorkbook = 0
                                                                        ' The request file's base name is the text after the
                                                                        ' last backslash, up to its first dot, so
                                                                        ' C:\in\req.2.xml gives req. The name must contain a
                                                                        ' dot, because without one Left receives a length of
                                                                        ' -1, which fails and ends the parse in the general
                                                                        ' handler.
                                                                        Dim infiname As String = Mid(myFile, InStrRev(myFile, "\") + 1)
                                                                        infiname = Left(infiname, InStr(infiname, ".") - 1)
                                                                        ' Inside a workbook the output is <log
                                                                        ' folder>\<name>-<Counter>.csv, for example
                                                                        ' req-3.csv for a job whose Counter is 3. Outside a
                                                                        ' workbook it is <name>.csv. Either way this
                                                                        ' replaces any OUTPUTFILE given in the request.
                                                                        If bWorkBook Then
                                                                                MyJobs.Outputfile = AppFolder.getFolder(AppFolder.folderTags.Log) & "\" & infiname & "-" & MyJobs.Counter & ".csv"
                                                                        Else
                                                                                MyJobs.Outputfile = AppFolder.getFolder(AppFolder.folderTags.Log) & "\" & infiname & ".csv"
                                                                        End If
                                                                        ' deleteErrFile is called for every closed job
                                                                        ' before dispatch, in abort mode as well.
                                                                        MyJobs.deleteErrFile()
                                                                        ' In abort mode the job goes straight to
                                                                        ' TriggerExcel with no file name, and WB_FLush is
                                                                        ' called. Continue While then moves to the next
                                                                        ' node, skipping execution, queueing and the
                                                                        ' LastRowJob update.
                                                                        If AbortMode Then
                                                                                TriggerExcel(MyJobs, "")
                                                                                MyJobs = Nothing
                                                                                WB_FLush()
                                                                                Continue While
                                                                        End If

                                                                        ' The workbook progress bar is opened by the job
                                                                        ' whose Counter is 1, and only inside a workbook.
                                                                        If MyJobs.Counter = 1 And bWorkBook Then ProgressBarWB(True, Nothing, MyJobs)
                                                                        ' Not (Mode <> "QR" AndAlso Mode <> "TS") is true
                                                                        ' for QR and TS. In multi-thread mode QR, TS and GN
                                                                        ' jobs are queued, and every other mode, for example
                                                                        ' EDIT_QR or DL, runs here on the calling thread.
                                                                        ' Without multi-thread mode every job runs here.
                                                                        If UserProfile.MultiThread AndAlso (Not (MyJobs.Mode <> "QR" AndAlso MyJobs.Mode <> "TS") OrElse MyJobs.Mode = "GN") Then
                                                                                ' Inside a workbook, WB_Increment is called with the
                                                                                ' job's WorkBookID before the job is queued.
                                                                                If bWorkBook Then WB_Increment(MyJobs.WorkBookID)
                                                                                JobsQueue.Enqueue(MyJobs)
                                                                        Else
                                                                                ' Marks that a progress bar may be running, so the
                                                                                ' Finally block stops it whether JobExecute returns
                                                                                ' or throws.
                                                                                showProgress = True
                                                                                ' A CHECKFORUPDATE command, compared without regard
                                                                                ' to case, runs without a progress bar.
                                                                                If Not MyJobs.Command.EqualsIgnoreCase("CHECKFORUPDATE") Then
                                                                                        StartProgressBar(MyJobs)
                                                                                End If
                                                                                ' JobExecute runs before the parse moves on to the
                                                                                ' next node.
                                                                                JobExecute(MyJobs)
                                                                        End If


                                                                        ' Keeps the first job dispatched since the file or
                                                                        ' the current workbook began. Later jobs do not
                                                                        ' replace it.
                                                                        If IsNothing(LastRowJob) Then LastRowJob = MyJobs
                                                                        ' Clearing MyJobs lets the next job element in the
                                                                        ' file open without raising JobTooMany.
                                                                        MyJobs = Nothing
                                                                Case "WORKBOOK"
                                                                        ' In multi-thread mode the workbook progress bar and
                                                                        ' the final Excel trigger are not handled here. In
                                                                        ' single-thread mode Excel is triggered only when a
                                                                        ' job of this workbook was dispatched.
                                                                        If Not (UserProfile.MultiThread) Then
                                                                                ProgressBarWB(False, TimeStart, Nothing)
                                                                                If Not IsNothing(LastRowJob) Then TriggerExcel(LastRowJob, LastRowJob.File)
                                                                        End If

                                                                        ' Jobs after the workbook's end tag get no
                                                                        ' WorkBookID and a plain <name>.csv output.
                                                                        bWorkBook = False
                                                                Case "SET"
                                                                        ' Adds back the step SET removed at its start, so
                                                                        ' the shared decrement below leaves the depth at the
                                                                        ' parent's level.
                                                                        nodes += 1
                                                                Case "EXCEL_REFERENCE"
                                                                        ' Leaving EXCEL_REFERENCE closes its scope, so its
                                                                        ' children are no longer matched.
                                                                        ExcelReferencePos = 0
                                                        End Select
                                                        nodes -= 1
                                        End Select
                                End While
                                ' Closes the reader after a complete read. The Finally block
                                ' closes it again and tolerates that.
                                reader.Close()

                                ' The Finally block runs before this value reaches the caller, so
                                ' a progress bar started by a job run on this thread is stopped
                                ' first.
                                Return MyJobs

                        Catch ex As System.IO.DirectoryNotFoundException
                                ' A missing directory, drive or file cannot be cured by waiting,
                                ' so these handlers set Cpt to 0 and skip retries. They must stay
                                ' ahead of the IOException handler, from which these exceptions
                                ' derive, or they would be retried.
                                Log.Error("ParseSydatixQuery", ex)
                                ErrorMessage = ex.Message
                                Cpt = 0
                        Catch ex As System.IO.DriveNotFoundException
                                Log.Error("ParseSydatixQuery", ex)
                                ErrorMessage = ex.Message
                                Cpt = 0
                        Catch ex As System.IO.FileNotFoundException
                                Log.Error("ParseSydatixQuery", ex)
                                ErrorMessage = ex.Message
                                Cpt = 0
                        Catch ex As System.IO.IOException
                                ' Any other I/O error, such as a file still held by its
                                ' writer, counts Cpt down, so the file is read again after
                                ' the pause below until five reads have failed.
                                Log.Error("ParseSydatixQuery", ex)
                                ' Cpt starts at 5, so each of the first four failed reads is
                                ' followed by a 100 ms pause, and the fifth brings Cpt to 0. A
                                ' file held by its writer is therefore retried for about 400 ms
                                ' plus read time before the parse gives up.
                                Cpt -= 1
                                ErrorMessage = ex.Message
                        Catch ex As System.Xml.XmlException
                                Log.Error("ParseSydatixQuery", ex)
                                ' XML syntax errors get an INVALID XML prefix on a new line, which
                                ' appears in both the message box text and the exception message.
                                ErrorMessage = vbCrLf & "INVALID XML : " & ex.Message
                                Cpt = 0
                        Catch ex As Exception
                                ' Any other failure, such as a failed conversion or JobTooMany, is
                                ' final and gets no retry.
                                Log.Error("ParseSydatixQuery", ex)
                                Cpt = 0
                                ErrorMessage = ex.Message
                        Finally

                                ' Runs on success, before a retry and on a final failure alike.
                                If showProgress Then StopProgressBar(Nothing)
                                ' Closing is wrapped so that a failure here is only logged and
                                ' cannot replace the exception being handled.
                                Try
                                        reader.Close()
                                Catch ex As Exception
                                        Log.Warn("reader.Close()", ex)
                                End Try
                        End Try

                        ' After the last attempt the user sees a message box with the error text,
                        ' and the caller gets an exception that names the file.
                        If Cpt = 0 Then
                                FormMain.InvoqueIfMessageBox("Lantetix Engine : Invalid XML Job" & ErrorMessage, MessageBoxButton.OK, "https://helpcenter.example/excel-add-in/latest/", Nothing, False)
                                Throw New ClsSydatixException(ErrorMessage & "[" & myFile & "]  ")
                        End If
                        ' Short pause before the next read of the file, giving its writer time to
                        ' release it.
                        Sleep(100)
                End While

                Return LastRowJob
        End Function

End Module
