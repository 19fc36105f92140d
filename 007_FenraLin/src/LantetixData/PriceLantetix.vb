' Wraps a raw daily HistoryItem so it can be used as an IPrice, where its prices can be read,
' merged and converted to another currency. Most properties read and write straight through to the
' wrapped item. The date is also kept parsed in _Date. GetList builds points from a list of items.
' SetCurrencyConvertion looks up a rate for the point's date, and SetValueConvertion then rescales
' the prices once.
Imports Lantetix.HistoricalData
Imports System.Globalization
Imports FenraLin.LantetixData
Imports System.Xml.Serialization
Imports log4net

Namespace LantetixData
Public Class PriceLantetix
    Implements IPrice

    Private Shared ReadOnly Log As ILog = log4net.LogManager.GetLogger("PriceLantetix")

#Region "Variables"
    Private lantetixPrice As HistoryItem
    Private _Date As Date

    'Currency Convertion System
    Dim IsCurrencyConverted As Boolean = False
    ''' <summary>
    ''' Stays 1.0 until a conversion is applied. It is an Object because a rate that is not a Double
    ''' is stored too, and that case blanks the prices.
    ''' </summary>
    Private _currencyRate As Object = 1.0
#End Region

#Region "Constructor"
    Public Sub New()
        lantetixPrice = New HistoryItem()
    End Sub
    Public Sub New(ifPrice As HistoryItem)
        lantetixPrice = ifPrice
        ' The item's integer date must have the eight digits of yyyyMMdd, or ParseExact throws a
        ' FormatException. A point built with the empty constructor keeps Date.MinValue until Date
        ' is set, and that date is then used for the rate lookup.
        _Date = Date.ParseExact(ifPrice.date, "yyyyMMdd", CultureInfo.InvariantCulture)
    End Sub
#End Region


