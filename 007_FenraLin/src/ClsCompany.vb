''' <summary>
''' Holds one company's identifying and feed fields, plus an active flag exposed two ways: IsActive
''' as a Boolean and Active as text. Each setter keeps the other one in step.
''' </summary>
Public Class ClsCompany
    Public Name As String
    Public Code As String
    Public Country As String
    Public Isin As String
    Public Ticker As String
    Public SearchEntry As String
    Public LantetixFeedId As Int32
    Public LantetixFeedName As String
    Public LantetixCurr As String
    Public LantetixMic As String
    Public LantetixType As Int32
    Public bloomberg_ticker As String
    Public galsato_key As String

    Private _isActive As Boolean = True
    Private strAcite As String

    Public Property IsActive As Boolean
        Get
            Return _isActive
        End Get
        Set
            _isActive = Value
            strAcite = Value.ToString
        End Set
    End Property

    Public Property Active As String
        Get
            Return strAcite
        End Get
        Set
            strAcite = Value
            ' Text that TryParse rejects, such as "yes" or Nothing, stays in Active as given, but
            ' IsActive is forced back to True rather than left False.
            If Not Boolean.TryParse(Value, _isActive) Then
                _isActive = True
            End If
        End Set
    End Property
End Class
