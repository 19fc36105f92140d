' Turns one quotes time series, fetched from the server as JSON, into delimited text for a
' worksheet. GetServerData builds the request URL and passes it, with this instance, to
' GetDataCallBack. DataCallBack parses the JSON into TSQuotesJSonModel, picks the currency, stores
' Prices, filters them by frequency and sets Status. WriteVerticalTs then appends dated rows to a
' temporary file, and GetHorizontalLine returns the value for one requested date. Both build
' fields through GetLine and GetBasicLine, whose columns follow the quotes mode (QSA, QFA or
' QSNA); GetTSHeader writes the matching headers.
Imports System.ComponentModel
Imports System.Globalization
Imports Newtonsoft.Json

Public Class TSQuotes
    Inherits clsOneTsJaltarel

    Public Sub New(ByVal parent As ClsTimeSeries)
        MyBase.New(parent)
    End Sub

    ''' <summary>
    ''' GetIndexItem's backward search finds the nearest earlier price only if dates rise with the
    ''' index.
    ''' </summary>
    Public Prices As List(Of PriceParis)

    Private Shared ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger("TSQuotes")

    Public Overrides Sub WriteVerticalTs(myTmpFile As String)
        Try

            Dim str As String = GetHeader(Nothing)
            ' A failed or unrequested series still writes one line, the header plus two empty
            ' fields.
            If IsDataComError OrElse Status = StatusEnum.NoRequestDone Then
                My.Computer.FileSystem.WriteAllText(myTmpFile, str & Divider & Divider & vbCrLf, True)
                Return
            End If

            Dim bdr As New System.Text.StringBuilder()

            Dim minDate As DateTime = TSOptions.QuotesMinDate
            Dim lmaxDate As DateTime = TSOptions.MaxDate

            Dim idx, idxFrom, idxTo As Integer
            Dim idxVerticalTo As Integer
            Dim isLastIntraday As Boolean = False
            ' With LastIntraday the range goes one index past the last price, for the intraday
            ' row. For example, 3 prices give absulutValue 3, so i = 3 reuses Prices(2), and
            ' MaxDate is used for the date check.
            Dim absulutValue As Integer = If(TSOptions.LastIntraday, Prices.Count, Prices.Count - 1)
            SetOrderIteration(idxFrom, idxTo, idx, absulutValue) 'This function set from which idx to whictIdx and the incremental value

            For i As Integer = idxFrom To idxTo Step idx
                Dim currentDate As Date
                If TSOptions.LastIntraday = True And i = absulutValue And Prices.Count = absulutValue Then
                    ' With no prices, the extra step would need Prices(-1), so it is skipped.
                    If absulutValue = 0 Then Continue For
                    currentDate = lmaxDate
                    idxVerticalTo = i - 1
                    isLastIntraday = True
                Else
                    currentDate = Prices(i).Date
                    idxVerticalTo = i
                    isLastIntraday = False
                End If

                ' For the intraday row the tested date is MaxDate itself, so it never fails the
                ' upper bound.
                If currentDate < minDate OrElse currentDate > lmaxDate Then Continue For

                Dim lineValue As Object = GetLine(idxVerticalTo, False, isLastIntraday)
                If lineValue Is Nothing Then Continue For

                bdr.Append(str & Divider)

                bdr.Append(lineValue)
                bdr.Append(vbCrLf)
                ' Text is flushed in chunks of just over 3900 characters; the write after the loop
                ' appends the remainder.
                If (bdr.Length > 3900) Then
                    My.Computer.FileSystem.WriteAllText(myTmpFile, bdr.ToString, True)
                    bdr = New System.Text.StringBuilder()
                End If

            Next
            My.Computer.FileSystem.WriteAllText(myTmpFile, bdr.ToString, True)
        Catch ex As Exception
            Log.Error("WriteVerticalTs", ex)
        End Try
    End Sub

    Public Overrides Sub GetServerData()
        Dim strURL As String = BuildQueryString(SerieType, Code, parent.GetResquestStartDate)

        ' An empty URL means there is nothing to request, so only Status is set.
        If strURL = "" Then
            Status = StatusEnum.NoRequestDone
            Return
        End If

        GetDataCallBack(strURL, Me)
    End Sub

    Public Sub DataCallBack(ByVal Res As Integer, ByVal OutRange As Object)
        Try
            ' A negative result code is thrown so that the catch marks the series NoRequestDone,
            ' the same as a parse failure.
            If Res < 0 Then Throw New ClsSydatixException("Internet Down!")

            Dim model As TSQuotesJSonModel = JsonConvert.DeserializeObject(Of TSQuotesJSonModel)(OutRange(0, 0))
            If Not IsNothing(model) Then

                setData(model)
                TSName = model.Name
                TSName = TSName.Replace("@", "a")

                ' Currency is taken from the model first, then from a Name that is a valid
                ' currency code; otherwise it is left empty.
                If Not IsNothing(model.Currency) Then
                    OriginalTSCurrency = model.Currency
                ElseIf IsValidCurrencyCode(model.Name) Then
                    OriginalTSCurrency = model.Name
                Else
                    OriginalTSCurrency = Nothing
                End If

                Prices = model.Prices
                ' FilterFrequency reads and replaces Prices, so Prices must be assigned first.
                FilterFrequency()
                Status = StatusEnum.OK
                IsDataComError = False
            Else
                Status = StatusEnum.NoRequestDone
            End If
        Catch ex As Exception
            Status = StatusEnum.NoRequestDone
            Log.Error("GetServerData", ex)
        End Try
    End Sub

    Public Overrides Function GetFirtResultDate() As Date
        Try
            If IsNothing(Prices) OrElse Not Prices.Any Then
                ' Date.MaxValue means no data, both for a missing or empty list and on any error.
                Return Date.MaxValue
            End If
            Return Prices.First.Date
        Catch ex As Exception
            Return Date.MaxValue
        End Try
    End Function

    Friend Overrides Function GetHorizontalLine(dtPoint As Date, Optional ByVal myTsCode As String = Nothing) As String
        ' GetIndexItem returns -1 only for a missing or empty list.
        Dim idx As Integer = GetIndexItem(dtPoint)
        If idx < 0 Then
            ' With no prices, a USD series asked for in USD output yields "1" instead of an empty
            ' line.
            If ModExtensions.IsNotNothing(myTsCode) AndAlso ModExtensions.IsNotNothing(TSOutputCurrency) AndAlso TSOutputCurrency.Equals(myTsCode) AndAlso myTsCode.Equals("USD") Then
                Return "1"
            Else
                Return GetEmptyLine()
            End If
        End If
        ' The gap in days between the requested date and the price used. For example, with a
        ' padding limit of 3, a request on day 10 and the latest price on day 8, ts is 2, so the
        ' day 8 line is returned. A gap of 4, or a negative gap when the first price is later,
        ' gives an empty line.
        Dim ts As Integer = dtPoint.Subtract(Prices(idx).Date).Days
        If ts < 0 OrElse ts > TSOptions.MaxDaysBackPadding Then Return GetEmptyLine()
        Return GetLine(idx, IgnoreFullDataFields(ts), False)
    End Function

    Private Function GetLine(ByVal idx As Integer, Optional hasPadding As Boolean = False, Optional ByVal isLastIntraday As Boolean = False) As Object

        Dim line As String = GetBasicLine(idx, hasPadding)
        If IsVertical() Then
            ' The intraday row is dropped when padding is 0, or when its price is older than today
            ' minus MaxDaysBackPadding. For example, with padding 5, a price 7 days old returns
            ' Nothing.
            If isLastIntraday = True And (parent.TSOptions.MaxDaysBackPadding = 0) Then
                Return Nothing
            ElseIf isLastIntraday = True And (parent.TSOptions.MaxDaysBackPadding <> 0) Then
                Dim intradayProcessedDate As Date = Prices(idx).Date
                Dim MaxDateBackRangeIntraday As Date = Date.Today.AddDays(-1 * parent.TSOptions.MaxDaysBackPadding)
                If intradayProcessedDate < MaxDateBackRangeIntraday.Date Then
                    Return Nothing
                End If
            End If
            ' The intraday row is stamped with today's date; other rows carry their own price
            ' date.
            line = If(isLastIntraday = False, ConvertDate(Prices(idx).Date) & Divider & line, ConvertDate(Date.Today.Date) & Divider & line)
            If "QSNA".Equals(TsMode) Then line &= Divider & Prices(idx).Adjust
            ' QSNA rows carry the adjustment and, outside LOCAL display, the currency rate; every
            ' other case ends with the output currency code.
            If "QSNA".Equals(TsMode) AndAlso Not "LOCAL".Equals(TSOptions.CurrencyToDisplay) Then
                line &= Divider & GetCurrencyRate(idx)
            Else
                line &= Divider & TSOutputCurrency
            End If
        End If
        Return line
    End Function

    Private Function GetCurrencyRate(idx As Integer) As Double
        If "GBX".Equals(MarketCurrency, IgnoreCase) Then
            ' For GBX markets the rate is multiplied by 100, so 0.0125 becomes 1.25.
            Return (Prices(idx).CurrencyRate * 100)
        Else
            Return Prices(idx).CurrencyRate.Value
        End If
    End Function

    Friend Function GetBasicLine(ByVal idx As Integer, hasPadding As Boolean) As String
        ' Numbers are written with the invariant culture, so the decimal separator is always a
        ' period whatever the locale.
        Dim close As Double? = GetCentsAdjust(Prices(idx).Close)
        If "QFA".Equals(TsMode) Then
            Dim dblOpen As Double? = GetCentsAdjust(Prices(idx).Open)
            Dim dblHigh As Double? = GetCentsAdjust(Prices(idx).High)
            Dim dblLow As Double? = GetCentsAdjust(Prices(idx).Low)
            ' QFA gives five fields: open, high, low, close and volume. With hasPadding set, every
            ' field except close becomes DefValue, and so does any missing field.
            Return (If(Not hasPadding AndAlso Not IsNothing(dblOpen), If(ModExtensions.IsNotNothing(dblOpen), Convert.ToDouble(dblOpen, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture), dblOpen), DefValue)) & _
                   Divider & _
                   (If(Not hasPadding AndAlso Not IsNothing(dblHigh), If(ModExtensions.IsNotNothing(dblHigh), Convert.ToDouble(dblHigh, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture), dblHigh), DefValue)) & _
                   Divider & _
                   (If(Not hasPadding AndAlso Not IsNothing(dblLow), If(ModExtensions.IsNotNothing(dblLow), Convert.ToDouble(dblLow, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture), dblLow), DefValue)) & _
                   Divider & _
                   (If(ModExtensions.IsNotNothing(close), Convert.ToDouble(close, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture), close)) & _
                   Divider & _
                   (If(hasPadding OrElse IsNothing(Prices(idx).Volume), DefValue, Prices(idx).Volume))
        End If
        Return If(ModExtensions.IsNotNothing(close), Convert.ToDouble(close, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture), close)
    End Function

    Private Function GetIndexItem(dtPoint As Date) As Integer
        If IsNothing(Prices) Then Return -1
        Dim idx As Integer = Prices.Count - 1
        ' Stopping at 0 returns index 0 even when its date is later; GetHorizontalLine catches
        ' this as a negative gap.
        While idx > 0 AndAlso Prices(idx).Date > dtPoint
            idx -= 1
        End While
        Return idx
    End Function

    Private Function GetEmptyLine() As String
        ' Five DefValue fields match the five QFA columns.
        If "QFA".Equals(TsMode) Then Return DefValue & Divider & DefValue & Divider & DefValue & Divider & DefValue & Divider & DefValue
        Return DefValue
    End Function

    Public Function GetTSHeader() As String
        Dim bdr = New Text.StringBuilder()
        Dim CurrencyString As String = ""

        ' MultiTable 1 tags each price column with the output currency, for example "Close Price
        ' (EUR)".
        If TSOptions.QuotesMultiTable = 1 Then CurrencyString = " (" & GetOutputCurrency() & ")"

        If TSOptions.QuotesModel = "QSA" Then
            bdr.Append("Close Price" & CurrencyString & Divider)
        ElseIf TSOptions.QuotesModel = "QFA" Then
            bdr.Append("Open Price" & CurrencyString & Divider)
            bdr.Append("High Price" & CurrencyString & Divider)
            bdr.Append("Low Price" & CurrencyString & Divider)
            bdr.Append("Close Price" & CurrencyString & Divider)
            bdr.Append("Volume" & Divider)
        ElseIf TSOptions.QuotesModel = "QSNA" Then
            bdr.Append("Close Price" & CurrencyString & Divider)
            If TSOptions.CurrencyToDisplay <> "LOCAL" Then
                bdr.Append("Adjustment Factor" & Divider)
            End If
        End If

        ' MultiTable 2 adds a leading Date column and a trailing Currency column, named Currency
        ' Rate for QSNA outside LOCAL display. CurrencyString is empty here because it is only set
        ' for MultiTable 1.
        If (TSOptions.QuotesMultiTable = 2) Then
            bdr.Insert(0, "Date" & Divider)
            bdr.Append("Currency")
            If (TSOptions.QuotesModel = "QSNA" AndAlso TSOptions.CurrencyToDisplay <> "LOCAL") Then
                bdr.Append(" Rate" & CurrencyString)
            End If

        End If
        Return bdr.ToString
    End Function

    Private Sub FilterFrequency()
        Try
            ' Daily frequency keeps every price. On an error, Prices stays unfiltered.
            If TSOptions.IsQuoteRequest And TSOptions.Frequency <> FrequencyEnum.Daily Then
                Dim freqFilter = New FrequencyFilter(TSOptions)
                Prices = freqFilter.GetFilteredElements(Prices)
            End If
        Catch ex As Exception
            Log.Error("FilterFrequency", ex)
        End Try
    End Sub

    Private Function GetCentsAdjust(value As Double?) As Double?
        ' For example, 1234 becomes 12.34, and Nothing passes through unchanged.
        If CentsAdjust AndAlso Not IsNothing(value) Then
            Return value / 100
        End If
        Return value
    End Function

End Class

''' <summary>
''' Shape of the quotes JSON response, mapped through the JsonProperty names.
''' </summary>
Public Class TSQuotesJSonModel

    <JsonProperty("currencyRequired")> Public CurrencyRequired As String

    <JsonProperty("name")> Public Name As String

    <JsonProperty("prices")> Public Prices As List(Of PriceParis)

    <JsonProperty("currencyOriginal")> Public CurrencyOriginal As String

    <JsonProperty("companyCode")> Public CompanyCode As String

    Public ReadOnly Property Currency As String
        Get
            ' CurrencyRequired is used unless it is blank; for example, "" and "GBP" give "GBP".
            Return If(String.IsNullOrWhiteSpace(CurrencyRequired), CurrencyOriginal, CurrencyRequired)
        End Get
    End Property


End Class
