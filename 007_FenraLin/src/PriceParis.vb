''' <summary>
''' Holds a price point as an IPrice, with each value stored in the object's own properties rather
''' than in a wrapped item. CurrencyRate and Adjust read as 1.0 while unset or set to Nothing, so
''' callers can multiply by them without a null check. Nothing in the class applies either factor to
''' the prices; they are only stored and copied.
''' </summary>
Public Class PriceParis
    Implements IPrice

    Private _currencyRate As Nullable(Of Double)
    Private _adjust As Nullable(Of Double)

    ''' <summary>
    ''' The Price Date
    ''' </summary>
    Public Property [Date] As Date Implements IPrice.Date

    ''' <summary>
    ''' The Open Price
    ''' </summary>
    Public Shadows Property Open As Nullable(Of Double) Implements IPrice.Open

    ''' <summary>
    ''' The Close Price
    ''' </summary>
    Public Shadows Property Close As Nullable(Of Double)

    ''' <summary>
    ''' The Low Price
    ''' </summary>
    Public Shadows Property Low As Nullable(Of Double) Implements IPrice.Low

    ''' <summary>
    ''' The High Price
    ''' </summary>
    Public Shadows Property High As Nullable(Of Double) Implements IPrice.High

    ''' <summary>
    ''' The Volume Price
    ''' </summary>
    Public Shadows Property Volume As Nullable(Of Long) Implements IPrice.Volume

    ''' <summary>
    ''' The Currency Rate
    ''' </summary>
    Public Property CurrencyRate As Nullable(Of Double)
        Get
            ' Falling back to 1.0 means an unset rate leaves a price unchanged when multiplied.
            If IsNothing(_currencyRate) Then
                Return 1.0
            Else
                Return _currencyRate
            End If
        End Get
        Set(value As Nullable(Of Double))
            _currencyRate = value
        End Set
    End Property

    ''' <summary>
    ''' The Adjust Value
    ''' </summary>
    Public Property Adjust As Nullable(Of Double)
        Get
            If IsNothing(_adjust) Then
                Return 1.0
            Else
                Return _adjust
            End If
        End Get
        Set(value As Nullable(Of Double))
            _adjust = value
        End Set
    End Property

    ''' <summary>
    ''' Low keeps the smaller value, high the larger, and volumes add. A missing value on either
    ''' side is ignored, and open and close are not changed.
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
    ''' The cast throws InvalidCastException unless the other point is a PriceParis. Adjust and
    ''' CurrencyRate are copied through their getters, so an unset source value arrives as 1.0.
    ''' </summary>
    Friend Sub SetPoint(other As IPrice) Implements IPrice.SetPoint
        Dim BarchartPrice = CType(other, PriceParis)
        Me.Close = BarchartPrice.Close
        Me.Date = BarchartPrice.Date
        Me.Adjust = BarchartPrice.Adjust
        Me.CurrencyRate = BarchartPrice.CurrencyRate
    End Sub
End Class
