' Holds one instrument's time series from the Lantetix historical, intraday and symbol-search
' services, and turns it into cell values and text lines for a sheet. The constructor registers
' each instance in ClsManageLantetixTS.LantetixOpenQueriesID under a fresh userID. RequestHisto or
' RequestIntraday then starts the symbol lookup and the data request, passing userID so that the
' manager's callbacks can route answers back to FillHistoryResponse or FillIntradayResponse.
' RemoveIfCompleted settles the status once a response and a name from SymbolSearchCallback are
' present, then hands the series to Manager.RemoveTs. After that, getPoint and IntradayPoint serve
' single values, and WriteVerticalTs or GetHorizontalLine produce text lines.
Imports System.Text
Imports Newtonsoft
Imports FenraLin.Model.TimeSeries
Imports Lantetix.SymbolSearch
Imports FenraLin.LantetixData
Imports FenraLin.LantetixData.CallHistoQuotes


Public Class LantetixTS

    Inherits ClsOneTS

    ''' <summary>
    ''' Passed to clsLantetixRequest as the result count of the symbol search. SymbolSearchCallback
    ''' only keeps the hit whose feed and symbol match IndexKey.
    ''' </summary>
    Private Const MAX_SYMBOL_RESULT As Integer = 3
    Private Const LANTETIX_TS_TIMEOUT As Integer = 10
    Private Shared ReadOnly Log As log4net.ILog = _
        log4net.LogManager.GetLogger("LantetixTS")
    ''' <summary>
    ''' Shared counter behind userID. Each constructor increments it and reads it under the lock on
    ''' LantetixOpenQueriesID, so concurrent constructors get different IDs. With the initial value
    ''' 1, the first instance gets 2.
    ''' </summary>
    Public Shared globalID As Integer = 1

    ''' <summary>
    ''' Status steps of a terminal series in ClsManageLantetixTS. OnGoing, NoData and Timeout share
    ''' the values of ModEnumHelper.TimeSeriesStatus (Loading, Error, Timeout), so getPoint reports
    ''' them the same way. TimeoutNoResponse is a final state too (1 to 4 count as finished in
    ''' ClsOneTS.Status); Retry lies above that range, so the retry step leaves the task open.
    ''' </summary>
    Public Enum Errors
        OnGoing = ModEnumHelper.TimeSeriesStatus.TimeSeriesStatusLoading
        NoData = ModEnumHelper.TimeSeriesStatus.TimeSeriesStatusError
        Timeout = ModEnumHelper.TimeSeriesStatus.TimeSeriesStatusTimeout
        TimeoutNoResponse = 4
        Retry = 5
    End Enum

    ''' <summary>
    ''' Daily rows after FilterFrequency. The list stays Nothing until FillHistoryResponse runs,
    ''' which is how HasResponse tells a pending request from an empty answer.
    ''' </summary>
    Private PriceItems As List(Of PriceLantetix)
    Public dividend As List(Of DividendLantetix)
    ''' <summary>
    ''' getAdjumtentFactor walks this list from the end and expects ascending dates.
    ''' </summary>
    Public adjustment As LinkedList(Of HistoricalData.AdjustmentItem) 'use for QFA
    ''' <summary>
    ''' getPoint reads the last bar of this list for today's date, and GetBasicLine reads it for the
    ''' last-intraday line.
    ''' </summary>
    Public IntradayItems As List(Of PriceIntraday)


    Private Manager As ClsManageLantetixTS

    Public myStartTime As DateTime
    ''' <summary>
    ''' Key of this series in LantetixOpenQueriesID and the id sent with every request. The
    ''' callbacks and Manager.RemoveTs use its string form.
    ''' </summary>
    Public userID As Integer

    ''' <summary>
    ''' SymbolSearchCallback matches search hits by comparing their feed &amp; ":" &amp; symbol with
    ''' this value, ignoring case.
    ''' </summary>
    Public ReadOnly Property IndexKey() As String
        Get
            Return InstrumentCode.getIdTicker()
        End Get
    End Property
    ''' <summary>
    ''' True once the fill method for the requested data type has stored a list, even an empty one.
    ''' For intraday requests only IntradayItems counts. RemoveIfCompleted waits on this before
    ''' judging the result.
    ''' </summary>
    Public ReadOnly Property HasResponse() As Boolean
        Get
            If TSOptions.DataType = ModEnumHelper.DataTypeEnum.QuotesIntraday Then
                If IsNothing(IntradayItems) Then
                    Return False
                Else
                    Return True
                End If
            End If

            If IsNothing(PriceItems) Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' Starts in the Loading state with no data. The ID increment and the Add run under one lock on
    ''' the collection itself, so two instances can't take the same key; the entry is keyed by the
    ''' string form of userID.
    ''' </summary>
    Sub New(ByVal parent As ClsTimeSeries)
        Me.parent = parent
        Manager = ClsManageLantetixTS.Instance
        PriceItems = Nothing
        dividend = Nothing
        adjustment = Nothing
        Me.Status = ModEnumHelper.TimeSeriesStatus.TimeSeriesStatusLoading
        myStartTime = DateTime.MinValue
        SyncLock ClsManageLantetixTS.LantetixOpenQueriesID
            globalID += 1
            userID = globalID
            ClsManageLantetixTS.LantetixOpenQueriesID.Add(Me, userID.ToString())
        End SyncLock
    End Sub

    ''' <summary>
    ''' Left empty: data for this source is requested through RequestHisto or RequestIntraday, which
    ''' take a LantetixComms.
    ''' </summary>
    Public Overloads Overrides Sub GetServerData()
    End Sub

    ''' <summary>
    ''' Sends the daily history request, with the answer delivered through
    ''' ClsManageLantetixTS.histCallback and tagged with userID. The last flag passed to GetDaily is
    ''' False only for the QSNA quotes model.
    ''' </summary>
    Public Sub RequestHisto(ByVal myComms As LantetixComms)
        Dim myCurrency As Boolean = Not (TSOptions.QuotesModel.Equals("QSNA"))
        ' The ISO form of the parent's start date is parsed as an Integer, so FromDate2ISO has to
        ' yield digits only; a parse failure here happens before the Try and is not caught.
        Dim myBeginDate As Integer = Integer.Parse(FromDate2ISO(parent.GetResquestStartDate))
        Dim curIndexKey As String = InstrumentCode.getIdTicker

        Log.Debug("Sending RequestHisto ->" & curIndexKey)

        Try
            ' The exception lands in the catch below and turns the series into Error, which
            ' getPoint reports as an unknown instrument code.
            If String.IsNullOrWhiteSpace(IndexKey) Then
                Throw New Exception("Invalid FeedID or FeedName should have been chacked before")
            End If

            ' Runs before the data request but only searches while TSName is empty; its answer
            ' arrives through SymbolSearchCallback.
            GetLantetixSymbol()
            Dim htmlHistoric As HistoricalData = New HistoricalData(myComms)

            htmlHistoric.GetDaily( _
                        InstrumentCode.feedID, InstrumentCode.Ticker, _
                        AddressOf ClsManageLantetixTS.histCallback, userID, myBeginDate, _
                        0, TSOptions.isDividendAdj, myCurrency)
        Catch ex As Exception
            Log.Error("RequestHisto: " & curIndexKey, ex)
            Status = ModEnumHelper.TimeSeriesStatus.TimeSeriesStatusError
        End Try
        ' Updated whether or not the request succeeded, so the manager sees activity after every
        ' attempt.
        Manager.LastActivityTime = Now
    End Sub

    ''' <summary>
    ''' Ignored once the series is Success, so a late or repeated answer can't replace data already
    ''' served. A failure is only logged, and any lists already assigned stay in place.
    ''' </summary>
    Public Sub FillHistoryResponse(ByVal items As HistoricalData.HistoryItems)
        If Status = ModEnumHelper.TimeSeriesStatus.TimeSeriesStatusSuccess Then
            Return
        End If

        Try
            Log.Debug("Received request ->" & InstrumentCode.getIdTicker)

            ' price
            PriceItems = LantetixData.PriceLantetix.GetList(items.prices)

            dividend = LantetixData.DividendLantetix.GetList(items.dividends)
            adjustment = items.adjustments
            ' Must follow the PriceItems assignment, because it replaces that list with the
            ' filtered one.
            FilterFrequency()
            Log.DebugFormat("FillHistoryResponse -----> Name:{0}, Currency:{1}, Isisn:{2}", TSName, OriginalTSCurrency, TsIsin)
        Catch ex As Exception
            Log.Error("FillHistoryResponse", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as RequestHisto for intraday bars, answered through
    ''' ClsManageLantetixTS.IntradayCallback with userID. Unlike RequestHisto, it leaves
    ''' Manager.LastActivityTime unchanged.
    ''' </summary>
    Public Sub RequestIntraday(ByVal myComms As LantetixComms)
        Dim curIndexKey As String
        Try

            Dim htmlIntraday As IntradayData = New IntradayData(myComms)
            curIndexKey = InstrumentCode.getIdTicker

            Log.Debug("Sending RequestIntraday ->" & curIndexKey)
            If String.IsNullOrWhiteSpace(IndexKey) Then
                Throw New Exception("Invalid FeedID or FeedName should have been chacked before")
            End If

            GetLantetixSymbol()

            ' CInt sends the enum's numeric value as the minute count, and the range enum's value
            ' is sent as the day count.
            Dim intervalInMunites As Integer = CInt(TSOptions.IntradayInterval)

            Dim intervalIndays As Integer = CInt(TSOptions.IntradayRange)

            htmlIntraday.GetIntraday( _
                InstrumentCode.feedID, InstrumentCode.Ticker, _
                AddressOf ClsManageLantetixTS.IntradayCallback, _
                userID, intervalInMunites, intervalIndays, False, True)
        Catch ex As Exception
            Log.Error("RequestIntraday: " & curIndexKey, ex)
            Status = ModEnumHelper.TimeSeriesStatus.TimeSeriesStatusError
        End Try
    End Sub

    ''' <summary>
    ''' Same guard as FillHistoryResponse: after Success, new intraday answers are dropped.
    ''' </summary>
    Public Sub FillIntradayResponse(ByVal items As IntradayData.HistoryItems)

        If Status = ModEnumHelper.TimeSeriesStatus.TimeSeriesStatusSuccess Then
            Return
        End If

        Try

            IntradayItems = PriceIntraday.GetList(items.prices)
            Log.DebugFormat("FillIntradayResponse ----> Name:{0}, Currency:{1}, Isisn:{2}", TSName, OriginalTSCurrency, TsIsin)
        Catch ex As Exception
            Log.Error("IntradayCallback", ex)
        End Try
    End Sub


    ''' <summary>
    ''' Does nothing once TSName is known. When InstrumentCode is Nothing, feed id -1 is sent. The
    ''' request object is only a local; its results come back through SymbolSearchCallback, with a
    ''' 30 second TimeSpan passed along.
    ''' </summary>
    Public Sub GetLantetixSymbol()
        If Not String.IsNullOrWhiteSpace(TSName) Then
            Return
        End If
        Dim curFeedID As Integer = -1
        Try
            If Not IsNothing(InstrumentCode) Then
                curFeedID = InstrumentCode.feedID
            End If
            Dim request As clsLantetixRequest = New clsLantetixRequest( _
                       IndexKey, _
                       AddressOf SymbolSearchCallback, _
                       TimeSpan.FromSeconds(30), MAX_SYMBOL_RESULT, curFeedID)
        Catch ex As Exception
            Log.Error("GetLantetixSymbol: " & IndexKey, ex)
            Me.Status = ModEnumHelper.TimeSeriesStatus.TimeSeriesStatusError
        End Try
    End Sub

    ''' <summary>
    ''' Copies name, currency and ISIN from the first hit whose feed:symbol equals IndexKey. For
    ''' example, IndexKey "xpar:abc" matches feed "XPAR" with symbol "ABC". With no match, and while
    ''' this userID is still open in LantetixOpenQueriesID, the name falls back to Code with a blank
    ''' currency and ISIN, so RemoveIfCompleted can still finish the series.
    ''' </summary>
    Private Sub SymbolSearchCallback(ByVal items As SymbolItems, ByVal myUserdID As Integer)
        ' A callback that arrives after success, with a name already set, leaves the stored values
        ' unchanged.
        If Status = ModEnumHelper.TimeSeriesStatus.TimeSeriesStatusSuccess _
            AndAlso Not String.IsNullOrWhiteSpace(TSName) Then
            Return
        End If

        For Each current As SymbolItem In items.symbols
            Dim typedKey As String = current.feed & ":" & current.symbol

            If typedKey.Equals(IndexKey, IgnoreCase) Then
                TSName = current.fullname
                OriginalTSCurrency = current.currency
                TsIsin = current.isin

                Log.DebugFormat("Name:{0}, Currency:{1}, Isisn:{2}", TSName, OriginalTSCurrency, TsIsin)
                Return
            End If
        Next
        'something is wrong with index key search, just fill the name with the ticker    
        If ClsManageLantetixTS.LantetixOpenQueriesID.Contains(myUserdID.ToString()) Then
            TSName = Me.Code
            OriginalTSCurrency = ""
            TsIsin = ""
        End If
    End Sub

    ''' <summary>
    ''' Returns one cell for a date. Unfinished or failed states give error texts. Today's date is
    ''' served from the last intraday bar. Other dates use the daily row found by
    ''' DateArraySearchNew, if it lies no more than MaxDaysBackPadding days before the date.
    ''' tsfmtLast gives the close alone; other formats give five cells: Open, High, Low, Close,
    ''' Volume.
    ''' </summary>
    Public Overloads Overrides Function getPoint(ByVal thisDate As Date, ByVal MaxDaysBackPadding As Integer, ByVal fmt As ClsOneTS.tsFormat) As Object
        Dim curIndex As Integer
        Dim dayDiff As Integer = 0
        ' res(4) allocates indexes 0 to 4, one per cell.
        Dim res(4) As Object

        If Status = ModEnumHelper.TimeSeriesStatus.TimeSeriesStatusTimeout Then
            getPoint = "#Err Timeout"
            Return getPoint
        End If

        If Status = ModEnumHelper.TimeSeriesStatus.TimeSeriesStatusError Then
            getPoint = "#Err Unkonwn Instrument code!"
            Return getPoint
        End If

        ' The order matters: Timeout and Error get their own texts first, then every other
        ' non-success state, such as Loading, yields "#Error".
        If Status <> ModEnumHelper.TimeSeriesStatus.TimeSeriesStatusSuccess Then
            getPoint = "#Error"
            Return getPoint
        End If
        ' Today's date is served only from intraday bars. It gives Nothing when no bar arrived,
        ' even if PriceItems holds a row for today.
        If thisDate.Date = Date.Today.Date Then

            If IsNothing(IntradayItems) OrElse IntradayItems.Count = 0 Then
                Return Nothing
            End If

            ' A rate of 1 means no conversion. When GetCurrencyConvertion returns something other
            ' than a Double, tsfmtLast returns that value as is, and the array format gives five
            ' "#Err Rate" cells.
            Dim curRate As Object = 1
            If TSOptions.CurrencyToDisplay <> "LOCAL" Or CentsAdjust Then
                curRate = ClsCurrency.GetCurrencyConvertion(OriginalTSCurrency, TSOutputCurrency, thisDate)
            End If

            If fmt = tsFormat.tsfmtLast Then
                If Not TypeOf curRate Is Double Then
                    getPoint = curRate
                Else
                    getPoint = IntradayItems.Last.Last * curRate
                End If
            Else
                If Not TypeOf curRate Is Double Then
                    getPoint = New String() {"#Err Rate", "#Err Rate", "#Err Rate", "#Err Rate", "#Err Rate"}
                Else

                    ' valueMask is False for Daily frequency or frequency 0, so only the close is
                    ' filled and the other four cells are Nothing. Any other frequency fills all
                    ' five.
                    Dim valueMask As Boolean = Not (TSOptions.Frequency = ModEnumHelper.FrequencyEnum.Daily OrElse CInt(TSOptions.Frequency) = 0)

                    res(0) = If(valueMask, IntradayItems.Last.Open * curRate, Nothing)
                    res(1) = If(valueMask, IntradayItems.Last.High * curRate, Nothing)
                    res(2) = If(valueMask, IntradayItems.Last.Low * curRate, Nothing)
                    res(3) = IntradayItems.Last.Last * curRate
                    res(4) = If(valueMask, IntradayItems.Last.Volume, Nothing)
                    getPoint = res
                End If
            End If

            Return getPoint
        End If

        ' No history answer yet gives an empty cell rather than an error text.
        If IsNothing(PriceItems) Then
            getPoint = Nothing
            Return getPoint
        End If

        If PriceItems.Count = 0 OrElse Status = ModEnumHelper.TimeSeriesStatus.TimeSeriesStatusError Then
            getPoint = Nothing
            Return getPoint
        End If

        ' filter the wrong date 
        curIndex = DateArraySearchNew(thisDate)


        If TSOptions.CurrencyToDisplay <> "LOCAL" Or CentsAdjust Then
            PriceItems(curIndex).SetCurrencyConvertion(OriginalTSCurrency, TSOutputCurrency)
        End If

        ' DateArraySearchNew returns -1 when the search throws, and that gives an empty cell.
        If curIndex < 0 Then
            getPoint = Nothing
            Return getPoint
        End If

        Try
            ' dayDiff counts the days the found row lies before the requested date. For example, a
            ' Friday close asked for on Sunday gives 2, which is returned only when
            ' MaxDaysBackPadding is at least 2.
            dayDiff = DateDiff(DateInterval.Day, PriceItems(curIndex).Date, thisDate)
            If dayDiff > MaxDaysBackPadding Then
                getPoint = Nothing
                Return getPoint
            End If
        Catch ex As Exception
            getPoint = Nothing
            Return getPoint
        End Try

        ' DateArraySearchNew returns 0 when the date precedes every row, so row 0 dated after the
        ' request means there is no data yet for that date.
        If curIndex = 0 AndAlso PriceItems(curIndex).Date > thisDate Then
            getPoint = Nothing
            Return getPoint
        End If

        ' A CurrencyRate that is not a Double, after SetCurrencyConvertion, gives "#Err Rate"
        ' instead of a price.
        If fmt = tsFormat.tsfmtLast Then
            If Not TypeOf PriceItems(curIndex).CurrencyRate Is Double Then
                getPoint = "#Err Rate"
            Else
                getPoint = PriceItems(curIndex).Close
            End If
        Else
            If Not TypeOf PriceItems(curIndex).CurrencyRate Is Double Then
                getPoint = New String() {"#Err Rate", "#Err Rate", "#Err Rate", "#Err Rate", "#Err Rate"}
            Else
                ' An exact date match fills all five cells. A padded match with Daily frequency
                ' (or 0) keeps only the close: dayDiff 2 gives Nothing, Nothing, Nothing, Close,
                ' Nothing.
                Dim valueMask As Boolean = If(dayDiff = 0, True, Not (TSOptions.Frequency = ModEnumHelper.FrequencyEnum.Daily OrElse CInt(TSOptions.Frequency) = 0))

                res(0) = If(valueMask, PriceItems(curIndex).Open, Nothing)
                res(1) = If(valueMask, PriceItems(curIndex).High, Nothing)
                res(2) = If(valueMask, PriceItems(curIndex).Low, Nothing)
                res(3) = PriceItems(curIndex).Close
                res(4) = If(valueMask, PriceItems(curIndex).Volume, Nothing)
                getPoint = res
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns six values for the bar at myIndex: Open, High, Low, Last, Volume and TurnOver.
    ''' myIndex must lie within IntradayItems. Unlike getPoint, it needs no Success status, only a
    ''' non-empty list.
    ''' </summary>
    Public Function IntradayPoint(ByVal myIndex As Integer) As Object
        If Status = ModEnumHelper.TimeSeriesStatus.TimeSeriesStatusTimeout Then
            Return "#Err Timeout"
        End If

        If IsNothing(IntradayItems) OrElse IntradayItems.Count = 0 OrElse Status = ModEnumHelper.TimeSeriesStatus.TimeSeriesStatusError Then
            Return Nothing
        End If

        ' res(5) gives six slots, indexes 0 to 5.
        Dim res(5) As Object
        res(0) = IntradayItems(myIndex).Open
        res(1) = IntradayItems(myIndex).High
        res(2) = IntradayItems(myIndex).Low
        res(3) = IntradayItems(myIndex).Last
        res(4) = IntradayItems(myIndex).Volume
        res(5) = IntradayItems(myIndex).TurnOver

        If CentsAdjust Then
            Try
                ' Under CentsAdjust only the four prices are divided by 100 (Last 1234 becomes
                ' 12.34), while Volume and TurnOver stay as stored. IsNumeric skips cells holding
                ' Nothing. A failure only logs a warning and leaves the remaining prices unscaled.
                If IsNumeric(res(0)) Then
                    res(0) = res(0) / 100
                End If
                If IsNumeric(res(1)) Then
                    res(1) = res(1) / 100
                End If
                If IsNumeric(res(2)) Then
                    res(2) = res(2) / 100
                End If
                If IsNumeric(res(3)) Then
                    res(3) = res(3) / 100
                End If

            Catch ex As Exception
                Log.Warn("IntradayPoint Index: " & myIndex, ex)
            End Try
        End If

        Return res

    End Function


    ''' <summary>
    ''' Multiplies the factors of all adjustments dated after lantetixDate. It relies on ascending
    ''' date order, since the walk from the end stops at the first adjustment dated on or before the
    ''' date. For example, factor 0.5 at d1 and 0.25 at d2 (d1 &lt; d2) give 0.125 before d1, 0.25
    ''' between d1 and d2, and 1.0 from d2 on. With no adjustments the result is 1.0.
    ''' </summary>
    Private Function getAdjumtentFactor(ByVal lantetixDate As Integer) As Double
        Dim totAdjFactor As Double = 1.0

        ' calculate adjumtent factor
        For index As Integer = adjustment.Count - 1 To 0 Step -1
            If lantetixDate >= adjustment(index).date Then Exit For

            totAdjFactor *= adjustment(index).adjustment
        Next
        Return totAdjFactor
    End Function

    ''' <summary>
    ''' This method is responsible to write the data returned by the web service to the text file
    ''' </summary>
    ''' <param name="myTmpFile"></param>
    ''' <remarks></remarks>
    Public Overrides Sub WriteVerticalTs(ByVal myTmpFile As String)

        ' Intraday requests have their own writer. For daily data, each row inside minDate to
        ' maxDate becomes the header, the date and the data cells, appended to myTmpFile.
        If TSOptions.DataType = ModEnumHelper.DataTypeEnum.QuotesIntraday Then
            WriteVerticalIntraday(myTmpFile)
            Return
        End If

        Dim tableHeader As String = GetHeader()
        ' A series that did not succeed still writes one line: the header followed by two empty
        ' cells.
        If Not Status = ModEnumHelper.TimeSeriesStatus.TimeSeriesStatusSuccess Then
            My.Computer.FileSystem.WriteAllText(myTmpFile, tableHeader & Divider & Divider & vbCrLf, True)
            Return
        End If

        ' IsQuoteRequest chooses between price rows and dividend rows for the whole method.
        Dim isPriceType As Boolean = TSOptions.IsQuoteRequest


        Dim sbBuilder As StringBuilder = New StringBuilder()

        If (isPriceType AndAlso PriceItems Is Nothing) OrElse _
            (Not isPriceType AndAlso dividend Is Nothing) Then
            sbBuilder.Append(Code & Divider)
            sbBuilder.Append("ERROR: retrieving data !" + vbCrLf)
            My.Computer.FileSystem.WriteAllText(myTmpFile, sbBuilder.ToString(), True)
            Return
        End If

        ' dataCount is the last index, so an empty list gives -1 and ends here without writing
        ' anything.
        Dim dataCount As Integer = If(isPriceType, PriceItems.Count - 1, dividend.Count - 1)
        If dataCount < 0 Then
            Return
        End If

        Dim minDate As Date = TSOptions.QuotesMinDate
        Dim maxDate As Date = TSOptions.MaxDate


        ' When the window ends today, LastIntraday is on and no daily row exists for today, one
        ' virtual index is added past the list for today's intraday values. For example, 250 rows
        ' (indexes 0 to 249) make dataCount 250, which then equals PriceItems.Count.
        If isPriceType And maxDate.Date = Date.Today.Date And TSOptions.LastIntraday _
                And PriceItems(dataCount).Date <> Date.Today.Date Then
            dataCount += 1
        End If

        Dim startIndex, endIndex, iteration As Integer
        ' SetOrderIteration fills the start, end and step from dataCount, so the row order is
        ' decided there.
        SetOrderIteration(startIndex, endIndex, iteration, dataCount)

        Dim dt As DateTime
        Dim mappedIndex As Integer
        For index As Integer = startIndex To endIndex Step iteration
            Dim lastIntradayFlag As Boolean = False
            Try
                ' The virtual index is dated maxDate and takes its adjustment and currency from
                ' the last real row, index - 1. GetQuotesDataLine then reads the prices from the
                ' last intraday bar.
                If isPriceType And TSOptions.LastIntraday And index = dataCount And PriceItems.Count = dataCount Then
                    dt = maxDate
                    mappedIndex = index - 1
                    lastIntradayFlag = True
                Else
                    dt = If(isPriceType, PriceItems(index).Date.Date(), dividend(index).Date.Date)
                    mappedIndex = index
                End If

                If dt < minDate OrElse dt > maxDate Then
                    Continue For
                End If

            Catch ex As Exception
                Log.Error("WriteVerticalTs", ex)
                Continue For
            End Try

            ' For every cell write to excel sheet
            sbBuilder.Append(tableHeader)
            sbBuilder.Append(Divider & ConvertDate(dt) & Divider)

            If isPriceType Then
                sbBuilder.Append(GetQuotesDataLine(mappedIndex, False, lastIntradayFlag))
            Else
                ' that's means you retrieved dividend data
                sbBuilder.Append(GetDividendDataLine(mappedIndex))
            End If

            sbBuilder.Append(vbCrLf)

            ' Once the buffer passes 3900 characters it is appended to the file and a new builder
            ' starts. The final append below writes the rest, so the file keeps the loop order.
            If sbBuilder.Length > 3900 Then
                ' write to cache
                My.Computer.FileSystem.WriteAllText(myTmpFile, sbBuilder.ToString(), True)
                sbBuilder = New StringBuilder()
            End If
        Next

        ' When no row fell inside the window, a header with one empty cell is written so the
        ' series still takes a line.
        If sbBuilder.Length = 0 Then
            sbBuilder.Append(tableHeader + Divider + vbCrLf)
        End If

        ' Write to spreadsheet
        My.Computer.FileSystem.WriteAllText(myTmpFile, sbBuilder.ToString(), True)

    End Sub

    ''' <summary>
    ''' Writes every intraday bar, with no date window. Each line holds the header, the bar time,
    ''' Open, High, Low, Last, Volume, TurnOver and the output currency. Under CentsAdjust, prices
    ''' and turnover are divided by 100 but volume is not. An error is logged and stops the write.
    ''' </summary>
    Private Sub WriteVerticalIntraday(ByVal myTmpFile As String)

        Try
            Dim sbBuilder As StringBuilder = New StringBuilder()
            Dim tableHeader As String = GetHeader()

            If IsNothing(IntradayItems) Then
                sbBuilder.Append(tableHeader & Divider)
                sbBuilder.Append("ERROR: retrieving data !" + vbCrLf)
                My.Computer.FileSystem.WriteAllText(myTmpFile, sbBuilder.ToString(), True)
                Return
            End If

            Dim startIndex, endIndex, iteration As Integer
            SetOrderIteration(startIndex, endIndex, iteration, IntradayItems.Count - 1)

            For index As Integer = startIndex To endIndex Step iteration

                ' For every cell write to excel sheet
                sbBuilder.Append(tableHeader)

                '' VOLUME, HIGH, LOW, OPEN, LAST, NBPOINTS
                sbBuilder.Append(Divider & IntradayItems(index).Date & Divider)

                Dim LastValue As Double? = GetCentsAdjust(IntradayItems(index).Last)
                Dim OpenValue As Double? = GetCentsAdjust(IntradayItems(index).Open)
                Dim LowValue As Double? = GetCentsAdjust(IntradayItems(index).Low)
                Dim HighValue As Double? = GetCentsAdjust(IntradayItems(index).High)
                Dim VolumeValue As Double? = IntradayItems(index).Volume
                Dim TurnOverValue As Double? = GetCentsAdjust(IntradayItems(index).TurnOver)

                '' open, low, high, last
                sbBuilder.Append((If(OpenValue.IsNotNothing, CDbl(OpenValue).ToString(Globalization.CultureInfo.InvariantCulture), OpenValue)) & Divider)
                sbBuilder.Append((If(HighValue.IsNotNothing, CDbl(HighValue).ToString(Globalization.CultureInfo.InvariantCulture), HighValue)) & Divider)
                sbBuilder.Append((If(LowValue.IsNotNothing, CDbl(LowValue).ToString(Globalization.CultureInfo.InvariantCulture), LowValue)) & Divider)
                sbBuilder.Append((If(LastValue.IsNotNothing, CDbl(LastValue).ToString(Globalization.CultureInfo.InvariantCulture), LastValue)) & Divider)

                sbBuilder.Append(VolumeValue & Divider)
                sbBuilder.Append((If(TurnOverValue.IsNotNothing, CDbl(TurnOverValue).ToString(Globalization.CultureInfo.InvariantCulture), TurnOverValue)) & Divider)

                sbBuilder.Append(TSOutputCurrency & vbCrLf)
                If sbBuilder.Length > 3900 Then
                    ' write to cache
                    My.Computer.FileSystem.WriteAllText(myTmpFile, sbBuilder.ToString(), True)
                    sbBuilder = New StringBuilder()
                End If
            Next

            ' With no bars at all, one line of default values dated now is written instead.
            If sbBuilder.Length = 0 Then
                sbBuilder.Append(GetEmptyLineIntraday(tableHeader))
            End If

            ' Write to spreadsheet
            My.Computer.FileSystem.WriteAllText(myTmpFile, sbBuilder.ToString(), True)
        Catch ex As Exception
            Log.Error("WriteVerticalIntraday", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Header, current time, then seven DefaultValue cells, matching the seven cells a bar line
    ''' writes after its date.
    ''' </summary>
    Private Function GetEmptyLineIntraday(ByVal tableHeader As String) As String
        Dim defValue As String = TSOptions.DefaultValue

        Return tableHeader + Divider + Date.Now + Divider _
                + defValue + Divider + defValue + Divider + defValue + Divider + defValue + Divider + defValue _
                + Divider + defValue + Divider + defValue + vbCrLf
    End Function

    ''' <summary>
    ''' Returns the data cells for one date. For today, with LastIntraday on and intraday bars
    ''' present, the last bar is used, with the row from GetIndexItem supplying adjustment and rate.
    ''' Otherwise the nearest row on or before the date is used, and a gap beyond MaxDaysBackPadding
    ''' gives default cells.
    ''' </summary>
    Friend Overrides Function GetHorizontalLine(ByVal dtPoint As DateTime, Optional ByVal myTsCode As String = Nothing) As String
        Dim itemIndex As Integer = GetIndexItem(dtPoint)
        Dim datediff As Integer

        If TSOptions.LastIntraday And dtPoint.Date = Date.Today.Date _
                And Not IntradayItems Is Nothing AndAlso IntradayItems.Count > 0 Then

            Return GetQuotesDataLine(itemIndex, False, True)
        Else
            If itemIndex < 0 Then
                Return GetEmptyLine()
            End If
            ' filter the wrong date 
            datediff = dtPoint.Subtract(PriceItems(itemIndex).Date).Days
            ' datediff is negative when only row 0 remains and it is later than dtPoint, because
            ' GetIndexItem stops at 0.
            If datediff < 0 OrElse datediff > TSOptions.MaxDaysBackPadding Then
                Return GetEmptyLine()
            End If
        End If
        ' The padding flag comes from IgnoreFullDataFields, applied to the day gap.
        Return GetQuotesDataLine(itemIndex, IgnoreFullDataFields(datediff))
    End Function
    ''' <summary>
    ''' Builds the cells for PriceItems(idx) from GetBasicLine. In the vertical layout it appends
    ''' the adjustment factor for QSNA, then either the currency rate (QSNA with a non-LOCAL
    ''' display) or the output currency. A last-intraday request falls back to the daily row when no
    ''' intraday bars exist.
    ''' </summary>
    Private Function GetQuotesDataLine(ByVal idx As Integer, Optional ByVal hasPadding As Boolean = False, Optional ByVal isLastIntraday As Boolean = False) As Object
        Dim curADJ As Double = getAdjumtentFactor(PriceItems(idx).IntDate)
        ' The rate is set before GetBasicLine reads CurrencyRate below.
        PriceItems(idx).SetCurrencyConvertion(OriginalTSCurrency, TSOutputCurrency)

        If isLastIntraday And (IntradayItems Is Nothing OrElse IntradayItems.Count = 0) Then
            isLastIntraday = False
        End If

        ' Factor 1 is passed, so prices are written unadjusted and the adjustment factor appears
        ' only as its own QSNA cell.
        Dim res As String = GetBasicLine(idx, 1, hasPadding, isLastIntraday, PriceItems(idx).CurrencyRate)

        If IsVertical() Then
            If "QSNA".Equals(Me.TsMode) Then
                res &= Divider & curADJ ' unit adj factor
            End If

            If "QSNA".Equals(Me.TsMode) AndAlso Not "LOCAL".Equals(TSOptions.CurrencyToDisplay) Then
                res &= Divider & PriceItems(idx).CurrencyRate
            Else
                res &= Divider & TSOutputCurrency
            End If
        End If

        Return res
    End Function

    ''' <summary>
    ''' Price cells of one line: Open, High, Low, Close and Volume in QFA mode, Close only
    ''' otherwise, in invariant culture, with the prices multiplied by factor. With isLastIntraday
    ''' the values come from the last intraday point, converted with rate; otherwise from
    ''' PriceItems(idx), which SetCurrencyConvertion has already converted. Padding blanks every
    ''' cell but Close, and a rate that is not a Double gives "#Err Rate" cells, as in getPoint.
    ''' </summary>
    Private Function GetBasicLine(ByVal idx As Integer, ByVal factor As Double, ByVal hasPadding As Boolean,
                                  ByVal isLastIntraday As Boolean, ByVal rate As Object) As String
        Dim isFull As Boolean = "QFA".Equals(TsMode)
        If Not TypeOf rate Is Double Then
            If isFull Then Return String.Join(Divider, Enumerable.Repeat("#Err Rate", 5))
            Return "#Err Rate"
        End If

        Dim dblOpen, dblHigh, dblLow, dblClose, dblVolume As Double?
        If isLastIntraday Then
            Dim lastPoint As PriceIntraday = IntradayItems.Last
            dblOpen = lastPoint.Open * CDbl(rate)
            dblHigh = lastPoint.High * CDbl(rate)
            dblLow = lastPoint.Low * CDbl(rate)
            dblClose = lastPoint.Last * CDbl(rate)
            dblVolume = lastPoint.Volume
        Else
            dblOpen = PriceItems(idx).Open
            dblHigh = PriceItems(idx).High
            dblLow = PriceItems(idx).Low
            dblClose = PriceItems(idx).Close
            dblVolume = PriceItems(idx).Volume
        End If

        Dim strClose As String = FormatPrice(dblClose, factor)
        If Not isFull Then Return strClose

        Return If(hasPadding OrElse IsNothing(dblOpen), DefValue, FormatPrice(dblOpen, factor)) & Divider &
               If(hasPadding OrElse IsNothing(dblHigh), DefValue, FormatPrice(dblHigh, factor)) & Divider &
               If(hasPadding OrElse IsNothing(dblLow), DefValue, FormatPrice(dblLow, factor)) & Divider &
               strClose & Divider &
               If(hasPadding OrElse IsNothing(dblVolume), DefValue, CDbl(dblVolume).ToString(Globalization.CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' Nothing becomes an empty string; otherwise the product with factor is written in invariant
    ''' culture, so 12.5 with factor 1 gives "12.5".
    ''' </summary>
    Private Function FormatPrice(ByVal value As Double?, ByVal factor As Double) As String
        If IsNothing(value) Then Return ""
        Return (CDbl(value) * factor).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Walks back from the newest row to the last row dated on or before dtPoint. It never goes
    ''' below 0, so a date before every row still returns 0 and callers check the date gap. It
    ''' returns -1 only when PriceItems is Nothing or empty.
    ''' </summary>
    Private Function GetIndexItem(ByVal dtPoint As DateTime) As Integer
        If IsNothing(PriceItems) Then
            Return -1
        End If
        Dim index As Integer = PriceItems.Count - 1
        While index > 0 AndAlso PriceItems(index).Date > dtPoint
            index -= 1
        End While
        Return index
    End Function

    ''' <summary>
    ''' Five DefValue cells in QFA mode, matching GetBasicLine's five, and one cell otherwise.
    ''' </summary>
    Private Function GetEmptyLine() As String
        If "QFA".Equals(TsMode) Then
            Return DefValue & Divider & DefValue _
                & Divider & DefValue & Divider & DefValue & Divider & DefValue
        End If
        Return DefValue
    End Function

    ''' <summary>
    ''' Applies only to quote requests. A failure is logged and leaves the unfiltered list in place,
    ''' because the assignment never happens.
    ''' </summary>
    Private Sub FilterFrequency()
        Try
            If Not TSOptions.IsQuoteRequest Then
                Return
            End If

            Dim myFilter As New FrequencyFilter(parent.TSOptions)
            PriceItems = myFilter.GetFilteredElements(PriceItems)
        Catch ex As Exception
            Log.Error("FilterFrequency", ex)
        End Try
    End Sub

    ''' <summary>
    ''' get a pice of data line (dividned, price,...)
    ''' </summary>
    Private Function GetDividendDataLine(ByVal index As Integer) As String
        Dim mCurrAdj As Double
        dividend(index).SetCurrencyConvertion(OriginalTSCurrency, TSOutputCurrency)

        mCurrAdj = getAdjumtentFactor(dividend(index).IntDate)
        'pp-3246 - it is dividend ,not dividend * adj factor 
        Dim val As Double = dividend(index).Dividend

        ' DSNA writes the raw dividend and the adjustment factor as separate cells, adding the
        ' rate when the display currency isn't LOCAL. DFA and other models write the dividend
        ' times the factor, DFA with five DefaultValue cells before the currency. For example,
        ' dividend 2 with one later adjustment of 0.5 gives 1 under DFA, but "2" and "0.5" under
        ' DSNA.
        If TSOptions.QuotesModel = "DSNA" Then
            If TSOptions.CurrencyToDisplay <> "LOCAL" Then

                Return val.ToString(Globalization.CultureInfo.InvariantCulture) _
                        & Divider & mCurrAdj.ToString(Globalization.CultureInfo.InvariantCulture) & Divider _
                        & dividend(index).CurrencyRate & Divider & (TSOutputCurrency)
            Else
                Return val.ToString(Globalization.CultureInfo.InvariantCulture) _
                        & Divider & mCurrAdj.ToString(Globalization.CultureInfo.InvariantCulture) & Divider _
                        & (TSOutputCurrency)
            End If
        Else
            If TSOptions.QuotesModel = "DFA" Then
                Dim oneDivider As String = Divider & TSOptions.DefaultValue
                Return (val * mCurrAdj).ToString(Globalization.CultureInfo.InvariantCulture) _
                        & oneDivider & oneDivider & oneDivider _
                        & oneDivider & oneDivider & Divider & (TSOutputCurrency)
            Else
                Return (val * mCurrAdj).ToString(Globalization.CultureInfo.InvariantCulture) _
                        & Divider & (TSOutputCurrency)
            End If
        End If

    End Function
    ''' <summary>
    ''' routine passed from Logik HTML export
    ''' </summary>
    Private Function DateArraySearchNew(ByRef inSearchDate As Date) As Integer
        ' Power-of-two search over ascending dates. It returns an exact match's index, otherwise
        ' the last row dated before the date, or 0 when the date precedes every row. With 5 rows,
        ' i grows to 8, then steps of 4, 2 and 1 probe found + i, kept below Count. An exception,
        ' such as PriceItems being Nothing, gives -1.
        Dim indexMax As Integer
        Dim i As Integer = 1
        Dim found As Integer
        Try
            indexMax = PriceItems.Count
            While i <= indexMax ' find a i index of power of two 
                i = i * 2
            End While
            'now that i is a bit too high, take a step back.
            found = 0
            While i > 1
                ' i / 2 is floating-point division converted back to Integer; with i a power of
                ' two it stays exact.
                i = i / 2
                While found + i > indexMax - 1
                    i = i / 2
                End While
                If inSearchDate = PriceItems(found + i).Date Then
                    Return found + i
                ElseIf inSearchDate > PriceItems(found + i).Date Then
                    found = found + i
                End If
            End While
        Catch ex As Exception
            Log.Error("DateArraySearchNew", ex)
            Return -1
        End Try

        Return found
    End Function

    ''' <summary>
    ''' Takes the first element of the list for the data type, so that list must hold at least one
    ''' item.
    ''' </summary>
    Public Overrides Function GetFirtResultDate() As Date
        If TSOptions.DataType = ModEnumHelper.DataTypeEnum.QuotesIntraday Then
            Return IntradayItems.First.Date
        Else
            Return PriceItems.First.Date
        End If
    End Function

    Public Overrides Sub formatAndAdjustColumns(ByRef ColumnType() As String)

    End Sub

    ''' <summary>
    ''' Divides by 100 only under CentsAdjust and only for a value present; 1250 becomes 12.5, and
    ''' Nothing passes through.
    ''' </summary>
    Private Function GetCentsAdjust(ByVal value As Double?) As Double?
        If CentsAdjust AndAlso Not IsNothing(value) Then
            Return CDbl(value) / 100
        End If
        Return value
    End Function


    ''' <summary>
    ''' Returns True when the series is finished: already Success with a name, or now marked Error
    ''' or Success and handed to Manager.RemoveTs. It returns False while no response has arrived,
    ''' or while rows exist but the name is still missing. A response with no rows and no name means
    ''' Error. With a name, even a response without rows counts as Success.
    ''' </summary>
    Public Function RemoveIfCompleted() As Boolean

        ' get result so we don't need to process it this round
        If Status = ModEnumHelper.TimeSeriesStatus.TimeSeriesStatusSuccess _
            AndAlso Not String.IsNullOrWhiteSpace(TSName) Then
            Return True
        End If

        If Not HasResponse Then
            Return False
        End If

        ' if no price
        If Not HasData Then

            If String.IsNullOrWhiteSpace(TSName) Then
                Status = ModEnumHelper.TimeSeriesStatus.TimeSeriesStatusError
                Manager.RemoveTs(userID.ToString())
                Return True
            End If
        End If

        If String.IsNullOrWhiteSpace(TSName) Then
            Return False
        End If
        Status = ModEnumHelper.TimeSeriesStatus.TimeSeriesStatusSuccess
        ' The counter rises once per series, since later calls leave through the first check.
        Manager.StatisicNumberOfSuccessTS += 1
        Manager.RemoveTs(userID.ToString())
        Return True
    End Function

    ''' <summary>
    ''' Like HasResponse, but it also needs at least one row. It reads the data type from
    ''' parent.TSOptions.
    ''' </summary>
    Public ReadOnly Property HasData() As Boolean
        Get
            If parent.TSOptions.DataType = ModEnumHelper.DataTypeEnum.QuotesIntraday Then
                If IsNothing(IntradayItems) OrElse IntradayItems.Count = 0 Then
                    Return False
                Else
                    Return True
                End If
            End If

            If IsNothing(PriceItems) OrElse PriceItems.Count = 0 Then
                Return False
            End If

            Return True
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing instead of throwing when there are no bars, unlike GetFirtResultDate.
    ''' </summary>
    Public Function GetFirstPointIntraday() As Date?
        If IntradayItems Is Nothing OrElse IntradayItems.Count = 0 Then
            Return Nothing
        End If

        Return IntradayItems.First.Date
    End Function
End Class