#Region "Properties"
    Public Property [Date] As Date Implements IPrice.Date
        Get
            Return _Date
        End Get
        Set(value As Date)
            _Date = value
            ' Keeps the item's integer date in step with _Date, so IntDate and Date agree after a
            ' set.
            lantetixPrice.date = Convert.ToInt32(value.ToString("yyyyMMdd"))
        End Set
    End Property

    Public ReadOnly Property IntDate As Integer
        Get
            Return lantetixPrice.date
        End Get
    End Property

    Public Shadows Property Open As Nullable(Of Double) Implements IPrice.Open
        Get
            Return lantetixPrice.open
        End Get
        Set(value As Nullable(Of Double))
            lantetixPrice.open = value
        End Set
    End Property

    Public Shadows Property High As Nullable(Of Double) Implements IPrice.High
        Get
            Return lantetixPrice.high
        End Get
        Set(value As Nullable(Of Double))
            lantetixPrice.high = value
        End Set
    End Property

    Public Shadows Property Low As Nullable(Of Double) Implements IPrice.Low
        Get
            Return lantetixPrice.low
        End Get
        Set(value As Nullable(Of Double))
            lantetixPrice.low = value
        End Set
    End Property

    Public Shadows Property Close As Nullable(Of Double)
        Get
            Return lantetixPrice.last
        End Get
        Set(value As Nullable(Of Double))
            lantetixPrice.last = value
        End Set
    End Property

    Public Shadows Property Volume As Nullable(Of Long) Implements IPrice.Volume
        Get
            Return CType(lantetixPrice.volume, Nullable(Of Long))
        End Get
        Set(value As Nullable(Of Long))
            lantetixPrice.volume = value
        End Set
    End Property

    Public Property CurrencyRate As Object
        Get
            Return _currencyRate
        End Get
        Set(value As Object)
            ' Assigning a rate rescales the prices at once, and only the first assignment has any
            ' effect.
            SetValueConvertion(value)
        End Set
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Merges another point into this one: low keeps the smaller value, high the larger, and
    ''' volumes add; a missing side is ignored, and open and close are left alone. Example: low 10,
    ''' high 12, volume 100 merged with low 9, high 11, volume 50 gives low 9, high 12, volume 150.
    ''' </summary>
    Friend Sub AddValue(other As IPrice) Implements IPrice.AddValue

        If Not IsNothing(other.Low) Then
            If Not IsNothing(Me.Low) Then
                If Me.Low > other.Low Then
                    Me.Low = other.Low
                End If
            Else
                Me.Low = other.Low
            End If
        End If

        If Not IsNothing(other.High) Then
            If Not IsNothing(Me.High) Then
                If Me.High < other.High Then
                    Me.High = other.High
                End If
            Else
                Me.High = other.High
            End If
        End If

        If IsNothing(Me.Volume) Then
            Me.Volume = other.Volume
        Else
            If Not IsNothing(other.Volume) Then
                Me.Volume = Me.Volume + other.Volume
            End If
        End If

    End Sub

    ''' <summary>
    ''' Throws InvalidCastException unless the other point is a PriceLantetix. The rate is copied
    ''' into the field without passing through the setter, so no conversion is applied here.
    ''' </summary>
    Friend Sub SetPoint(other As IPrice) Implements IPrice.SetPoint
        Dim OtherPrice = CType(other, PriceLantetix)
        Me.Close = OtherPrice.Close
        Me.Date = OtherPrice.Date
        Me._currencyRate = OtherPrice.CurrencyRate
    End Sub

    ''' <summary>
    ''' Returns the currency the prices end up in. That is the target when it equals the source or
    ''' is already the error label, and after a successful conversion. It is the error label when no
    ''' target is given, and the source when the lookup throws, which is logged.
    ''' </summary>
    Public Function SetCurrencyConvertion(source As String, target As String) As String

        If Not IsNothing(target) AndAlso (target = "#Err Currency" OrElse source = target) Then
            Return target

        ElseIf IsNothing(target) Then
            Return "#Err Currency"

        End If

        Try
            ' The rate is looked up for _Date, so the point's date must be set first.
            Dim value = ClsCurrency.GetCurrencyConvertion(source, target, _Date)
            SetValueConvertion(value)
            Return target
        Catch ex As Exception
            Log.Error(ex.Message, ex)
            Return source
        End Try
    End Function

    Private Sub SetValueConvertion(value As Object)
        ' The flag makes conversion one-shot: a later rate is ignored, so prices are never
        ' multiplied twice.
        If Not IsCurrencyConverted Then
            _currencyRate = value
            IsCurrencyConverted = True

            ' A rate that is not a Double clears all four prices instead of scaling them. Volume
            ' is not touched in either case.
            If Not TypeOf value Is Double Then
                lantetixPrice.low = Nothing
                lantetixPrice.high = Nothing
                lantetixPrice.last = Nothing
                lantetixPrice.open = Nothing

            Else
                ' Example: a last of 10 with a rate of 1.1 becomes 11, and missing prices stay
                ' missing.
                If (lantetixPrice.low.HasValue) Then lantetixPrice.low *= CurrencyRate
                If (lantetixPrice.high.HasValue) Then lantetixPrice.high *= CurrencyRate
                If (lantetixPrice.last.HasValue) Then lantetixPrice.last *= CurrencyRate
                If (lantetixPrice.open.HasValue) Then lantetixPrice.open *= CurrencyRate

            End If
        End If
    End Sub


    Public Shared Function GetList(quotes As LinkedList(Of HistoryItem)) As List(Of PriceLantetix)
        Dim lstResult = New List(Of PriceLantetix)()
        For Each value In quotes
            ' Keeps, in list order, only items that carry at least one of last, open, high or low.
            If Not IsNothing(value.date) AndAlso
                (Not IsNothing(value.last) Or
                Not IsNothing(value.open) Or
                Not IsNothing(value.high) Or
                Not IsNothing(value.low)) Then

                Dim _price As New PriceLantetix(value)

                lstResult.Add(_price)
            End If
        Next
        Return lstResult
    End Function

#End Region

End Class
End Namespace
