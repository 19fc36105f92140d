Imports System.Threading
Imports Lantetix
Imports Lantetix.Excel.Common.IDP

''' <summary>
''' Each request queues itself in ClsManageLantetixTS.LantetixRequests when constructed, and nothing
''' is sent until Execute is called.
''' </summary>
Public Class clsLantetixRequest

    Public Enum RequestType
        SymbolSearch
        WvdLookup
    End Enum
    ''' <summary>
    ''' This stays at DateTime.MinValue until Execute records the start time.
    ''' </summary>
    Dim StartRequest As DateTime = New Date(0)
    Dim timeout As TimeSpan
    Dim RQ As RequestType

    ' Shared parameters
    ' Symbol Search parameters
    Dim myQueryParam As SymbolSearch.QueryParams
    Dim cb As SymbolSearch.SymbolsCallback
    Dim FeedId As Integer
    Dim mySearchEntry As String

    ' Wvd Lookup parameters
    Dim myGalsatoEntry As String
    Dim cbGalsato As GalsatoSymbolLookup.GalsatoSymbolLookupCallback

    ''' <summary>
    ''' launch a request to IDP for Like search capability
    ''' </summary>
    Public Sub New(myCode As String, myCb As SymbolSearch.SymbolsCallback, myTimeout As TimeSpan, Optional resultLimit As Integer = 10, Optional myFeedId As Integer = -1)
        'manage all Symbol requests
        myQueryParam = New SymbolSearch.QueryParams
        myQueryParam.query = myCode
        mySearchEntry = myCode
        myQueryParam.resultLimit = resultLimit
        cb = myCb
        ' -1 is also the value Execute falls back to when the feed is not in MapIdFeed.
        FeedId = myFeedId
        timeout = myTimeout
        RQ = RequestType.SymbolSearch
        ClsManageLantetixTS.LantetixRequests.Enqueue(Me)
    End Sub

    ''' <summary>
    ''' launch a lookup request in WVD
    ''' </summary>
    Public Sub New(myCode As String, myCb As GalsatoSymbolLookup.GalsatoSymbolLookupCallback, myTimeout As TimeSpan)
        'manage all GALSATOLookup requests
        myGalsatoEntry = myCode
        cbGalsato = myCb
        timeout = myTimeout
        RQ = RequestType.WvdLookup
        ClsManageLantetixTS.LantetixRequests.Enqueue(Me)
    End Sub
    ''' <summary>
    ''' Launch the request on the commo thread
    ''' </summary>
    Public Sub Execute()
        StartRequest = Now()
        Select Case RQ
            Case RequestType.SymbolSearch
                ' Classic Symbol Lookup Process
                If Not (LantetixIDP.MapIdFeed.ContainsKey(FeedId)) Then
                    ' if registered field is not valid then neutralize it - possible in the middle of an update using a newer version
                    FeedId = -1
                End If
                ClsManageLantetixTS.Instance.SymbolResearcher.GetSymbols(myQueryParam, cb, timeout, Threading.Timeout.Infinite, FeedId)
            Case RequestType.WvdLookup
                ' request coded differnetly in order to shorten request (dont arise timeout)
                Dim myResearcher As New GalsatoSymbolLookup(ClsManageLantetixTS.Instance.Comms)
                ' The stored timeout is not passed here; Timeout.Infinite is used instead.
                myResearcher.GalsatoLookUp(myGalsatoEntry, cbGalsato, Threading.Timeout.Infinite)
        End Select
        ' This is updated after either request type has been dispatched.
        ClsManageLantetixTS.Instance.LastActivityTime = Now

    End Sub

End Class
