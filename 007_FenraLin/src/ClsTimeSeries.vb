Imports System.Text
Imports System.Threading
Imports log4net

''' <summary>
''' Final states of a TSQuotes series (JSON quotes from the server). Both count as a finished task
''' in ClsOneTS.Status.
''' </summary>
Public Enum StatusEnum
    OK = 1
    NoRequestDone = 2
End Enum

''' <summary>
''' Final states of a clsOneTsJaltarel series (table answer of sembis?cmd=timeseries).
''' </summary>
Public Enum EStatus
    DataFetched = 1
    NoData = 2
End Enum

''' <summary>
''' Kind of code sent to the server: the type parameter of the timeseries query (C, I, S or R).
''' estNotUsed and eSyntheticCurve send no query; estBasket tables carry a header row.
''' </summary>
Public Enum EserieType
    estNotUsed = 0
    esGlobalTicker = 1
    esIndex = 2
    esSecurityID = 3
    estRates = 4
    estBasket = 5
    eSyntheticCurve = 6
End Enum

''' <summary>
''' The time-series job: the options of the request (TSOptions), one ClsOneTS per code (ColOneTS),
''' the fetch of every series and the answer file for the spreadsheet. Codes of the terminal
''' (Lantetix and GALSATO codes) are LantetixTS series handled by ClsManageLantetixTS; every other
''' code is a server series (TSQuotes for daily quotes, clsOneTsJaltarel otherwise).
''' </summary>
Public Class ClsTimeSeries

    Private Shared ReadOnly Log As ILog = LogManager.GetLogger("ClsTimeSeries")

    Public MyJob As ClsJob
    Public TSOptions As ClsTSOPtion
    ''' <summary>
    ''' The series, in the order of the codes (1-based Collection).
    ''' </summary>
    Public ColOneTS As Collection
    ''' <summary>
    ''' Columns of a server table written by clsOneTsJaltarel.WriteVerticalTs; Nothing writes them
    ''' all.
    ''' </summary>
    Public ColumnIndex() As Integer
    ''' <summary>
    ''' Series still running. ClsOneTS.Status decrements it when a series reaches a final state and
    ''' calls SetSignal once it drops below 1.
    ''' </summary>
    Public NumberOftasks As Integer

    Private EfCodes As Collection
    Private ReadOnly TasksDone As New ManualResetEvent(False)

    ''' <summary>
    ''' Pause between two checks of the terminal series when no signal comes.
    ''' </summary>
    Private Const WAIT_STEP_MS As Integer = 200
    ''' <summary>
    ''' The terminal loop stamps every pass (about 100 ms); this long without a stamp means it ended.
    ''' </summary>
    Private Const MAIN_LOOP_SILENCE_SECONDS As Integer = 60

    Public Sub New(ByVal job As ClsJob)
        MyJob = job
        TSOptions = New ClsTSOPtion
        ColOneTS = New Collection
        EfCodes = New Collection
    End Sub

#Region "Request"

    Public Sub SetOption(ByVal optionString As String)
        TSOptions.SetGeneralOption(optionString)
    End Sub

    ''' <summary>
    ''' Keeps the codes of the request. Blank entries are kept, so the columns of the answer stay
    ''' in the order of the spreadsheet's list; they give empty series.
    ''' </summary>
    Public Sub SetEfCode(ByVal codes As Collection)
        EfCodes = New Collection
        If IsNothing(codes) Then Return
        For Each code As Object In codes
            EfCodes.Add(Trim(CStr(code)))
        Next
    End Sub

    ''' <summary>
    ''' First date asked of the data sources: the start of the period, less the back-padding days,
    ''' so that the first dates of the period can take the last earlier value.
    ''' </summary>
    Public Function GetResquestStartDate() As Date
        Dim minDate As Date = TSOptions.QuotesMinDate
        If minDate <= Date.MinValue.AddDays(TSOptions.MaxDaysBackPadding) Then Return minDate
        Return minDate.AddDays(-TSOptions.MaxDaysBackPadding)
    End Function

    Public Sub SetSignal()
        TasksDone.Set()
    End Sub

#End Region

