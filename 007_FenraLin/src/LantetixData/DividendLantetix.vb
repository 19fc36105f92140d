Imports Lantetix.HistoricalData
Imports System.Globalization
Imports log4net

Namespace LantetixData
''' <summary>
''' Dividend point over a DividendItem of the terminal's history answer. The item holds the ex-date
''' as a yyyyMMdd number, the amount and its currency.
''' </summary>
Public Class DividendLantetix

    Private Shared ReadOnly Log As ILog = log4net.LogManager.GetLogger("DividendLantetix")

#Region "Variables"
    Private lantetixDividend As DividendItem
    Private _Date As Date

    'Currency Convertion System
    Dim IsCurrencyConverted As Boolean = False
    Private _currencyRate As Object = 1.0
#End Region

#Region "Constructor"
    Public Sub New(ifDividend As DividendItem)
        lantetixDividend = ifDividend
        _Date = Date.ParseExact(ifDividend.exDate, "yyyyMMdd", CultureInfo.InvariantCulture)
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' The ex-date of the dividend.
    ''' </summary>
    Public ReadOnly Property [Date] As Date
        Get
            Return _Date
        End Get
    End Property

    Public ReadOnly Property IntDate As Integer
        Get
            Return lantetixDividend.exDate
        End Get
    End Property

    ''' <summary>
    ''' The amount, converted once SetCurrencyConvertion has applied a rate.
    ''' </summary>
    Public ReadOnly Property Dividend As Double
        Get
            Return lantetixDividend.dividend.GetValueOrDefault()
        End Get
    End Property

    Public ReadOnly Property CurrencyRate As Object
        Get
            Return _currencyRate
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Same contract as PriceLantetix.SetCurrencyConvertion: returns the currency the amount is now
    ''' in, "#Err Currency" when target is Nothing, and source when the rate lookup throws.
    ''' </summary>
    Public Function SetCurrencyConvertion(source As String, target As String) As String

        If Not IsNothing(target) AndAlso (target = "#Err Currency" OrElse source = target) Then
            Return target

        ElseIf IsNothing(target) Then
            Return "#Err Currency"

        End If

        Try
            Dim value = ClsCurrency.GetCurrencyConvertion(source, target, _Date)
            SetValueConvertion(value)
            Return target
        Catch ex As Exception
            Log.Error(ex.Message, ex)
            Return source
        End Try
    End Function

    ''' <summary>
    ''' The rate is applied once. A rate that is not a Double (an error text from the currency
    ''' lookup) is kept as CurrencyRate and the amount is left as it was.
    ''' </summary>
    Private Sub SetValueConvertion(value As Object)
        If Not IsCurrencyConverted Then
            _currencyRate = value
            IsCurrencyConverted = True

            If TypeOf value Is Double AndAlso lantetixDividend.dividend.HasValue Then
                lantetixDividend.dividend *= CDbl(value)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps only items with an ex-date and an amount.
    ''' </summary>
    Public Shared Function GetList(dividends As LinkedList(Of DividendItem)) As List(Of DividendLantetix)
        Dim lstResult = New List(Of DividendLantetix)()
        If IsNothing(dividends) Then Return lstResult
        For Each value In dividends
            If Not IsNothing(value.exDate) AndAlso Not IsNothing(value.dividend) Then
                lstResult.Add(New DividendLantetix(value))
            End If
        Next
        Return lstResult
    End Function

#End Region

End Class
End Namespace
