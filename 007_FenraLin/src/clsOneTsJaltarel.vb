' Loads one time series from a web server and turns its rows into delimited text for output.
' GetServerData builds the request with BuildQueryString, fetches a two-dimensional DataTable and
' reads the series name and currency from its first row. formatAndAdjustColumns must then run
' exactly once to turn cells into dates and numbers and apply scale factors, after which
' WriteVerticalTs and GetHorizontalLine render rows. A separate path reads a late-bound JSON
' object given to setData, where getPoint finds the latest price on or before a date by binary
' search. GetTSInstance chooses which class to create for a data type.
Imports System.Globalization
Imports log4net

Public Class clsOneTsJaltarel
    Inherits ClsOneTS
    '===========================================================================================================================
    Shared ReadOnly Log As ILog = LogManager.GetLogger("clsOneTsJaltarel")
    ''' <summary>
    ''' Set once by formatAndAdjustColumns, which throws if it is already True; WriteVerticalTs only
    ''' logs a warning when it is still False.
    ''' </summary>
    Public formatAndAdjustColumnsDone As Boolean
    ''' <summary>
    ''' Set by GetServerData when row 0 carries the "20000" marker; formatAndAdjustColumns then
    ''' starts converting at row 1 so that header row is left as it is.
    ''' </summary>
    Public UseMemCache As Boolean = False
    '===========================================================================================================================
    Protected Sub New(ByVal parent As ClsTimeSeries)
        Me.DataTable = Nothing
        Me.IsDataComError = False
        Me.Status = 0
        Me.parent = parent
        formatAndAdjustColumnsDone = False
    End Sub
    ''' <summary>
    ''' Kept between BuildQueryString calls, so a session id is only fetched again when none is held
    ''' or it is empty.
    ''' </summary>
    Private mySID As ClsSID
    ''' <summary>
    ''' Read late-bound: it must expose a prices list whose items have Date, Close, open, high, low
    ''' and volume members, sorted by ascending Date for DateArraySearch.
    ''' </summary>
    Private JSonDataTable As Object
    ''' <summary>
    ''' Stores the reference as given; getPoint and DateArraySearch read from it and return Nothing
    ''' or -1 while it is unset.
    ''' </summary>
    Public Sub setData(myData As Object)
        JSonDataTable = myData
    End Sub
    Public Overrides Function getPoint(thisDate As Date, MaxDaysBackPadding As Integer, fmt As tsFormat) As Object
        Dim dayFound As Object
        Dim theDateT As Object = Nothing
        Dim theDate As Integer = 0
        ' DateArraySearch returns the exact match or the closest earlier index, but returns 0 when
        ' the date is before every price, which the check on idx = 0 further down catches.
        Dim idx As Integer = DateArraySearch(thisDate)
        If idx < 0 Then
            Return Nothing
        End If
        Try
            ' An empty prices list makes this index raise, and the catch returns Nothing.
            theDateT = JSonDataTable.prices(idx)
            If JSonDataTable.prices.Count < 1 Then
                Return Nothing
            End If
            ' Whole days between the found price and the requested date; 0 means an exact match.
            ' With padding 3, a request on day 10 against a price on day 6 gives 4 and returns
            ' Nothing.
            theDate = DateDiff(DateInterval.Day, CDate(theDateT.Date), thisDate)

            If theDate > MaxDaysBackPadding Then
                Return Nothing
            End If

        Catch ex As Exception
            Return Nothing
        End Try
        If idx = 0 And theDateT.Date > thisDate Then
            Return Nothing
        End If


        If fmt = tsFormat.tsfmtLast Then
            If Me.CentsAdjust Then
                Return theDateT.Close * 0.01
            Else
                Return theDateT.Close
            End If
        Else
            ' Order is open, high, low, close, volume; on a padded (non-exact) day only the close
            ' is carried and the other slots stay Nothing.
            dayFound = New Object() {If(theDate = 0, theDateT.open, Nothing), If(theDate = 0, theDateT.high, Nothing), If(theDate = 0, theDateT.low, Nothing), theDateT.close, If(theDate = 0, theDateT.volume, Nothing)}
            ' Only Double slots are scaled, so Nothing slots and the volume at index 4 keep their
            ' values.
            If Me.CentsAdjust Then
                Try
                    If (TypeOf (dayFound(0)) Is Double) Then
                        dayFound(0) = dayFound(0) * 0.01
                    End If
                    If (TypeOf (dayFound(1)) Is Double) Then
                        dayFound(1) = dayFound(1) * 0.01
                    End If
                    If (TypeOf (dayFound(2)) Is Double) Then
                        dayFound(2) = dayFound(2) * 0.01
                    End If
                    If (TypeOf (dayFound(3)) Is Double) Then
                        dayFound(3) = dayFound(3) * 0.01
                    End If
                Catch ex As Exception

                End Try
            End If
            Return dayFound
        End If
    End Function

    Public Overrides Sub WriteVerticalTs(ByVal myTmpFile As String)
        Dim strRetData As String = ""
        Dim i As Integer, imin As Integer, imax As Integer, iinc As Integer

        Try
            ' Exit Sub here leaves the Try before the final write, so nothing is appended to the
            ' file for a failed or empty series.
            If Me.IsDataComError = True OrElse Me.Status = EStatus.NoData Then
                Exit Sub
            End If
            If Me.formatAndAdjustColumnsDone = False Then
                Log.Warn("At that time, we should have done the formatAndAdjustColumns already. (WriteVerticalTs)")
            End If

            ' SetOrderIteration supplies the bounds and step, so rows may be written in either
            ' direction over DataTable.
            SetOrderIteration(imin, imax, iinc, UBound(Me.DataTable))
            For i = imin To imax Step iinc
                ' With the memory cache on, the "20000" marker row at the top is not data and is
                ' skipped.
                If ModInit.UserProfile.MemCache Then
                    If Me.DataTable(i, 0).ToString = "20000" Then
                        Continue For
                    End If
                End If

                Try
                    ' Rows before the minimum quote date are dropped; a cell that cannot be
                    ' compared is logged and skipped rather than ending the loop.
                    If Me.DataTable(i, 0) < TSOptions.QuotesMinDate Then
                        Continue For
                    End If
                Catch ex As Exception
                    Log.Warn(ex.Message, ex)
                    Continue For
                End Try

                ' The name is resolved once and stored in TSName; when the instrument lookup finds
                ' nothing, the code itself is used.
                If IsNothing(Me.TSName) Then
                    Dim inst As ClsCompany = GetInstrumentDetails(Me.Code, True, Nothing)
                    If IsNothing(inst) Then
                        Me.TSName = Me.Code
                    Else
                        Me.TSName = inst.Name
                    End If

                End If

                strRetData += GetHeader(Nothing)


                ' With a column selection on the parent, only those columns are written, in that
                ' order; otherwise every column is. Each value is prefixed by Divider, so the row
                ' text begins with one.
                If Not IsNothing(Me.parent.ColumnIndex) Then
                    For j As Integer = 0 To UBound(Me.parent.ColumnIndex)
                        ' Date cells are converted in place in DataTable, so later readers of this
                        ' row see the converted value.
                        If TypeName(Me.DataTable(i, Me.parent.ColumnIndex(j))) = "Date" Then Me.DataTable(i, Me.parent.ColumnIndex(j)) = Me.ConvertDate(Me.DataTable(i, Me.parent.ColumnIndex(j)))
                        Dim colValue As Double
                        Dim tmp As String
                        If TypeOf (Me.DataTable(i, Me.parent.ColumnIndex(j))) Is Double Then
                            colValue = Convert.ToDouble(Me.DataTable(i, Me.parent.ColumnIndex(j)))
                            tmp = colValue.ToString(System.Globalization.CultureInfo.InvariantCulture)
                        Else
                            tmp = Me.DataTable(i, Me.parent.ColumnIndex(j))
                        End If
                        strRetData = strRetData + Me.Divider + tmp
                    Next
                Else
                    For j As Integer = 0 To UBound(Me.DataTable, 2)
                        If TypeName(Me.DataTable(i, j)) = "Date" Then Me.DataTable(i, j) = Me.ConvertDate(Me.DataTable(i, j))
                        Dim colValue As Double
                        Dim tmp As String
                        If TypeOf (Me.DataTable(i, j)) Is Double Then
                            colValue = Convert.ToDouble(Me.DataTable(i, j))
                            tmp = colValue.ToString(System.Globalization.CultureInfo.InvariantCulture)
                        Else
                            tmp = Me.DataTable(i, j)
                        End If
                        strRetData = strRetData + Me.Divider + tmp
                    Next
                End If
                strRetData += vbNewLine
                ' The buffer is appended to the file whenever it passes 3900 characters, which
                ' keeps the string short; the write after the loop appends what remains, even
                ' after a logged exception.
                If Len(strRetData) > 3900 Then
                    My.Computer.FileSystem.WriteAllText(myTmpFile, strRetData, True)
                    strRetData = ""
                End If
            Next i
        Catch ex As Exception
            Log.Error(ex)
        End Try

        My.Computer.FileSystem.WriteAllText(myTmpFile, strRetData, True)
    End Sub

    ''' <summary>
    ''' Runs a binary search on the tradeinfo property of the JSONResponse to the searchdate. and returns its index
    ''' </summary>
    ''' <param name="SearchDate">the date to get data on</param>
    ''' <returns>the index in the array or -1</returns>
    ''' <remarks>if searchdate is greater than the most recent date, it will return -1</remarks>
    Private Function DateArraySearch(ByRef SearchDate As Date) As Integer
        ' Expects prices ascending by Date. Example with five dates d0..d4 and a search between d2
        ' and d3: the step starts at 8 and shrinks to 4 (d4 is later, stay at 0), then 2 (d2 is
        ' earlier, move to 2), then 1 (d3 is later, stay), and 2 is returned.
        Dim itemCount, stepSize, startIndex As Integer
        Dim lookat As Date
        If IsNothing(JSonDataTable) Then
            Return -1
        End If
        ' An empty list gives -1 here; the loops then do nothing and 0 is returned, which getPoint
        ' handles.
        itemCount = (JSonDataTable.prices.Count - 1)

        stepSize = 1
        Do Until stepSize > itemCount 'get the smallest power of two that is greater than the last index
            stepSize = stepSize * 2
        Loop

        Try
            startIndex = 0
            Do Until stepSize <= 1
                stepSize = stepSize / 2 'halve the step size each time

                ' Keeps the probe index within the last element when the count is not a power of
                ' two.
                Do Until (startIndex + stepSize) <= itemCount 'this check handles variations in array size. is not an exact science and performs a granular fine tune to try and center the search on the center of the array
                    stepSize = stepSize / 2 'if step size is bigger than the array bounds then try a smaller one 
                Loop

                lookat = JSonDataTable.prices(startIndex + stepSize).Date

                If SearchDate = lookat Then 'data found
                    Return (startIndex + stepSize) 'exit the function returning this number
                ElseIf SearchDate > lookat Then 'step up
                    startIndex = startIndex + stepSize 'increase the index / center by the step size as it can only be incremented in the future up step
                End If
            Loop

        Catch ex As Exception
            Log.Error("DateArraySearch", ex)
            Return -1
        End Try

        'no exact match: return the closest lower index
        Return startIndex
    End Function
    ''' <summary>
    ''' turns the dates into consistant comparable dates 
    ''' </summary>
    ''' <param name="item">the date</param>
    ''' <returns>the date in datetime format with day only, so no hours / minutes etc</returns>
    ''' <remarks>strips the time off the date and returns just yyMMdd so search can compare the days for equality and handles :
    ''' items formatted as dates with time elements added and formatted in ios form</remarks>
    Private Function GetDateForDateArraySearch(ByVal item As Object) As DateTime
        Dim tmp As DateTime
        ' A DateTime passes through unchanged; anything else must be an exact yyyyMMdd string in
        ' the invariant culture, or ParseExact throws.
        If item.GetType Is GetType(DateTime) Then
            Return item
        Else
            tmp = DateTime.ParseExact(item, "yyyyMMdd", CultureInfo.InvariantCulture)
        End If
        Return tmp
    End Function
    Function BuildQueryString(ByVal mySerieType As Integer, ByVal myCode As String, ByVal startDate As Object) As String
        ' The empty string is the signal GetServerData turns into the NoData status, so no request
        ' is made for these series types.
        If mySerieType = EserieType.eSyntheticCurve OrElse mySerieType = EserieType.estNotUsed Then
            Return ""
        End If
        Dim retValue As String

        ' A missing or empty session id is replaced by a new ClsSID; if that one is also empty, no
        ' query can be built and an exception is raised.
        If IsNothing(Me.mySID) OrElse mySID.GetSID = "" Then
            Me.mySID = New ClsSID
        End If

        If mySID.GetSID = "" Then
            Throw New ClsSydatixException("Cannot retrieve SID from server !")
        End If
        retValue = ModInit.UserProfile.RootUrl & "sembis?cmd=timeseries&code="

        Dim myValidcode As String
        ' Series types not listed here append no code or type, leaving the query with an empty
        ' code value.
        Select Case mySerieType
            Case EserieType.esGlobalTicker
                retValue += ModCommon.EncodeURL(myCode, True) & "&type=C"
                retValue += "&view=" + TSOptions.QuotesModel
            Case EserieType.esIndex
                ' For indices a trailing parenthesised part is cut, so "ABC (XYZ)" is sent as
                ' "ABC".
                If InStr(myCode, "(") > 0 Then
                    myValidcode = Trim(Left(myCode, InStr(myCode, "(") - 1))
                Else
                    myValidcode = Trim(myCode)
                End If
                retValue += ModCommon.EncodeURL(myValidcode, True) & "&type=I"
                retValue += "&view=" + TSOptions.QuotesModel

            Case EserieType.esSecurityID
                myValidcode = myCode
                retValue += ModCommon.EncodeURL(myValidcode, True) & "&type=S"
                retValue += "&view=" + TSOptions.QuotesModel
            Case EserieType.estRates
                myValidcode = myCode
                retValue += ModCommon.EncodeURL(myValidcode, True) & "&type=R"
                retValue += "&view=FXH"
        End Select
        ' Frequency "E" and the daily quotes type are both requested as daily data.
        If TSOptions.QuotesFreq = "E" OrElse TSOptions.DataType = DataTypeEnum.QuotesDaily Then
            retValue += "&freq=D"
        Else
            retValue += "&freq=" & TSOptions.QuotesFreq
        End If


        ' Without a start date the server picks the beginning; the end defaults to yesterday in
        ' yyyyMMdd form.
        If startDate IsNot Nothing Then
            retValue += "&beg=" & ModCommon.FromDate2ISO(startDate)
        End If
        If TSOptions.QuotesMaxDate Is Nothing Then
            retValue += "&end=" & Format(Today.AddDays(-1), "yyyyMMdd")
        Else
            retValue += "&end=" & ModCommon.FromDate2ISO(Me.TSOptions.MaxDate)
        End If
        retValue += "&sid=" & mySID.GetSID
        ' A currency is only requested when one other than LOCAL, LOC or empty is chosen, so the
        ' server otherwise answers in the series' own currency.
        If Me.TSOptions.CurrencyToDisplay <> "LOCAL" And Me.TSOptions.CurrencyToDisplay <> "LOC" And Me.TSOptions.CurrencyToDisplay <> "" Then
            retValue += "&cur=" & Me.TSOptions.CurrencyToDisplay
        End If
        If ModInit.UserProfile.MemCache Then
            retValue += "&mcache=yes"
        End If
        retValue += "&format=json"
        Return retValue
    End Function

    Public Overrides Sub GetServerData()
        Dim myQs As String
        Dim DdeData As Object = Nothing

        Program.SetThreadName("TimeSerie_" & Code)
        Dim ierr As Integer
        ' The start date comes from the parent series, which fixes how much history is requested.
        myQs = BuildQueryString(SerieType, Code, parent.GetResquestStartDate())
        If myQs = "" Then
            Status = EStatus.NoData
            Exit Sub
        End If
        ' The request is made three times; only the result of the last call decides the error
        ' state and fills DdeData.
        For i = 1 To 3
            ierr = GetDataFromServer(myQs, DdeData)
        Next i
        If ierr < 0 Then
            IsDataComError = True
            Exit Sub
        End If
        DataTable = DdeData

        ' In the memory cache layout row 0 is a header: column 2 holds the name and column 3 the
        ' currency, where the text "null" becomes empty. With fewer than four columns the method
        ' returns before Status is set.
        If DataTable(0, 0) = "20000" Then
            UseMemCache = True

            If UBound(DataTable, 2) < 3 Then Return
            TSName = DataTable(0, 2)
            OriginalTSCurrency = DataTable(0, 3)
            If OriginalTSCurrency.Equals("null") Then OriginalTSCurrency = ""
        Else
            ' In the normal layout the currency sits in the last column of row 0; security ID and
            ' rates series leave OriginalTSCurrency unchanged.
            If SerieType <> EserieType.esSecurityID AndAlso SerieType <> EserieType.estRates Then
                OriginalTSCurrency = DataTable(0, UBound(DataTable, 2))
            End If
        End If

        ' A first cell of "-1" marks a server side error; Status is still set to DataFetched, so
        ' callers check IsDataComError first.
        If TypeOf (DataTable(0, 0)) Is String Then
            If DataTable(0, 0) = "-1" Then
                IsDataComError = True
            End If
        End If

        Status = EStatus.DataFetched
    End Sub

    Public Overrides Function GetFirtResultDate() As Date
        Dim fromDate, dateAtTheEnd As Date
        Try

            ' The cached layout starts at row 1 to skip its header row. Cells may already be dates
            ' or still be ISO text, which is converted through the day-month-year form.
            If ModInit.UserProfile.MemCache Then
                If IsDate(DataTable(1, 0)) = True Then
                    fromDate = DataTable(1, 0)
                    dateAtTheEnd = DataTable(UBound(DataTable), 0)
                Else
                    fromDate = ModInit.ConvertToDateSerial(ConvertIsoDateToDmy(DataTable(1, 0)))
                    dateAtTheEnd = ModInit.ConvertToDateSerial(ConvertIsoDateToDmy(DataTable(UBound(DataTable), 0)))
                End If
            Else
                If IsDate(DataTable(0, 0)) = True Then
                    fromDate = DataTable(0, 0)
                    dateAtTheEnd = DataTable(UBound(DataTable), 0)
                Else
                    fromDate = ModInit.ConvertToDateSerial(ConvertIsoDateToDmy(DataTable(0, 0)))
                    dateAtTheEnd = ModInit.ConvertToDateSerial(ConvertIsoDateToDmy(DataTable(UBound(DataTable), 0)))
                End If
            End If
            ' Taking the earlier of the first and last row dates gives the same answer whichever
            ' way the server sorted the rows.
            If fromDate > dateAtTheEnd Then
                Return dateAtTheEnd
            Else
                Return fromDate
            End If
        Catch ex As IndexOutOfRangeException
            Return fromDate
        Catch ex As Exception
            Log.Error(ex)
            Exit Function
        End Try
        Return Nothing
    End Function
    Public Overrides Sub formatAndAdjustColumns(ByRef ColumnType() As String)
        If IsDataComError = True OrElse Me.Status = EStatus.NoData OrElse IsNothing(Me.DataTable) Then
            Exit Sub
        End If
        ' Scaling must not be applied twice, so a second call throws. The flag is set before any
        ' work, so a call that fails part way still cannot be repeated.
        If Me.formatAndAdjustColumnsDone = True Then
            Log.Error("Trying to format And Adjust Columns again")
            Throw New Exception("ERROR: Trying to format And Adjust Columns again")
        End If
        Me.formatAndAdjustColumnsDone = True
        Dim i, j, posNOCENT, posNCNAV As Integer
        posNOCENT = -1
        posNCNAV = -1
        Dim tmpCurrency As String = OriginalTSCurrency

        Dim mv_Data As Array
        ' Arrays are reference types, so every change to mv_Data is made in DataTable itself.
        mv_Data = DataTable
        Dim rowStart As Integer
        ' Header rows of the cached layout and of baskets are left unconverted.
        If UseMemCache OrElse SerieType = EserieType.estBasket Then
            rowStart = 1
        Else
            rowStart = 0
        End If
        Dim typeUboundDimensionOne, dataUBoundDimensionTwo As Integer
        typeUboundDimensionOne = UBound(ColumnType)
        dataUBoundDimensionTwo = UBound(mv_Data, 2)
        ' Only as many columns as both the type list and the data hold are converted.
        If typeUboundDimensionOne > dataUBoundDimensionTwo Then
            Log.DebugFormat("Limit Reduction --- ColumnType: '{0}', OutPutRange: {1}", typeUboundDimensionOne, dataUBoundDimensionTwo)
            typeUboundDimensionOne = dataUBoundDimensionTwo
        End If
        For i = rowStart To UBound(mv_Data, 1)
            Try
                For j = 0 To typeUboundDimensionOne
                    ' Non-breaking space markup, empty text, a bare ChrW(160) and "#NA" all become
                    ' the default value before the type conversion.
                    If TypeOf (mv_Data(i, j)) Is String Then
                        If UCase(mv_Data(i, j)) = "&NBSP;" Then  ' removes the null columns
                            mv_Data(i, j) = TSOptions.DefaultValue
                        End If

                        If mv_Data(i, j) = "" Then
                            mv_Data(i, j) = TSOptions.DefaultValue
                        End If
                        If mv_Data(i, j) = ChrW(160) Then 'ChrW(160)  = &nbsp;
                            mv_Data(i, j) = TSOptions.DefaultValue
                        End If
                        If mv_Data(i, j) = "#NA" Then
                            mv_Data(i, j) = TSOptions.DefaultValue
                        End If
                    End If
                    ' D turns ISO text into a Date; N, NC, R and A turn numeric text into Double.
                    ' R and A also record their column as the scale column and the NAV factor
                    ' column; with several such columns the last one wins.
                    Select Case ColumnType(j)
                        Case "D"
                            Dim mv_DateDate As Date
                            mv_DateDate = ModInit.ConvertToDateSerial(ModCommon.ConvertIsoDateToDmy(mv_Data(i, j)))
                            mv_Data(i, j) = mv_DateDate
                        Case "N", "NC"
                            If ModInit.EfIsNumeric(mv_Data(i, j)) = True Then
                                mv_Data(i, j) = Convert.ToDouble(mv_Data(i, j), System.Globalization.CultureInfo.InvariantCulture)
                            End If
                        Case "R"
                            posNOCENT = j
                            If ModInit.EfIsNumeric(mv_Data(i, j)) = True Then
                                mv_Data(i, j) = Convert.ToDouble(mv_Data(i, j), System.Globalization.CultureInfo.InvariantCulture)
                            End If
                        Case "A"
                            posNCNAV = j
                            If ModInit.EfIsNumeric(mv_Data(i, j)) = True Then
                                mv_Data(i, j) = Convert.ToDouble(mv_Data(i, j), System.Globalization.CultureInfo.InvariantCulture)
                            End If
                        Case "SC"
                            ' For a chosen display currency every row shows it. Otherwise blank
                            ' rows take the last currency seen above, starting from
                            ' OriginalTSCurrency, so "USD", blank, blank becomes "USD", "USD",
                            ' "USD".
                            If TSOptions.CurrencyToDisplay <> "LOCAL" AndAlso TSOptions.CurrencyToDisplay <> "LOCINF" Then
                                mv_Data(i, j) = TSOptions.CurrencyToDisplay
                            Else
                                If mv_Data(i, j) <> TSOptions.DefaultValue Then
                                    tmpCurrency = mv_Data(i, j)
                                Else
                                    mv_Data(i, j) = tmpCurrency
                                End If
                            End If

                    End Select
                Next j
            Catch ex As Exception
                Log.Warn(ex.Message, ex)
            End Try

        Next i

        ' This pass only runs when a scale column, a factor column or a cents adjustment applies,
        ' and it walks every row including a header row.
        If posNOCENT >= 0 OrElse posNCNAV >= 0 OrElse CentsAdjust Then
            For j = 0 To UBound(ColumnType)
                If ColumnType(j) = "NC" Then
                    For i = 0 To UBound(mv_Data, 1)
                        Try
                            ' Without an R column, cents adjusted NC values are divided by 100
                            ' (250 becomes 2.5); with one, each NC value is multiplied by that
                            ' row's R value (250 with 0.01 gives 2.5).
                            If posNOCENT < 0 Then
                                If Me.CentsAdjust Then
                                    If IsNumeric(mv_Data(i, j)) = True Then
                                        mv_Data(i, j) /= 100
                                    End If
                                End If
                            Else
                                If IsNumeric(mv_Data(i, j)) = True Then
                                    mv_Data(i, j) = mv_Data(i, j) * mv_Data(i, posNOCENT)
                                End If
                            End If
                        Catch ex As Exception
                            Log.Warn(ex.Message, ex)
                        End Try

                    Next i
                Else
                    ' NA values are converted here, then multiplied by the row's R value and, when
                    ' numeric, by its A value; 10 with R 0.01 and A 2 gives 0.2.
                    If ColumnType(j) = "NA" Then
                        For i = 0 To UBound(mv_Data, 1)
                            If ModInit.EfIsNumeric(mv_Data(i, j)) = True Then
                                Try
                                    mv_Data(i, j) = Convert.ToDouble(mv_Data(i, j), System.Globalization.CultureInfo.InvariantCulture)
                                    If posNOCENT >= 0 Then
                                        mv_Data(i, j) *= mv_Data(i, posNOCENT)
                                    End If
                                    If posNCNAV >= 0 Then
                                        If ModInit.EfIsNumeric(mv_Data(i, posNCNAV)) = True Then
                                            mv_Data(i, j) *= mv_Data(i, posNCNAV)
                                        End If
                                    End If
                                Catch ex As Exception
                                    Log.Warn(ex.Message, ex)
                                End Try
                            End If

                        Next i
                    Else
                        If ColumnType(j) = "SC" Then
                            If TSOptions.CurrencyToDisplay = "LOCAL" AndAlso CentsAdjust Then
                                ' display GBX like GBP
                                For i = 0 To UBound(mv_Data, 1)
                                    mv_Data(i, j) = "GBP"
                                Next i
                            End If
                        End If
                    End If
                End If
            Next j

            ' After the NC and NA columns have used it, the R column is multiplied by 100 so the
            ' rates shown match the adjusted currency.
            If CentsAdjust Then
                Try
                    For i = 0 To UBound(mv_Data, 1)
                        If ModInit.EfIsNumeric(mv_Data(i, posNOCENT)) = True Then
                            mv_Data(i, posNOCENT) *= 100
                        End If
                    Next i
                Catch ex As Exception
                    Log.Error("Currency GBX rate convertion", ex)
                End Try

            End If
        End If
    End Sub

    ''' <summary>
    ''' One horizontal cell group for dtLine, one cell per TSmy1Title. The row of DataTable dated on
    ''' or before dtLine, at most MaxDaysBackPadding days back, gives its value columns in order
    ''' after the date column; without such a row the cells take the default value. Without a
    ''' DataTable the JSON prices are read through getPoint.
    ''' </summary>
    Friend Overrides Function GetHorizontalLine(dtLine As Date, Optional myTsCode As String = Nothing) As String
        ' One cell per title, or a single cell when no titles are set; a failed or empty series
        ' fills them all with the default value.
        Dim nbCells As Integer = If(IsNothing(TSmy1Title), 1, TSmy1Title.Length)
        Dim cells As New List(Of String)
        If IsDataComError OrElse Status = EStatus.NoData Then Return String.Join(Divider, Enumerable.Repeat(DefValue, nbCells))

        If IsNothing(DataTable) Then
            Dim point As Object = getPoint(dtLine, TSOptions.MaxDaysBackPadding, tsFormat.tsfmtLast)
            ' Without a DataTable only the closing price for dtLine is returned, as one cell
            ' whatever nbCells is.
            Return If(IsNothing(point), DefValue, GetCellText(point))
        End If

        ' Linear scan, since the server rows may come in either date order; rows whose first cell
        ' is not a date (the "20000" marker row) are skipped.
        Dim idx As Integer = -1
        Dim rowDate As Date = Date.MinValue
        For i As Integer = 0 To UBound(DataTable, 1)
            If Not TypeOf DataTable(i, 0) Is Date Then Continue For
            Dim d As Date = DataTable(i, 0)
            If d <= dtLine AndAlso (idx < 0 OrElse d > rowDate) Then
                idx = i
                rowDate = d
            End If
        Next
        ' The nearest earlier row must lie within the padding: a Friday line against a Wednesday
        ' row is 2 days back, so padding 1 gives default cells.
        If idx < 0 OrElse dtLine.Subtract(rowDate).Days > TSOptions.MaxDaysBackPadding Then
            Return String.Join(Divider, Enumerable.Repeat(DefValue, nbCells))
        End If

        ' Column 0 holds the date, so value columns start at 1; titles beyond the data width get
        ' the default value.
        For j As Integer = 1 To nbCells
            If j > UBound(DataTable, 2) Then
                cells.Add(DefValue)
            Else
                cells.Add(GetCellText(DataTable(idx, j)))
            End If
        Next
        Return String.Join(Divider, cells)
    End Function

    ''' <summary>
    ''' Doubles use the invariant culture, so 1234.5 is written with a dot in any locale; Nothing
    ''' becomes DefValue.
    ''' </summary>
    Private Function GetCellText(ByVal value As Object) As String
        If IsNothing(value) Then Return DefValue
        If TypeOf value Is Double Then Return CDbl(value).ToString(CultureInfo.InvariantCulture)
        Return CStr(value)
    End Function

    ''' <summary>
    ''' loads the TSQuotes class to handle the assignment of JSON availability data cube 
    ''' </summary>
    ''' <param name="dataType">the data type eg Ratio / Daily / Corp Actions etc </param>
    ''' <param name="parent">The timeseries object</param>
    ''' <returns>the array proccessing class with primed data</returns>
    ''' <remarks>
    ''' This allows other teams to introduce their types and assign specific classes to handle the data without
    ''' risking the market data module 
    ''' </remarks>
    Friend Shared Function GetTSInstance(ByVal dataType As DataTypeEnum, parent As ClsTimeSeries) As clsOneTsJaltarel

        ' TSQuotes is returned through this base type, so it must derive from this class; every
        ' other data type uses this class as it is.
        Select Case dataType
            Case DataTypeEnum.QuotesDaily
                Return New TSQuotes(parent)
            'add a case statement if a class type is used for a different data type from the default
            Case Else
                Return New clsOneTsJaltarel(parent)
        End Select

    End Function

End Class