#Region "Data"

    ''' <summary>
    ''' Builds one series per code and fetches them all: terminal series go to the queue of
    ''' ClsManageLantetixTS, server series run on MaxTsThread worker threads (one outside connection
    ''' mode 4). It returns once every series is finished, after loading the exchange rates that the
    ''' terminal series need and the column titles of each series.
    ''' </summary>
    Public Sub GetData()
        ColOneTS = New Collection
        TasksDone.Reset()
        ' Set before the series exist: an invalid code already counts as finished when its Code is
        ' set.
        NumberOftasks = EfCodes.Count
        If NumberOftasks < 1 Then SetSignal()

        Dim serverSeries As New List(Of ClsOneTS)
        Dim terminalSeries As New List(Of LantetixTS)
        For Each code As String In EfCodes
            Dim oneTs As ClsOneTS = CreateOneTS(code)
            ColOneTS.Add(oneTs)
            Dim terminalTs As LantetixTS = TryCast(oneTs, LantetixTS)
            If IsNothing(terminalTs) Then
                serverSeries.Add(oneTs)
            ElseIf IsFinished(terminalTs) Then
                ' An invalid instrument code is never queued, so its key is released at once.
                ReleaseTerminalKey(terminalTs)
            Else
                terminalSeries.Add(terminalTs)
            End If
        Next

        For Each terminalTs As LantetixTS In terminalSeries
            Dim queued As LantetixTS = terminalTs
            ClsManageLantetixTS.Instance.setLantetixWaintingQueries(queued)
        Next
        FetchServerSeries(serverSeries)
        WaitTerminalSeries(terminalSeries)
        LoadTerminalCurrencies(terminalSeries)

        For Each oneTs As ClsOneTS In ColOneTS
            oneTs.setHeaderFieldsAndFormatData()
        Next
    End Sub

    Private Function CreateOneTS(ByVal code As String) As ClsOneTS
        Dim instrumentType As Integer = ModCompany.SerieType_Undef
        If Not String.IsNullOrEmpty(code) Then instrumentType = ModCompany.GetIntrumentType(code)

        Dim oneTs As ClsOneTS
        If instrumentType = ModCompany.SerieType_Lantetix Then
            oneTs = New LantetixTS(Me)
        Else
            oneTs = clsOneTsJaltarel.GetTSInstance(TSOptions.DataType, Me)
            oneTs.SerieType = GetSerieType(code, instrumentType)
        End If
        oneTs.Code = code
        Return oneTs
    End Function

    ''' <summary>
    ''' Companies are sent as global tickers, market and sector indexes as indexes, currencies as
    ''' rates, and any other code as a security id for the server to resolve. A blank code sends
    ''' nothing.
    ''' </summary>
    Private Shared Function GetSerieType(ByVal code As String, ByVal instrumentType As Integer) As EserieType
        If String.IsNullOrEmpty(code) Then Return EserieType.estNotUsed
        Select Case instrumentType
            Case ModCompany.SerieType_Company
                Return EserieType.esGlobalTicker
            Case ModCompany.SerieType_MarketIndex, ModCompany.SerieType_SectorIndex
                Return EserieType.esIndex
            Case ModCompany.SerieType_Currency
                Return EserieType.estRates
            Case Else
                Return EserieType.esSecurityID
        End Select
    End Function

    ''' <summary>
    ''' The values 1 to 4 of ClsOneTS.Status are the final states.
    ''' </summary>
    Private Shared Function IsFinished(ByVal oneTs As ClsOneTS) As Boolean
        Return oneTs.Status >= 1 AndAlso oneTs.Status <= 4
    End Function

    Private Shared Sub ReleaseTerminalKey(ByVal terminalTs As LantetixTS)
        SyncLock ClsManageLantetixTS.LantetixOpenQueriesID
            If ClsManageLantetixTS.LantetixOpenQueriesID.Contains(terminalTs.userID.ToString()) Then
                ClsManageLantetixTS.LantetixOpenQueriesID.Remove(terminalTs.userID.ToString())
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Each worker takes the next series until none is left; a failed fetch marks its series as a
    ''' communication error.
    ''' </summary>
    Private Sub FetchServerSeries(ByVal series As List(Of ClsOneTS))
        If series.Count = 0 Then Return
        Dim pending As New Concurrent.ConcurrentQueue(Of ClsOneTS)(series)
        Dim nbWorkers As Integer = Math.Min(Math.Max(ModInit.UserProfile.MaxTsThread, 1), series.Count)
        Dim workers As New List(Of Thread)
        For i As Integer = 1 To nbWorkers
            Dim worker As New Thread(Sub()
                                         Dim oneTs As ClsOneTS = Nothing
                                         While pending.TryDequeue(oneTs)
                                             Try
                                                 oneTs.GetServerData()
                                             Catch ex As Exception
                                                 Log.Error("GetServerData: " & oneTs.Code, ex)
                                                 oneTs.IsDataComError = True
                                             End Try
                                         End While
                                     End Sub)
            ' The server may be reached through Internet Explorer automation, which needs STA.
            worker.SetApartmentState(ApartmentState.STA)
            worker.IsBackground = True
            worker.Start()
            workers.Add(worker)
        Next
        For Each worker As Thread In workers
            worker.Join()
        Next
    End Sub

    ''' <summary>
    ''' A terminal series is finished once the manager has released its key, which it does on
    ''' success, on error and on time-out. SetSignal wakes the wait as soon as the last task ends.
    ''' The wait stops if the manager's loop no longer runs, since nothing would release the keys.
    ''' </summary>
    Private Sub WaitTerminalSeries(ByVal series As List(Of LantetixTS))
        Do While series.Any(Function(terminalTs) IsTerminalKeyOpen(terminalTs))
            TasksDone.WaitOne(WAIT_STEP_MS)
            If DateDiff(DateInterval.Second, ClsManageLantetixTS.Instance.getMainLoopTimer(), Now) > MAIN_LOOP_SILENCE_SECONDS Then
                Log.Error("The terminal loop has stopped: the time series is written with the data received so far.")
                Exit Do
            End If
        Loop
    End Sub

    Private Shared Function IsTerminalKeyOpen(ByVal terminalTs As LantetixTS) As Boolean
        SyncLock ClsManageLantetixTS.LantetixOpenQueriesID
            Return ClsManageLantetixTS.LantetixOpenQueriesID.Contains(terminalTs.userID.ToString())
        End SyncLock
    End Function

    ''' <summary>
    ''' The server converts its own series (the cur parameter), while terminal prices are converted
    ''' here through ClsCurrency, whose rates must be loaded from the first date of each series.
    ''' </summary>
    Private Sub LoadTerminalCurrencies(ByVal series As List(Of LantetixTS))
        If "LOCAL".Equals(TSOptions.CurrencyToDisplay) OrElse "LOCINF".Equals(TSOptions.CurrencyToDisplay) Then Return
        For Each terminalTs As LantetixTS In series
            If Not terminalTs.HasData Then Continue For
            Try
                Dim fromDate As Date = terminalTs.GetFirtResultDate()
                Dim sourceCurrency As String = terminalTs.OriginalTSCurrency
                Dim targetCurrency As String = TSOptions.CurrencyToDisplay
                ClsCurrency.LoadCurrency(sourceCurrency, fromDate)
                ClsCurrency.LoadCurrency(targetCurrency, fromDate)
            Catch ex As Exception
                Log.Error("LoadTerminalCurrencies: " & terminalTs.Code, ex)
            End Try
        Next
    End Sub

#End Region

#Region "Fields"

    ''' <summary>
    ''' One column of a series: its title, its spreadsheet format code (see the add-in's
    ''' HandlerBase.GetFormat), its type for clsOneTsJaltarel.formatAndAdjustColumns, and whether it
    ''' is an amount in the series' currency.
    ''' </summary>
    Private Class TSField
        Public ReadOnly Title As String
        Public ReadOnly Format As String
        Public ReadOnly ColumnType As String
        Public ReadOnly IsAmount As Boolean

        Public Sub New(title As String, format As String, columnType As String, isAmount As Boolean)
            Me.Title = title
            Me.Format = format
            Me.ColumnType = columnType
            Me.IsAmount = isAmount
        End Sub
    End Class

    Private Shared Function Amount(ByVal title As String, Optional ByVal format As String = "F2") As TSField
        Return New TSField(title, format, "NC", True)
    End Function

    Private Shared Function Number(ByVal title As String, Optional ByVal format As String = "") As TSField
        Return New TSField(title, format, "N", False)
    End Function

    ''' <summary>
    ''' Columns that the server sends after the named ones, numbered after their model.
    ''' </summary>
    Private Shared Function Numbered(ByVal title As String, ByVal count As Integer) As IEnumerable(Of TSField)
        Return Enumerable.Range(1, count).Select(Function(i) Number(title & " " & i))
    End Function

    ''' <summary>
    ''' Sets the titles and formats of a series for the chosen layout. Vertical rows are the date,
    ''' the fields, then the currency column (or lastField in its place); horizontal cells are the
    ''' fields alone, titled after the series. A server table is then typed and converted once.
    ''' </summary>
    Private Sub SetFields(ByVal oneTs As ClsOneTS, ByVal fields As IEnumerable(Of TSField), ByVal hasCurrency As Boolean,
                          Optional ByVal verticalOnly As IEnumerable(Of TSField) = Nothing, Optional ByVal lastField As TSField = Nothing)
        Dim vertical As New List(Of TSField)
        vertical.Add(New TSField("Date", GetDateFormatCode(), "D", False))
        vertical.AddRange(fields)
        If Not IsNothing(verticalOnly) Then vertical.AddRange(verticalOnly)
        If Not IsNothing(lastField) Then
            vertical.Add(lastField)
        ElseIf hasCurrency Then
            vertical.Add(New TSField("Currency", "", "SC", False))
        End If

        If TSOptions.QuotesMultiTable = 2 Then
            oneTs.TSmy1Title = vertical.Select(Function(f) f.Title).ToArray()
            oneTs.TSmy1Format = vertical.Select(Function(f) f.Format).ToArray()
        Else
            Dim currency As String = oneTs.GetOutputCurrency()
            Dim header As String = oneTs.GetHeader(currency)
            Dim fieldList As List(Of TSField) = fields.ToList()
            oneTs.TSmy1Title = fieldList.Select(Function(f) GetHorizontalTitle(header, f, fieldList.Count, currency)).ToArray()
            oneTs.TSmy1Format = fieldList.Select(Function(f) f.Format).ToArray()
        End If

        Dim serverTs As clsOneTsJaltarel = TryCast(oneTs, clsOneTsJaltarel)
        If Not IsNothing(serverTs) AndAlso Not serverTs.formatAndAdjustColumnsDone AndAlso Not IsNothing(serverTs.DataTable) Then
            Dim columnTypes() As String = vertical.Select(Function(f) f.ColumnType).ToArray()
            serverTs.formatAndAdjustColumns(columnTypes)
        End If
    End Sub

    ''' <summary>
    ''' A single cell is titled with the series header, several with the header and the field.
    ''' Amounts name their currency, except for a currency code, whose header already reads
    ''' "EUR/USD".
    ''' </summary>
    Private Shared Function GetHorizontalTitle(ByVal header As String, ByVal field As TSField, ByVal nbFields As Integer, ByVal currency As String) As String
        Dim title As String = If(nbFields = 1, header, header & " " & field.Title)
        If field.IsAmount AndAlso Not String.IsNullOrWhiteSpace(currency) AndAlso Not header.Contains("/") Then
            title &= " (" & currency & ")"
        End If
        Return title
    End Function

    ''' <summary>
    ''' Spreadsheet dates (XL1900) are numbers and get the date format; ISO and system dates are
    ''' written as text.
    ''' </summary>
    Private Function GetDateFormatCode() As String
        If IsNothing(MyJob) Then Return ""
        Return If(TypeOf MyJob.ConvertDate(Date.Today) Is Long, "D", "")
    End Function

    Public Sub loadQSAFields(ByVal oneTs As ClsOneTS)
        SetFields(oneTs, {Amount("Close Price")}, True)
    End Sub

    Public Sub loadQFAFields(ByVal oneTs As ClsOneTS)
        SetFields(oneTs, {Amount("Open Price"), Amount("High Price"), Amount("Low Price"), Amount("Close Price"), Number("Volume", "L")}, True)
    End Sub

    ''' <summary>
    ''' Vertical rows add the adjustment factor, and the exchange rate takes the place of the
    ''' currency when another currency is displayed (see LantetixTS.GetQuotesDataLine).
    ''' </summary>
    Public Sub loadQSNAFields(ByVal oneTs As ClsOneTS)
        Dim lastField As TSField = Nothing
        If Not "LOCAL".Equals(TSOptions.CurrencyToDisplay) Then
            lastField = New TSField("Currency Rate (" & oneTs.GetConversionCurrencyLabel() & ")", "F4", "R", False)
        End If
        SetFields(oneTs, {Amount("Close Price")}, True, {Number("Adjustment Factor", "F4")}, lastField)
    End Sub

    Public Sub loadMSNAFields(ByVal oneTs As ClsOneTS)
        SetFields(oneTs, {Amount("Market Capitalisation", "L")}, True, Numbered("Market Capitalisation", 2))
    End Sub

    Public Sub loadETBFields(ByVal oneTs As ClsOneTS)
        SetFields(oneTs, Numbered("ETB Score", 7), False)
    End Sub

    Public Sub loadDSA_DSAFields(ByVal oneTs As ClsOneTS)
        SetFields(oneTs, {Amount("Dividend", "F4")}, True)
    End Sub

    ''' <summary>
    ''' Same columns as LantetixTS.GetDividendDataLine: the raw dividend, its adjustment factor and,
    ''' for another display currency, the rate.
    ''' </summary>
    Public Sub loadDSA_DSNAFields(ByVal oneTs As ClsOneTS)
        Dim rateField As New List(Of TSField) From {Number("Adjustment Factor", "F4")}
        If Not "LOCAL".Equals(TSOptions.CurrencyToDisplay) Then
            rateField.Add(New TSField("Currency Rate (" & oneTs.GetConversionCurrencyLabel() & ")", "F4", "R", False))
        End If
        SetFields(oneTs, {Amount("Dividend", "F4")}, True, rateField)
    End Sub

    Public Sub loadDFAFields(ByVal oneTs As ClsOneTS)
        SetFields(oneTs, {Amount("Dividend", "F4")}, True, Numbered("Dividend", 5))
    End Sub

    Public Sub loadESAFields(ByVal oneTs As ClsOneTS)
        SetFields(oneTs, Numbered("Estimate", 6), True)
    End Sub

    Public Sub loadEFAFields(ByVal oneTs As ClsOneTS)
        SetFields(oneTs, Numbered("Estimate", 26), True)
    End Sub

    Public Sub loadREFAFields(ByVal oneTs As ClsOneTS)
        loadEFAFields(oneTs)
    End Sub

    Public Sub loadTSAFields(ByVal oneTs As ClsOneTS)
        SetFields(oneTs, {Amount("Target Price")}, True)
    End Sub

    Public Sub loadTFAFields(ByVal oneTs As ClsOneTS)
        SetFields(oneTs, {Amount("Target Price")}, True, Numbered("Target Price", 6))
    End Sub

    ''' <summary>
    ''' Same cells as LantetixTS.WriteVerticalIntraday and LantetixTS.IntradayPoint.
    ''' </summary>
    Public Sub LoadIntradayFields(ByVal oneTs As ClsOneTS)
        SetFields(oneTs, {Amount("Open"), Amount("High"), Amount("Low"), Amount("Last"), Number("Volume", "L"), Amount("Turnover", "L")}, True)
        If TSOptions.QuotesMultiTable = 2 Then oneTs.TSmy1Format(0) = ""
    End Sub

