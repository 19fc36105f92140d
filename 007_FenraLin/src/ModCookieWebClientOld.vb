' Sends GET requests to the server root URL through one shared HttpClient, whose handler carries a
' module-wide cookie container and proxy. Replies are turned into two-dimensional arrays by
' ParseResponse. GetSyncStringData answers FX rate timeseries JSON queries from AdapterService
' instead of the network. Login posts through its own HttpWebRequest and stores its cookies in the
' shared container, which a client picks up only when CreateHttpClient builds it. Failures come
' back as "-1" or the codes -1 and -2.
Imports System
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports log4net
Imports Lantetix.Excel.Common
Imports Lantetix.Excel.Common.Business
Imports Lantetix.Excel.Common.Model
Imports Newtonsoft.Json

Module ModCookieWebClientOld

    Private ReadOnly Log As ILog = LogManager.GetLogger("ModCookieWebClient")
    ''' <summary>
    ''' Read from UserProfile.RootUrl once when the module loads and used only as the lock object;
    ''' the client's base address is re-read on every build.
    ''' </summary>
    Private _BaseUri As Uri = New Uri(UserProfile.RootUrl)
    Private _HttpClient As HttpClient
    Private _CookieContainer As CookieContainer
    Private _Proxy As IWebProxy

    ''' <summary>
    ''' With force False an existing client is reused. With force True the proxy is fetched again
    ''' and a new client replaces the old one, keeping the current cookie container.
    ''' </summary>
    Public Sub CreateHttpClient(ByRef force As Boolean)
        SyncLock _BaseUri
            If Not force Then
                If Not IsNothing(_HttpClient) Then Exit Sub
            Else
                _Proxy = Nothing
            End If

            If IsNothing(_CookieContainer) Then
                _CookieContainer = New CookieContainer()
            End If
            If IsNothing(_Proxy) Then
                _Proxy = Proxy.getWebProxy
            End If
            Dim UriRootUrl As Uri = New Uri(UserProfile.RootUrl)

            ' Because the handler shares _CookieContainer, cookies stored by Login travel with
            ' every request of the new client.
            Dim ClientHandler = New HttpClientHandler() With {.CookieContainer = _CookieContainer, .Proxy = _Proxy}
            _HttpClient = New HttpClient(ClientHandler) With {.BaseAddress = UriRootUrl}

            '205 - increase client timeout different than 100 sec.
            _HttpClient.Timeout = TimeSpan.FromMinutes(3)
        End SyncLock

    End Sub

    ''' <summary>
    ''' Returns 0 with myOutput filled, -1 on network or parse failure, or -2 when the server
    ''' answers "-1" with "Not connected".
    ''' </summary>
    Public Function WebGetHtml(ByVal QueryString As String, ByRef myOutput As Object) As Integer
        Try
            Log.Debug("WebGetHtml - Start :=" & QueryString)
            Dim myString = GetSyncStringData(QueryString, True)
            WebGetHtml = ParseResponse(myString, myOutput)
            Log.Debug("WebGetHtml - Finished")
        Catch ex As Exception
            Log.Error("WebGetHtml" & QueryString, ex)
            WebGetHtml = -1
        End Try
    End Function
    Public Function GetSyncStringData(QueryString As String, Optional addRandom As Boolean = True) As String
        Try
            Log.Debug("GetSyncStringData - Start :=" & QueryString)

            ' QueryString must be an absolute URI; a relative one throws here and the method
            ' returns "-1".
            Dim RequestUri As New Uri(QueryString)
            Dim query = System.Web.HttpUtility.ParseQueryString(RequestUri.Query)

            Dim cmd = query("cmd")
            Dim view = query("view")
            Dim format = query("format")

            ' Intercepta las request de Fx Rates JSON y construye el response
            ' con datos obtenidos desde DB a través de la capa de Adaptadores.
            If IsFxRatesJsonRequest(cmd, view, format) Then
                Dim currencyCode = query("code")
                Dim startDate = query("beg")
                Dim endDate = query("end")

                Return GetFxRatesJson(currencyCode, startDate, endDate)
            End If

            CreateHttpClient(False)
            QueryString = EncodeURL(QueryString, False)
            If addRandom Then
                ' Appends a value from 0 to 999999 so each URL differs, e.g. "...?cmd=a" becomes
                ' "...?cmd=a&Random=482113"; the '&' assumes the query already has parameters.
                QueryString = QueryString & "&Random=" & Int(1000000 * Rnd())
            End If
            ' Result blocks this thread until the reply arrives or the 3 minute timeout expires;
            ' non-success status codes throw and end in the Catch.
            Dim myString = _HttpClient.GetStringAsync(QueryString).Result

            Log.Debug("GetSyncStringData - Finished")
            Return myString
        Catch ex As Exception
            Log.Error("GetSyncStringData:=" & QueryString, ex)
            Return "-1"
        End Try
    End Function

    ''' <summary>
    ''' All three values must match case-insensitively; a missing parameter is Nothing and never
    ''' matches.
    ''' </summary>
    Private Function IsFxRatesJsonRequest(cmd As String, view As String, format As String) As Boolean
        Return (String.Equals(cmd, "timeseries", StringComparison.OrdinalIgnoreCase) AndAlso
                String.Equals(view, "FXH", StringComparison.OrdinalIgnoreCase) AndAlso
                String.Equals(format, "json", StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Each missing argument returns "-1" before the service is called, the same value a failed
    ''' network request gives.
    ''' </summary>
    Private Function GetFxRatesJson(currencyCode As String, startDate As String, endDate As String) As String

        If String.IsNullOrWhiteSpace(currencyCode) Then
            Log.Error("GetFxRatesJson: Parameter 'currencyCode' is null or empty.")
            Return "-1"
        End If

        If String.IsNullOrWhiteSpace(startDate) Then
            Log.Error("GetFxRatesJson: Parameter 'startDate' is null or empty.")
            Return "-1"
        End If

        If String.IsNullOrWhiteSpace(endDate) Then
            Log.Error("GetFxRatesJson: Parameter 'endDate' is null or empty.")
            Return "-1"
        End If

        Try
            Dim service As New AdapterService()
            Dim response As FxRateMapResponse = service.getFXRatesData(currencyCode, startDate, endDate)

            If response IsNot Nothing AndAlso response.Data IsNot Nothing AndAlso response.Data.Count <> 0 Then
                Dim data As New List(Of Object)

                ' Entries are sorted by map key, and each becomes a date and close pair in the
                ' prices array.
                For Each item In response.Data.OrderBy(Function(x) x.Key)
                    data.Add(New With {.[date] = item.Value.ValueDate.ToString("yyyy-MM-ddTHH:mm:ssZ"), .close = item.Value.Rate})
                Next

                Dim body = New With {.companyCode = currencyCode, .name = currencyCode, .prices = data}

                Return JsonConvert.SerializeObject(body)
            Else
                ' An empty or missing result is reported as "-1", like any failure.
                Return "-1"
            End If

        Catch ex As Exception
            Log.Error("GetFxRatesJson: Error serializing FX rates to JSON", ex)
            Return "-1"
        End Try

    End Function

    ''' <summary>
    ''' Encodes the search with EncodeURL(…, True) and queries the autocomplete page; unlike
    ''' GetSyncStringData, it adds no Random parameter.
    ''' </summary>
    Public Function WebGetJson(ByVal search As String) As String
        Try
            CreateHttpClient(False)
            search = EncodeURL(search, True)
            Dim myString = UserProfile.RootUrl & "autocomplete?keyname=" & search
            Dim myJson = _HttpClient.GetStringAsync(myString).Result

            Return myJson
        Catch ex As Exception
            Log.Error("WebGetHtml", ex)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds the client, sends the login query, then checks isconnected.jsp; the return value
    ''' and myOutput come from the second reply only.
    ''' </summary>
    Public Function WebLogin(ByVal QueryString As String, ByRef myOutput As Object) As Integer
        Try
            CreateHttpClient(True)
            QueryString = EncodeURL(QueryString, False)
            QueryString = QueryString & "&Random=" & Int(1000000 * Rnd())
            Dim myString = _HttpClient.GetStringAsync(QueryString).Result
            WebLogin = ParseResponse(myString, myOutput)

            QueryString = UserProfile.RootUrl & "isconnected.jsp?Dummy="
            myString = _HttpClient.GetStringAsync(QueryString).Result
            WebLogin = ParseResponse(myString, myOutput)
        Catch ex As Exception
            Log.Error("Login", ex)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Posts with its own request and a fresh CookieContainer. On success that container replaces
    ''' the shared one and is returned in myCookie, but an existing HttpClient keeps its old
    ''' container until CreateHttpClient(True) runs.
    ''' </summary>
    Public Function Login(ByVal queryLoginAddress As String, ByRef myOutput As Object, ByRef myCookie As CookieContainer) As Boolean
        Dim req As HttpWebRequest = WebRequest.Create(queryLoginAddress)
        Dim resp As WebResponse
        '     ------ INIZIALIZZO -----
        myCookie = Nothing
        Try
            req.Method = "POST"
            req.ContentType = "application/x-www-form-urlencoded"
            req.CookieContainer = New CookieContainer
            req.Proxy = Proxy.getWebProxy
            req.ReadWriteTimeout = 3000
            req.Timeout = 6000
            '     ------ CHIAMO LA PAGINA ED OTTENGO IL COOKIE DA INVIARE -----
            resp = req.GetResponse
        Catch webex As Net.WebException
            ' Only a timeout returns False; any other web error reaches the caller.
            If webex.Status = WebExceptionStatus.Timeout Then
                Login = False
                Exit Function
            Else
                Throw webex
            End If
        End Try
        Dim myData As String
        Dim myString As String
        Using myLogReader As New StreamReader(resp.GetResponseStream())
            myData = myLogReader.ReadToEnd
            myString = myData
            Dim f As Integer = ParseResponse(myString, myOutput)
        End Using
        _CookieContainer = req.CookieContainer
        resp.Close()
        myCookie = _CookieContainer
        Login = True
    End Function

    ''' <summary>
    ''' The next client build creates an empty container; the current client keeps its handler's
    ''' cookies until it is rebuilt.
    ''' </summary>
    Public Sub FlushCookie()
        _CookieContainer = Nothing
    End Sub

    ''' <summary>
    ''' Strips non-breaking-space entities in the two spellings shown, parses the HTML into a
    ''' two-dimensional array and records a working connection.
    ''' </summary>
    Public Function ParseResponse(resp As String, ByRef myOutput As Object) As Integer
        Try
            ' GetSyncStringData's failure: no connection.
            If resp = "-1" Then Return (-1)
            Dim s As String = Replace(resp, "&NBSP;", "")
            s = Replace(s, "&nbsp;", "")

            Dim HtmlObj As New ClsHtmlParser("", s)
            Dim myParamOut As Array = HtmlObj.GetSimpleHtml()
            ' When the parser yields nothing or the reply is empty, a 1 by 2 array holds the raw
            ' reply and an empty string, e.g. "" gives {"", ""} and a return of 0.
            If IsNothing(myParamOut) Or resp = "" Then
                myParamOut = Array.CreateInstance(GetType(Object), 1, 2)
                myParamOut(0, 0) = resp
                myParamOut(0, 1) = ""
            End If
            ' A first cell of "-1" returns -2 only when "Not connected" sits beside it. With a
            ' single column the array is returned with 0, and any other message falls through as a
            ' success.
            If myParamOut(0, 0) = "-1" Then
                If UBound(myParamOut, 2) >= 1 Then
                    Try
                        If myParamOut(0, 1) = "Not connected" Then Return (-2)
                    Catch ex As Exception
                        Log.Error("ParseResponse", ex)
                    End Try
                Else
                    myOutput = myParamOut
                    Return (0)
                End If
            End If
            myOutput = myParamOut
            ' An InternetStatus of -1 becomes 1 and refreshes the notify icon, 0 becomes 1
            ' quietly, and other values stay as they are.
            If InternetStatus = -1 Then
                InternetStatus = 1
                RefreshNotifyIconStatus()
            ElseIf InternetStatus = 0 Then
                InternetStatus = 1
            End If
            Return (0)
        Catch ex As Exception
            Log.Error("ParseResponse", ex)
            Return (-1)
        End Try
    End Function


End Module
