''' <summary>
''' Wraps a currency code for display. The two special codes LOCAL and LOCINF get friendly labels
''' and their own descriptions, and any other code is shown as itself. The shared GetDisplayText and
''' GetValue translate in opposite directions, so a label picked in the UI can be turned back into
''' its code. Equality and hashing use only the code, so two items with the same code count as the
''' same entry.
''' </summary>
Public Class ClsItemCurrency
    Private _text As String
    Private _value As String
    Private _description As String

    Public Sub New(ByVal value As String)
        _value = value
        ' _text must be set before GetDescription runs, because the fallback description is built
        ' from it.
        _text = GetDisplayText(value)
        _description = GetDescription()
    End Sub

    Public ReadOnly Property Value As String
        Get
            Return _value
        End Get
    End Property

    Public ReadOnly Property Text As String
        Get
            Return _text
        End Get
    End Property

    Public ReadOnly Property Description As String
        Get
            Return _description
        End Get
    End Property

    Public Shared Function GetDisplayText(ByVal value As String) As String
        Select Case value
            Case "LOCAL"
                Return "Market Price"

            Case "LOCINF"
                Return "Reference"

            Case Else
                Return value
        End Select
    End Function

    Private Function GetDescription()
        Select Case _value
            Case "LOCAL"
                Return "Displays data converted in the main listing currency"
            Case "LOCINF"
                Return "Displays data converted in the currency used by the company when reporting its financial statements."
            Case Else
                ' Outside the two special codes, _text equals the code, so "EUR" gives "Displays
                ' data converted in EUR".
                Return "Displays data converted in " & _text
        End Select
    End Function

    Public Shared Function GetValue(ByVal text As String) As String
        Select Case text
            Case "Market Price"
                Return "LOCAL"
            Case "Reference"
                Return "LOCINF"
            Case Else
                Return text
        End Select
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing OrElse Not Me.GetType() Is obj.GetType() Then
            Return False
        End If

        Dim p As ClsItemCurrency = DirectCast(obj, ClsItemCurrency)
        ' Text and description play no part, which matches GetHashCode below hashing only the
        ' code.
        Return Value.Equals(p.Value)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return Value.GetHashCode()
    End Function

End Class
