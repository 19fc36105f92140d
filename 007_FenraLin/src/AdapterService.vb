' Wraps calls to the engine's REST API under ENGINE_ROOT_URL for index lists, user watch lists,
' peers, company lookup and FX rate ranges. Each call gets a bearer token from a new
' ClsAuthenticate, sets it on the shared HttpClient, sends the request and blocks on .Result until
' the reply arrives. GET calls use GetAsync directly, while POST calls serialize a request object
' to JSON and go through DownloadDataWithoutErrorHandling. GetResponseMessage turns any
' non-success status into an empty string, which each caller reads as no data.
Imports System.Net
Imports Lantetix.Excel.Common.Model
Imports System.Net.Http
Imports Lantetix.Excel.Common.Business
Imports System.Text
Imports log4net
Imports System.Net.NetworkInformation
Imports System.Web
Imports System.Runtime.CompilerServices
Imports Lantetix.Excel.Common.Model.UserLists
Imports Lantetix.Excel.Functions.Model.UserLists
Imports MiriNia

Public Class AdapterService
    Public Shared ServerInMaintenance As Boolean

    ''' <summary>
    ''' One HttpClient serves every instance and call, and the Authorization header lives on its
    ''' DefaultRequestHeaders. Each method therefore overwrites that header just before sending, so
    ''' the header holds whichever token was set last.
    ''' </summary>
    Private Shared ReadOnly Client As New HttpClient
    Private Shared ReadOnly Log As ILog = log4net.LogManager.GetLogger("ClsIndexService")

    Public Function GetIndexList() As List(Of IndexInfoListDto)
        Dim cAuthenticate As New ClsAuthenticate()
        Dim tokenFromIdpServer As String = cAuthenticate.Token

        Dim url As String = Mod_Constants.ENGINE_ROOT_URL & "/api/v1/index/info/list"

        Client.DefaultRequestHeaders.Authorization = New Headers.AuthenticationHeaderValue("Bearer", tokenFromIdpServer)
        Dim response As HttpResponseMessage = Client.GetAsync(url).Result
        Dim respMsg As String = GetResponseMessage(response).Result

        ' A blank body, including the empty string returned for a failed status, yields an empty
        ' list rather than Nothing.
        If Not String.IsNullOrWhiteSpace(respMsg) Then
            Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of IndexInfoListDto))(respMsg)
        Else
            Return New List(Of IndexInfoListDto)
        End If
    End Function

    Public Function GetUserListsDetails() As GetWatchListsDetailsResponse
        Dim cAuthenticate As New ClsAuthenticate()
        Dim tokenFromIdpServer As String = cAuthenticate.Token

        Dim url As String = Mod_Constants.ENGINE_ROOT_URL & "/api/v1/get-user-lists-details"

        Client.DefaultRequestHeaders.Authorization = New Headers.AuthenticationHeaderValue("Bearer", tokenFromIdpServer)
        Dim response As HttpResponseMessage = Client.GetAsync(url).Result
        Dim respMsg As String = GetResponseMessage(response).Result

        ' As in GetIndexList, a failed status or blank body gives a newly constructed response
        ' object.
        If Not String.IsNullOrWhiteSpace(respMsg) Then
            Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of GetWatchListsDetailsResponse)(respMsg)
        Else
            Return New GetWatchListsDetailsResponse
        End If
    End Function

    Public Function GetUserList(ByVal listId As String) As UserListDto
        Dim url As String = Mod_Constants.ENGINE_ROOT_URL & "/api/v1/get-user-list"
        ' The list id is wrapped in a UserListRequest and posted as JSON, and the reply's Node
        ' holds the list itself.
        Dim result As DataItemDto = DownloadDataWithoutErrorHandling(Of DataItemDto)(url, Newtonsoft.Json.JsonConvert.SerializeObject(New UserListRequest(listId)))
        ' An empty reply deserializes to Nothing, so the Node access below is guarded.
        If result Is Nothing Then Return Nothing
        Return result.Node
    End Function


    Public Function GetUserListDetailsByName(ByVal listName As String) As List(Of PeerDto)
        Dim url = Mod_Constants.ENGINE_ROOT_URL & "/api/v1/get-user-list-by-name"
        Dim result = DownloadDataWithoutErrorHandling(Of PeerResponse)(url, Newtonsoft.Json.JsonConvert.SerializeObject(New GetWatchListDetailsRequest(listName)))
        Return result.Data
    End Function

    Public Function GetPeers(ByVal peerType As Lantetix.Excel.Common.Business.AppFolder.PeerTypeEnum, companyCode As String) As List(Of PeerDto)
        Dim url = Mod_Constants.ENGINE_ROOT_URL & "/api/v1/peer"
        ' The peer type and company code travel together in one PeerRequest body, and the reply's
        ' Data is returned as is.
        Dim peerRequest = New PeerRequest(peerType, companyCode)
        Dim requestJson = Newtonsoft.Json.JsonConvert.SerializeObject(peerRequest)
        Dim result As PeerResponse = DownloadDataWithoutErrorHandling(Of PeerResponse)(url, requestJson)
        Return result.Data
    End Function

    ''' <summary>
    ''' Shared POST path that builds a UTF-8 JSON body, fetches a fresh token, posts, and
    ''' deserializes the reply into T. Nothing is caught here, so request or JSON failures reach the
    ''' caller, and only searchCompany and getFXRatesData catch them.
    ''' </summary>
    Private Function DownloadDataWithoutErrorHandling(Of T)(url As String, advParam As String) As T
        Dim content As New StringContent(advParam, Encoding.UTF8, "application/json")
        Dim cAuthenticate As New ClsAuthenticate()
        Dim tokenFromIdpServer As String = cAuthenticate.Token
        Client.DefaultRequestHeaders.Authorization = New Headers.AuthenticationHeaderValue("Bearer", tokenFromIdpServer)
        Dim response As HttpResponseMessage = Client.PostAsync(url, content).Result
        Dim respMsg As String = GetResponseMessage(response).Result
        ' For a non-success status respMsg is empty, and the deserializer then yields Nothing, the
        ' default of T.
        Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of T)(respMsg)
    End Function

    Public Function searchCompany(search As String, Optional limit As Integer? = Nothing, Optional activeOnly As Boolean = True) As AutocompleteResponse
        Try
            Dim url As String = Mod_Constants.ENGINE_ROOT_URL & "/api/v1/lookup/company"
            Dim request As New AutocompleteRequest
            request.search = search
            ' The lookup is limited to active companies unless activeOnly is False. A Nothing limit
            ' is serialized as is.
            request.activeOnly = activeOnly
            request.limit = limit
            Dim advParamsJson As String = Newtonsoft.Json.JsonConvert.SerializeObject(request)
            Return DownloadDataWithoutErrorHandling(Of AutocompleteResponse)(url, advParamsJson)
        Catch ex As Exception
            Log.Error("searchCompany", ex)
            Return Nothing
        End Try
    End Function

    Public Function getFXRatesData(currencyCode As String, startDate As String, endDate As String) As FxRateMapResponse
        Try
            Dim url As String = Mod_Constants.ENGINE_ROOT_URL & "/api/v1/timeserie/fxrate/range"
            Dim request As New FxRatesRangeRequest
            request.CurrencyFrom = currencyCode
            ' The target currency is fixed, so every rate returned converts from currencyCode into
            ' USD. The date strings are passed through unchanged.
            request.CurrencyTo = "USD"
            request.StartDate = startDate
            request.EndDate = endDate
            Dim advParamsJson As String = Newtonsoft.Json.JsonConvert.SerializeObject(request)
            Return DownloadDataWithoutErrorHandling(Of FxRateMapResponse)(url, advParamsJson)
        Catch ex As Exception
            Log.Error("getFXRatesData:", ex)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Reads the body only for success statuses, and any other status becomes an empty string
    ''' without its status code.
    ''' </summary>
    Private Async Function GetResponseMessage(response As HttpResponseMessage) As Task(Of String)
        If response.IsSuccessStatusCode Then
            Return Await response.Content.ReadAsStringAsync()
        Else
            Return String.Empty
        End If
    End Function

End Class
