Imports System.Net.Http
Imports System.Windows
Imports Lantetix.Excel.Common.Business
Imports Newtonsoft.Json.Linq
Imports Lantetix.Excel.Common.Utils
Imports log4net
Imports Lantetix.Excel.Common.Model
Imports Lantetix.Excel.Common.View

''' <summary>
''' Uses shared state, so every instance sees the same token, refresh token and HttpClient. A token
''' can be acquired in three ways: by polling the terminal's GetToken, by a direct-access URL built
''' from the terminal, or by a saved or interactive username and password login.
''' </summary>
Public Class ClsAuthenticate

    Shared ReadOnly log As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' Cached JWT for the whole process. Nothing means no token has been obtained yet or ClearToken
    ''' dropped it, and the Token getter then requests one.
    ''' </summary>
    Private Shared jwtSecurityToken As Lantetix.Excel.Common.Business.JwtSecurityToken
    ''' <summary>
    ''' Refresh token read from the last successful token response.
    ''' </summary>
    Private Shared _RefreshToken As String

    Public Shared Property ExpireTime As DateTime

    ''' <summary>
    ''' Serialises token requests so that only one thread at a time runs RequestToken from the Token
    ''' getter.
    ''' </summary>
    Private Shared ReadOnly lockRefreshToken As New Object
    ''' <summary>
    ''' The HttpClient. GET can be called directly against the various API endpoints
    ''' </summary>
    Public Shared Property Client As HttpClient
    Private Shared proxy As System.Net.IWebProxy = Nothing
    Private Shared clientHandler As HttpClientHandler = Nothing

    ''' <summary>
    ''' Runs once before any shared member is used, so Client is never Nothing when RequestToken or
    ''' SetContent post.
    ''' </summary>
    Shared Sub New()
        EnsureHttpClientInitialized()
    End Sub

    ''' <summary>
    ''' Given to the handler, so cookies set by token responses go along with later requests on the
    ''' same client.
    ''' </summary>
    Private Shared _CookieContainer As System.Net.CookieContainer = Nothing


    ''' <summary>
    ''' Uses double-checked locking. The unlocked test skips the lock on the common path. The test
    ''' repeated inside the lock stops a thread that waited from sending a second request after
    ''' another thread has already refreshed the token.
    ''' </summary>
    Public ReadOnly Property Token As String
        Get
            If jwtSecurityToken Is Nothing Then
                SyncLock lockRefreshToken
                    If jwtSecurityToken Is Nothing Then
                        RequestToken()
                    End If
                End SyncLock
            End If
            ' Runs even straight after a fresh request. A token that arrives with 30 seconds or
            ' less left therefore triggers one more request.
            If CheckTokenLifeTime() = False Then
                SyncLock lockRefreshToken
                    If CheckTokenLifeTime() = False Then
                        RequestToken()
                    End If
                End SyncLock
            End If
            ' Copied to a local so the null check and the RawData read see the same reference if
            ' ClearToken runs on another thread in between.
            Dim currentToken = jwtSecurityToken
            ' RequestToken can finish without setting a token, for example after 20 failed
            ' GetToken calls, so this is the last guard before RawData.
            If currentToken Is Nothing Then
                log.Info("CONNECTION ADS: no token available")
                Throw New Exception("#Err 1008 - Connection Error")
            End If
            Return currentToken.RawData
        End Get
    End Property

    Public Function IsNullToken() As Boolean
        Return (jwtSecurityToken Is Nothing)
    End Function

    ''' <summary>
    ''' The EfPartner setting picks the route. Any non-empty value other than NO (case-insensitive)
    ''' uses the terminal COM object; otherwise a saved or interactive login runs. When the route
    ''' fails to get a token, the cached one is left as it was or the connection error is thrown.
    ''' </summary>
    Private Sub RequestToken()

        Dim partner As String = RegEfFull.GetSettingValue("EfPartner")
        Dim userNameRealm As String

        If partner.IsNotEmpty() AndAlso Not partner.EqualsIgnoreCase("NO") Then
            ' Late-bound COM object created by ProgID. FeatureEnabled, GetToken and the other
            ' members are resolved at run time.
            Dim lantetixApplication As Object = CreateObject("Ontrade.LantetixApplication")

            Dim countTerminalapi As Integer = 0
            If lantetixApplication.FeatureEnabled("LantetixApplication.GetToken") Then
                Dim tokenId As String
                Dim token As String
                ' Polls GetToken once a second. A return of 0 means success, and token then holds
                ' the JWT passed back by reference. Any other value counts as a failure.
                While True
                    tokenId = System.Configuration.ConfigurationManager.AppSettings("token_id")
                    log.Info(String.Format("Requesting token by Terminal GetToken method with token id {0}!", tokenId))
                    token = ""
                    Dim retval As Integer = lantetixApplication.GetToken(tokenId, "", "", token)
                    If retval = 0 Then
                        jwtSecurityToken = New JwtSecurityToken(token)
                        Exit While
                    Else
                        countTerminalapi = countTerminalapi + 1
                    End If

                    ' The check comes after the increment and before the sleep. The 20th failure
                    ' therefore tells the user and ends the loop after 19 sleeps, about 19
                    ' seconds, with no token set.
                    If countTerminalapi = 20 Then
                        Dim messageBox As New Lantetix.Excel.Common.View.IfMessageBox()
                        messageBox.ShowMessage("Unable to acquire login credentials from IPT!", MessageBoxButton.OK, "", Nothing, False, False)
                        Exit While
                    End If

                    System.Threading.Thread.Sleep(1000)
                End While
            Else
                Dim urlAuth = String.Empty

                Dim countTerminal As Integer = 0
                ' Makes up to 11 attempts, 500 ms apart. Attempt 11 fails, sleeps, raises the
                ' count to 11, which is greater than 10, and exits.
                While True
                    If Not String.IsNullOrWhiteSpace(urlAuth) Then
                        Exit While
                    End If

                    log.Info("Requesting token by Terminal GetFullURL method!")
                    urlAuth = GetDirectAccessUrl(userNameRealm)

                    ' GetDirectAccessUrl returns this text only when the user cancels launching
                    ' the terminal, so the error is thrown at once instead of retrying.
                    If "#Err 1008 - Connection Error".EqualsIgnoreCase(urlAuth) Then
                        log.Info("CONNECTION ADS: failed")
                        Throw New Exception("#Err 1008 - Connection Error")
                    ElseIf Not Client.DefaultRequestHeaders.Contains("X-Accept-Version") Then
                        Client.DefaultRequestHeaders.Add("X-Accept-Version", "2")
                    End If

                    If Not String.IsNullOrWhiteSpace(urlAuth) Then
                        Exit While
                    End If

                    System.Threading.Thread.Sleep(500)

                    countTerminal += 1
                    If countTerminal > 10 Then
                        Exit While
                    End If
                End While

                If String.IsNullOrWhiteSpace(urlAuth) Then
                    log.Info("CONNECTION ADS: failed to retrieve direct access")
                    Throw New Exception("#Err 1008 - Connection Error")
                End If

                ' Posts with no body; the credentials travel in the query string.
                ' ParseTokenFromResponse stores the token only on a valid response.
                Dim response = Client.PostAsync(urlAuth, Nothing).Result
                ParseTokenFromResponse(response)
            End If
        Else
            Dim connection As Boolean
            Dim isSaved As Boolean

            'When not run within IPT (for testing puproses) we need to login manually
            isSaved = CheckSavedLogin(userNameRealm)

            ' With no usable saved login, this falls back to Login.GetContentInfo and hands it
            ' SetContent, so entered credentials go through the same token request. A False result
            ' becomes the connection error.
            If Not isSaved Then
                connection = Common.View.Login.GetContentInfo(AddressOf SetContent, userNameRealm)
                If connection = False Then
                    log.Info("CONNECTION ADS: failed not connected")
                    Throw New Exception("#Err 1008 - Connection Error")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works from the signed URL the terminal returns. If no terminal process runs, the user is
    ''' asked first. Yes creates the COM object and waits 2 s, Cancel returns the error text, and
    ''' any other answer leaves terminal Nothing. An empty result also follows when neither feature
    ''' is enabled, the state is not 1, or no URL comes back. RequestToken then retries.
    ''' </summary>
    Private Function GetDirectAccessUrl(ByRef username As String) As String
        username = String.Empty
        Dim terminal As Object = Nothing
        If Not ProcessInfo.IsAlreadyRunning("ontrade") Then
            Dim result As MessageReport
            Try
                Dim msg = New LaunchTerminalMessageBox()
                msg.Topmost = True
                msg.WindowStartupLocation = WindowStartupLocation.CenterScreen
                result = msg.ShowMessage()
            Catch ex As Exception
                log.Error("GetDirectAccessUrl", ex)
                ' A failure while showing the dialog is treated as Yes, so the terminal is still
                ' started.
                result = MessageReport.Yes
            End Try

            If result = MessageReport.Yes Then
                terminal = CreateObject("Ontrade.LantetixApplication")
                System.Threading.Thread.Sleep(2000)
            ElseIf result = MessageReport.Cancel Then
                'EFAI requires IPT to be running by default
                Return "#Err 1008 - Connection Error"
            End If
        Else
            terminal = CreateObject("Ontrade.LantetixApplication")
        End If

        If terminal IsNot Nothing AndAlso (terminal.FeatureEnabled("JaltarelPlus") OrElse terminal.FeatureEnabled("Jaltarel")) Then
            Dim isLoggedIn As Integer = terminal.GetLoggedInState(Nothing)

            If isLoggedIn = 1 Then
                'Retrieve the redirect url to access informationCenters from IV
                Dim url As String = terminal.GetFullURL("https://www.analytics.example/")
                If Not String.IsNullOrEmpty(url) Then
                    Dim uri As New Uri(url)
                    ' The tkn, usr and nonce values are URL-encoded into the engine's directaccess
                    ' URL, and usr is also passed back through username. The trailing Random
                    ' value, from 0 to 99999, makes repeated URLs differ.
                    Dim token As String = System.Web.HttpUtility.ParseQueryString(uri.Query).Get("tkn")
                    Dim userNameFromUrl As String = System.Web.HttpUtility.ParseQueryString(uri.Query).Get("usr")
                    Dim nonce As String = System.Web.HttpUtility.ParseQueryString(uri.Query).Get("nonce")
                    username = userNameFromUrl

                    Dim urlAuth As String = ENGINE_ROOT_URL + "/api/v1/directaccess?tkn=" + System.Web.HttpUtility.UrlEncode(token) + "&usr=" & System.Web.HttpUtility.UrlEncode(userNameFromUrl) & "&nonce=" & System.Web.HttpUtility.UrlEncode(nonce) & "&Random=" & New Random().Next(0, 100000)
                    Return urlAuth
                End If
            End If
        End If

        Return String.Empty
    End Function

    ''' <summary>
    ''' Attempts a silent login with the username and encrypted password that SetContent stored
    ''' after an earlier valid password grant. An empty stored username returns False without a
    ''' request. username is passed back to the caller in both cases.
    ''' </summary>
    Private Function CheckSavedLogin(ByRef username As String) As Boolean
        username = RegEfFull.GetSettingValue("EfSettingsU")
        If username.IsNotEmpty() Then
            Dim EfSettingsP2 As String
            EfSettingsP2 = RegEfFull.GetSettingValue("EfSettingsP2")
            Crypto.KeyEncrypt = "YOUR_ENCRYPTION_KEY"
            EfSettingsP2 = Crypto.Decrypt(EfSettingsP2)
            Dim res As ResultValidation = SetContent(username, EfSettingsP2, String.Empty, False)
            Return res.IsValid
        End If

        Return False
    End Function

    ''' <summary>
    ''' Maps a 503 to error 1007 and any other non-200 to 1005 with the status code. On a 200, a
    ''' JSON body with errorCode returns its message. Otherwise the body replaces both the cached
    ''' access token and the refresh token. An empty body or a parse failure ends in Server error,
    ''' and a thrown exception also clears the cached token.
    ''' </summary>
    Private Function ParseTokenFromResponse(response As HttpResponseMessage) As ResultValidation
        If response.StatusCode = Net.HttpStatusCode.ServiceUnavailable Then
            Return ResultValidation.GetInvalidResult("#Err 1007 - Service Unavailable", 0)
        ElseIf Not response.StatusCode = Net.HttpStatusCode.OK Then
            Return ResultValidation.GetInvalidResult("#Err 1005 - Internal Server Error", CInt(response.StatusCode))
        Else
            Dim resultString As String = response.Content.ReadAsStringAsync().Result
            Try

                If resultString.IsNotEmpty Then
                    Dim json As JObject = JObject.Parse(resultString)

                    If json.ContainsKey("errorCode") Then
                        Return ResultValidation.GetInvalidResult(CStr(json.GetValue("message")), 0)
                    Else
                        ' Get the token
                        jwtSecurityToken = New JwtSecurityToken(CStr(json.GetValue("access_token")))
                        ' Get the refresh_token
                        _RefreshToken = CStr(json.GetValue("refresh_token"))
                        Return ResultValidation.GetValidResult("Token Ok")
                    End If
                End If

            Catch ex As Exception
                'Erase the token
                jwtSecurityToken = Nothing
                log.Error(ex)
            End Try

            Return ResultValidation.GetInvalidResult("Server error!", 0)
        End If
    End Function

    Private Function GetRealmHostFromUsername(username As String, ByRef realmHost As String) As Boolean
        Dim realmBaseUrlTemplate As String = "https://{0}.cloud.services.example/api/excel-adapter"

        Dim splits() As String = username.Split("\")
        realmHost = Nothing
        If splits.Length = 2 Then
            Dim tenantName As String = splits(0)
            realmHost = String.Format(realmBaseUrlTemplate, tenantName)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Form-posts to the engine's /api/token. It uses the password grant, or the refresh_token
    ''' grant when refresh_access is True. A valid password grant saves the username and encrypted
    ''' password for CheckSavedLogin. A TaskCanceledException, which HttpClient raises when the 150
    ''' s Timeout elapses, returns error 1007; any other exception propagates to the caller.
    ''' </summary>
    Private Function SetContent(ByVal userName As String, ByVal passwd As String, ByVal refresh_tkn As String, ByVal refresh_access As Boolean) As ResultValidation

        Dim realmHost As String = ENGINE_ROOT_URL
        If GetRealmHostFromUsername(userName, realmHost) Then
        End If

        Dim url As String = ENGINE_ROOT_URL + "/api/token"

        'Create the POST Request values
        '    grant_type:password
        '    username:user_name
        '    password:passwd
        Dim postContentValues As New Dictionary(Of String, String)
        postContentValues.Add("grant_type", If(refresh_access = False, "password", "refresh_token"))
        If refresh_access = False Then
            postContentValues.Add("username", userName)
            postContentValues.Add("password", passwd)
        Else
            postContentValues.Add("refresh_token", refresh_tkn)
        End If

        'Append the passwods as encoded form
        Dim formEncodedContent As New FormUrlEncodedContent(postContentValues)

        Dim result As ResultValidation

        Try
            Dim response = Client.PostAsync(url, formEncodedContent).GetAwaiter().GetResult()
            result = ParseTokenFromResponse(response)

            ' If the connection has been done with the plain text info coming from the login popup 
            ' we obfuscated the data and save it on the regedit
            If refresh_access = False AndAlso result.IsValid Then
                Dim dataToSave As String
                dataToSave = Crypto.Encrypt(passwd)
                RegEfFull.SetSettingValue("EfSettingsU", userName)
                RegEfFull.SetSettingValue("EfSettingsP2", dataToSave)
            End If
        Catch ex As System.Threading.Tasks.TaskCanceledException
            log.Error("SetContent", ex)
            Return ResultValidation.GetInvalidResult("#Err 1007 - Service Unavailable", 0)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' The next Token read then finds no token and requests a new one.
    ''' </summary>
    Public Sub ClearToken()
        jwtSecurityToken = Nothing
    End Sub

    ''' <summary>
    ''' Returns True only when a token exists and its ValidTo is more than 30 seconds after
    ''' DateTime.Now. With 31 s left it returns True; with exactly 30 s it returns False.
    ''' </summary>
    Public Function CheckTokenLifeTime() As Boolean
        If jwtSecurityToken Is Nothing Then
            Return False
        End If
        ' Evaluate then Token lifetime with his relative expiration date
        Dim diff As TimeSpan
        diff = jwtSecurityToken.ValidTo - DateTime.Now
        If (diff.TotalSeconds > 30) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds the shared client only while Client is Nothing and reuses any proxy and cookie
    ''' container already created. It also sets the process-wide ServicePointManager protocol to TLS
    ''' 1.2, which affects every connection in the process that relies on that setting.
    ''' </summary>
    Private Shared Sub EnsureHttpClientInitialized()
        If Client Is Nothing Then
            If proxy Is Nothing Then
                proxy = Common.Business.Proxy.getWebProxy()
            End If
            If _CookieContainer Is Nothing Then
                _CookieContainer = New System.Net.CookieContainer
            End If
            clientHandler = New HttpClientHandler() With {
                .Proxy = proxy,
                .CookieContainer = _CookieContainer
                }
            Client = New HttpClient(clientHandler) With {
                .Timeout = TimeSpan.FromSeconds(150)
            }

            'Force TLS 1.2 to comply with PCI and Production health check
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

        End If
    End Sub

End Class
