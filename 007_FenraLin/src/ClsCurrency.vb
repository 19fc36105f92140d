Imports Lantetix.Excel.Common.Business
Imports Lantetix.Excel.Common.Utils.StringExtension

''' <summary>
''' Course Object
''' </summary>
''' <remarks></remarks>
Public Class ClsCurrency

    Private CurrencyCode As String
    ''' <summary>
    ''' Earliest date for which history is loaded. The far-future value means nothing is loaded, so
    ''' any requested date triggers a load.
    ''' </summary>
    Private curHistoryStartDate As Date = #12/31/9999#
    Private myTs As ClsTimeSeries
    ''' <summary>
    ''' Currencies keyed by code, shared by all instances and filled by the constructor.
    ''' LoadCurrency and GetCurRate read it under its own lock.
    ''' </summary>
    Private Shared CurrenciesCollection As New Dictionary(Of String, ClsCurrency)

    ''' <summary>
    ''' Consvert currency in cents like (GBx) to (GBP) and set the adjustment factor
    ''' cent currency => currency conversion
    ''' </summary>
    Public Shared CentsCurrencies = New Dictionary(Of String, String) From {{"GBX", "GBP"}, {"ZAC", "ZAR"}, {"ILA", "ILS"}}

    ''' <summary>
    ''' Rewrites a cents code to its main currency through ByRef; gbx becomes GBP and the function
    ''' returns True. Codes not in the table keep their original case and return False, as do null
    ''' and empty input.
    ''' </summary>
    Public Shared Function IsCentsAdjustmentCurrency(ByRef currEntry As String) As Boolean
        If String.IsNullOrEmpty(currEntry) Then
            Return False
        End If
        Try
            If CentsCurrencies.ContainsKey(UCase(currEntry)) Then
                currEntry = CentsCurrencies(UCase(currEntry))
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Return the reference to the existing currency if it exists,
    ''' Otherwise return a new currency object
    ''' </summary>
    ''' <param name="myCur"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Sub LoadCurrency(ByRef myCur As String, ByVal dateQuotation As Date)

        If IsNothing(myCur) Then Return
        ' Because myCur is ByRef, the caller also receives the converted code, such as GBP for
        ' GBX.
        IsCentsAdjustmentCurrency(myCur)
        If Not ModServerTables.IsValidCurrencyCode(myCur) Then
            Return
        End If

        Dim myCurrency As ClsCurrency
        SyncLock CurrenciesCollection
            If CurrenciesCollection.ContainsKey(myCur) Then
                myCurrency = CurrenciesCollection.Item(myCur)
            Else
                myCurrency = New ClsCurrency(myCur.ToUpper)
            End If
        End SyncLock

        ' Locks per currency, so loads of the same currency run one at a time while other
        ' currencies proceed.
        SyncLock myCurrency
            myCurrency.FillCurrencyRate(dateQuotation)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns a Double factor or the text #Err Rate. The factor is the source rate divided by the
    ''' target rate, with USD fixed at 1, then scaled for cents codes. Both rates must already be
    ''' loaded by LoadCurrency. A Nothing source, or equal codes such as GBX to GBX, returns 1.0.
    ''' </summary>
    Public Shared Function GetCurrencyConvertion(currencySource As String, currencyTarget As String, dateQuotation As Date)
        Dim convFactor As Double

        If IsNothing(currencySource) Then Return 1.0
        convFactor = 1

        currencySource = UCase(currencySource)
        currencyTarget = UCase(currencyTarget)

        If currencySource = currencyTarget Then Return 1.0
        'GBP100 -> GBP
        If CentsCurrencies.containsKey(currencySource) Then
            currencySource = CentsCurrencies(currencySource)
            ' GBX to GBP returns 0.01 at once. GBX to EUR continues, multiplying the GBP/EUR ratio
            ' by 0.01.
            If currencyTarget.Equals(currencySource) Then Return 0.01
            convFactor *= 0.01
        End If

        If CentsCurrencies.containsKey(currencyTarget) Then
            currencyTarget = CentsCurrencies(currencyTarget)
            ' GBP to GBX returns 100. When both sides are cents codes, as in GBX to ZAC, the
            ' result is 0.01 × 100 = 1 times the GBP/ZAR ratio.
            If currencyTarget.Equals(currencySource) Then Return 100.0
            convFactor *= 100
        End If

        Try
            Dim curSource = GetCurRate(currencySource, dateQuotation)
            Dim currTarget = GetCurRate(currencyTarget, dateQuotation)

            ' Any non-Double, such as #Err Rate from GetCurRate for an unregistered code, or a
            ' zero rate, gives #Err Rate instead of dividing.
            If TypeOf curSource Is Double And TypeOf currTarget Is Double Then
                If curSource = 0 Or currTarget = 0 Then Return "#Err Rate"
                Dim fxBase = CDbl(curSource / currTarget)
                fxBase = fxBase * convFactor
                Return fxBase
            Else
                Return "#Err Rate"
            End If
        Catch ex As Exception
        End Try

        Return "#Err Rate"
    End Function

    Public Sub New(ByVal code As String)
        CurrencyCode = code
        ' Registers the new object under its code and replaces any earlier entry with the same
        ' code.
        CurrenciesCollection.Item(code) = Me
    End Sub

    ''' <summary>
    ''' Skips USD, and skips any date on or after the loaded start. With history loaded from 1 Mar,
    ''' a request for 15 Mar returns at once and a request for 1 Feb reloads.
    ''' </summary>
    Private Sub FillCurrencyRate(ByVal startDate As Date)

        If CurrencyCode = "USD" Then Return
        If Date.Compare(curHistoryStartDate, startDate) <= 0 Then Return

        ' Reset before fetching. If GetData throws, the next call reloads instead of trusting a
        ' partial series.
        curHistoryStartDate = #12/31/9999#
        myTs = New ClsTimeSeries(Nothing)
        myTs.TSOptions = New ClsTSOPtion With {
            .Frequency = ModEnumHelper.FrequencyEnum.Daily,
            .QuotesLastPeriod = "Y",
            .QuotesLastPeriodN = 10,
            .TsDisplay = 3,
            .QuotesModel = "QSA",
            .QuotesGenHeader = True,
            .QuotesMaxDate = "Yesterday",
            .QuotesMinDate = startDate
        }
        myTs.SetEfCode(New Collection From {{CurrencyCode}})

        ' Any start after 1 Jan 1900 widens the query back to 1 Jan 1900. curHistoryStartDate
        ' still records the requested startDate.
        If Date.Compare(startDate, #01/01/1900#) > 0 Then
            myTs.TSOptions.QuotesMinDate = #01/01/1900#
        End If

        Call myTs.GetData()

        curHistoryStartDate = startDate
    End Sub

    ''' <summary>
    ''' USD returns 1.0 without a lookup. Cents codes are mapped first, and a code with no
    ''' registered currency returns #Err Rate.
    ''' </summary>
    Private Shared Function GetCurRate(cur As String, myDate As Date)
        If cur = "USD" Then Return 1.0
        IsCentsAdjustmentCurrency(cur)
        Dim myCurrency As ClsCurrency

        SyncLock CurrenciesCollection
            If Not CurrenciesCollection.ContainsKey(cur) Then Return "#Err Rate"
            myCurrency = CurrenciesCollection.Item(cur)
        End SyncLock

        SyncLock myCurrency
            Dim myTs As ClsTimeSeries = myCurrency.myTs
            ' Reads the first series (index 1) of the series that FillCurrencyRate built, passing
            ' 30 and the last-value format to getPoint for myDate.
            Dim myOnets As ClsOneTS = CType(myTs.ColOneTS(1), ClsOneTS)
            Return myOnets.getPoint(myDate, 30, ClsOneTS.tsFormat.tsfmtLast)
        End SyncLock

    End Function

End Class