#End Region

#Region "Output"

    Private ReadOnly Property Divider As String
        Get
            Return MyJob.OutputListSeparator
        End Get
    End Property

    ''' <summary>
    ''' Writes the answer file of the job, which the add-in's HandlerTS reads: the header line, the
    ''' format codes, the options (as the report's comment, "#$" for a line break), the title with
    ''' the series names, the codes, the column titles, then the data. Vertical tables take the
    ''' rows of each series in turn; horizontal tables one row per date of the frequency.
    ''' </summary>
    Public Function OutputWrite() As Boolean
        If IsNothing(MyJob) Then Return False
        Dim separator As String = setSeparator(MyJob.File, MyJob.Sheet)
        If MyJob.Outputfile = "" OrElse IsNothing(separator) Then Return False

        Try
            Dim isVertical As Boolean = TSOptions.QuotesMultiTable = 2
            Dim series As List(Of ClsOneTS) = ColOneTS.Cast(Of ClsOneTS)().ToList()
            Dim sb As New StringBuilder()

            sb.Append(addElement(separator, New List(Of String) From {
                      "type", "TS", "path", MyJob.Path, "file", MyJob.File, "sheet", MyJob.Sheet, "cell", MyJob.Cell,
                      "typeRequest", MyJob.typeRequest, "display", CStr(TSOptions.TsDisplay),
                      "SETTILE", If(TSOptions.QuotesGenHeader, "YES", "NO")}))
            If MyJob.newReport Then sb.Append("newReport" & separator & "TRUE" & separator)
            sb.Append(vbCrLf)

            Dim titles As New List(Of String)
            Dim formats As New List(Of String)
            Dim codes As New List(Of String) From {""}
            If isVertical Then
                titles.Add(GetLabelTitle())
                formats.Add("")
                Dim model As ClsOneTS = series.FirstOrDefault(Function(oneTs) Not IsNothing(oneTs.TSmy1Title))
                If Not IsNothing(model) Then
                    titles.AddRange(model.TSmy1Title)
                    formats.AddRange(model.TSmy1Format)
                End If
                codes.AddRange(series.Select(Function(oneTs) oneTs.Code))
            Else
                titles.Add("Date")
                formats.Add(If(TSOptions.DataType = DataTypeEnum.QuotesIntraday, "", GetDateFormatCode()))
                For Each oneTs As ClsOneTS In series
                    Dim nbCells As Integer = GetCellCount(oneTs)
                    titles.AddRange(If(oneTs.TSmy1Title, Enumerable.Repeat(oneTs.GetHeader(), nbCells).ToArray()))
                    formats.AddRange(If(oneTs.TSmy1Format, Enumerable.Repeat("", nbCells).ToArray()))
                    codes.Add(oneTs.Code)
                    codes.AddRange(Enumerable.Repeat("", nbCells - 1))
                Next
            End If

            sb.Append(String.Join(Divider, formats) & vbCrLf)
            sb.Append(TSOptions.GetOptionString().Replace(vbCrLf, "#$") & vbCrLf)
            sb.Append(GetReportTitle() & Divider &
                      String.Join(Divider, series.Select(Function(oneTs) If(String.IsNullOrWhiteSpace(oneTs.TSName), oneTs.Code, oneTs.TSName))) & vbCrLf)
            sb.Append(String.Join(Divider, codes) & vbCrLf)
            sb.Append(String.Join(Divider, titles) & vbCrLf)
            My.Computer.FileSystem.WriteAllText(MyJob.Outputfile, sb.ToString(), False)

            If isVertical Then
                For Each oneTs As ClsOneTS In series
                    oneTs.WriteVerticalTs(MyJob.Outputfile)
                Next
            ElseIf TSOptions.DataType = DataTypeEnum.QuotesIntraday Then
                WriteHorizontalIntraday(series)
            Else
                WriteHorizontal(series)
            End If

            TriggerExcel(MyJob, "")
            Log.Info("CSV File generated [" & MyJob.Outputfile & "] " & vbCrLf & vbTab & series.Count & " series")
            Return True
        Catch ex As ClsSydatixException
            Log.Error("OutputWrite [ClsSydatixException]", ex)
            Throw
        Catch ex As Exception
            Log.Error("OutputWrite", ex)
            Throw New ClsSydatixException("cannot write in file [" & MyJob.Outputfile & "].")
        End Try
    End Function

    ''' <summary>
    ''' The first column of vertical rows holds the series header, as chosen by TsDisplayName.
    ''' </summary>
    Private Function GetLabelTitle() As String
        If [Enum].IsDefined(GetType(TableLabel), TSOptions.TsDisplayName) Then
            Return GetEnumDescription(CType(TSOptions.TsDisplayName, TableLabel))
        End If
        Return GetEnumDescription(TableLabel.Code)
    End Function

    ''' <summary>
    ''' For example "Basic Quotes data Adjusted - Daily - 01/02/2024 to 31/01/2025".
    ''' </summary>
    Private Function GetReportTitle() As String
        Dim description As String = TSOptions.GetStringDataType()
        description = Trim(Mid(description, InStr(description, ">") + 1)).Replace(vbCrLf, "")
        Return description & " - " & GetEnumDescription(TSOptions.Frequency) & " - " &
               FormatDateTime(TSOptions.QuotesMinDate, DateFormat.ShortDate) & " to " & FormatDateTime(TSOptions.MaxDate, DateFormat.ShortDate)
    End Function

    Private Shared Function GetCellCount(ByVal oneTs As ClsOneTS) As Integer
        If IsNothing(oneTs.TSmy1Title) OrElse oneTs.TSmy1Title.Length = 0 Then Return 1
        Return oneTs.TSmy1Title.Length
    End Function

    Private Function GetEmptyCells(ByVal oneTs As ClsOneTS) As String
        Return String.Join(Divider, Enumerable.Repeat(TSOptions.DefaultValue, GetCellCount(oneTs)))
    End Function

    ''' <summary>
    ''' The dates of the frequency over the period, from the first date that any series holds, in
    ''' the order of QuotesSortAscending. Without any data there is no row.
    ''' </summary>
    Private Function GetHorizontalDates(ByVal series As List(Of ClsOneTS)) As List(Of Date)
        Dim firstDate As Date = Date.MaxValue
        For Each oneTs As ClsOneTS In series
            Try
                Dim seriesDate As Date = oneTs.GetFirtResultDate()
                If seriesDate > Date.MinValue AndAlso seriesDate < firstDate Then firstDate = seriesDate
            Catch ex As Exception
                ' A series without data has no first date.
            End Try
        Next

        Dim dates As List(Of Date) = New FrequencyFilter(TSOptions).GetReferenceListOfDates()
        dates = dates.Where(Function(d) d >= firstDate.Date).ToList()
        If Not TSOptions.QuotesSortAscending Then dates.Reverse()
        Return dates
    End Function

    Private Sub WriteHorizontal(ByVal series As List(Of ClsOneTS))
        Dim sb As New StringBuilder()
        For Each dt As Date In GetHorizontalDates(series)
            sb.Append(MyJob.ConvertDate(dt))
            For Each oneTs As ClsOneTS In series
                Dim cells As String
                Try
                    cells = oneTs.GetHorizontalLine(dt, oneTs.Code)
                Catch ex As Exception
                    Log.Warn("GetHorizontalLine: " & oneTs.Code, ex)
                    cells = GetEmptyCells(oneTs)
                End Try
                sb.Append(Divider & cells)
            Next
            sb.Append(vbCrLf)
            ' Flushed in chunks, as the series' own writers do.
            If sb.Length > 3900 Then
                My.Computer.FileSystem.WriteAllText(MyJob.Outputfile, sb.ToString(), True)
                sb = New StringBuilder()
            End If
        Next
        My.Computer.FileSystem.WriteAllText(MyJob.Outputfile, sb.ToString(), True)
    End Sub

    ''' <summary>
    ''' One row per time stamp of the terminal series; each series gives its IntradayPoint at that
    ''' stamp, or default cells.
    ''' </summary>
    Private Sub WriteHorizontalIntraday(ByVal series As List(Of ClsOneTS))
        Dim terminalSeries As List(Of LantetixTS) = series.OfType(Of LantetixTS)().Where(Function(t) Not IsNothing(t.IntradayItems)).ToList()
        Dim stamps As List(Of Date) = terminalSeries.SelectMany(Function(t) t.IntradayItems.Select(Function(p) p.Date)).Distinct().OrderBy(Function(d) d).ToList()
        If Not TSOptions.QuotesSortAscending Then stamps.Reverse()

        Dim sb As New StringBuilder()
        For Each stamp As Date In stamps
            sb.Append(stamp)
            For Each oneTs As ClsOneTS In series
                Dim terminalTs As LantetixTS = TryCast(oneTs, LantetixTS)
                Dim idx As Integer = -1
                If Not IsNothing(terminalTs) AndAlso Not IsNothing(terminalTs.IntradayItems) Then
                    idx = terminalTs.IntradayItems.FindIndex(Function(p) p.Date = stamp)
                End If
                If idx < 0 Then
                    sb.Append(Divider & GetEmptyCells(oneTs))
                Else
                    sb.Append(Divider & GetPointCells(terminalTs.IntradayPoint(idx), GetCellCount(oneTs)))
                End If
            Next
            sb.Append(vbCrLf)
            If sb.Length > 3900 Then
                My.Computer.FileSystem.WriteAllText(MyJob.Outputfile, sb.ToString(), True)
                sb = New StringBuilder()
            End If
        Next
        My.Computer.FileSystem.WriteAllText(MyJob.Outputfile, sb.ToString(), True)
    End Sub

    ''' <summary>
    ''' An intraday point is an array of values, or an error text that fills every cell.
    ''' </summary>
    Private Function GetPointCells(ByVal point As Object, ByVal nbCells As Integer) As String
        Dim values As New List(Of String)
        If TypeOf point Is Array Then
            For Each value As Object In CType(point, Array)
                If IsNothing(value) Then
                    values.Add(TSOptions.DefaultValue)
                ElseIf TypeOf value Is Double Then
                    values.Add(CDbl(value).ToString(Globalization.CultureInfo.InvariantCulture))
                Else
                    values.Add(CStr(value))
                End If
            Next
        Else
            values.AddRange(Enumerable.Repeat(If(IsNothing(point), TSOptions.DefaultValue, CStr(point)), nbCells))
        End If
        Return String.Join(Divider, values.Take(nbCells))
    End Function

#End Region

End Class
