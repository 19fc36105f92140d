' Exposes an intraday HistoryItem as read-only prices, reading each value straight from the
' wrapped item. The date comes from the item's dt field and is not parsed. GetList turns a list of
' items into points, in the list's order.
Imports Lantetix.IntradayData

Namespace Model.TimeSeries
Public Class PriceIntraday

#Region "Variables"
    Private lantetixPrice As HistoryItem
    Private _Date As Date
#End Region

#Region "Constructor"

    Public Sub New(ifPrice As HistoryItem)
        lantetixPrice = ifPrice
    End Sub

#End Region


#Region "Properties"
    Public ReadOnly Property [Date] As Date
        Get
            Return lantetixPrice.dt
        End Get
    End Property

    Public ReadOnly Property Open As Nullable(Of Double)
        Get
            Return lantetixPrice.open
        End Get
    End Property

    Public ReadOnly Property High As Nullable(Of Double)
        Get
            Return lantetixPrice.high
        End Get
    End Property

    Public ReadOnly Property Low As Nullable(Of Double)
        Get
            Return lantetixPrice.low
        End Get
    End Property

    Public ReadOnly Property Last As Double
        Get
            ' A missing last price reads as 0 rather than as no value.
            Return lantetixPrice.last.GetValueOrDefault()
        End Get
    End Property

    Public ReadOnly Property TurnOver As Nullable(Of Double)
        Get
            Return lantetixPrice.turnover
        End Get
    End Property

    Public ReadOnly Property Volume As Nullable(Of Double)
        Get
            Return lantetixPrice.volume
        End Get
    End Property
#End Region

#Region "Methods"

    Public Shared Function GetList(quotes As LinkedList(Of HistoryItem)) As List(Of PriceIntraday)
        Dim lstResult = New List(Of PriceIntraday)()
        For Each value In quotes
            ' Only items whose dt is not Nothing are wrapped; others are skipped.
            If Not IsNothing(value.dt) Then
                Dim _price As New PriceIntraday(value)
                lstResult.Add(_price)
            End If
        Next
        Return lstResult
    End Function

#End Region

End Class
End Namespace
