' Fetches data from the analytics server through one of two transports, chosen by
' UserProfile.ConnectionMode: a shared Internet Explorer instance driven over COM, or the HTTP
' client in ModCookieWebClientOld. GetDataFromServer is the entry point. On the browser path,
' callURL navigates and waits for the page, and GetHtmlTableFromBrowser2 turns it into a
' two-dimensional array. Helpers such as getData, getIndexDataJson and GetCompanyListOld reshape
' that array into rows or ClsCompany collections. The browser lives in one module field:
' TestAndSetBrowser creates it on demand, it is used under BrowserLock, and CloseIe or
' CheckIEActivity closes it. The module also gets a signed-in URL from the desktop terminal over
' COM and posts activity reports on background threads.
Imports System.IO
Imports System.Threading
Imports Lantetix.Excel.Common.Business
Imports Lantetix.Excel.Common.Business.UserLists
Imports Lantetix.Excel.Common.Model.UserLists
Imports log4net
Imports mshtml
Imports SHDocVw
Imports System.Net

Module Mod_WebQuery


    Private ReadOnly Log As ILog = log4net.LogManager.GetLogger("Mod_WebQuery")
    ''' <summary>
    ''' Retries allowed after the first attempt in PartnerConnection, so 2 gives up to three
    ''' attempts before it returns "-1".
    ''' </summary>
    Private MaxRetryCount As Integer = 2
    ''' <summary>
    ''' Serialises every use of the single browser in GetDataFromBrowser; a Return inside the
    ''' SyncLock still releases it.
    ''' </summary>
    Private ReadOnly BrowserLock As New Object

    ''' <summary>
    ''' UserProfile.ConnectionMode: how the server is reached. IE drives the browser (the
    ''' "Standard" mode, "IE Protected" with ConnectionUseIeMedium); CookieJsonTCB ("Advanced") goes
    ''' through the HTTP client of ModCookieWebClientOld and is the only one that allows several
    ''' threads.
    ''' </summary>
    Public Enum eConnectionMode
        IE = 1
        ''' <summary>
        ''' Any mode other than CookieJsonTCB, including this one, takes the browser path in
        ''' GetDataFromServer, and GetDataCallBack does nothing for it.
        ''' </summary>
        SOCKET_IE_SKYPE = 2
        CookieJsonTCB = 4
    End Enum

#Region "GestionIE"

    ''' <summary>
    ''' Only GetQueryError(-1) sets this to INTERNET_OFF; a successful query sets it to INTERNET_ON,
    ''' and only the OFF to ON change refreshes the notify icon.
    ''' </summary>
    Public InternetStatus As Integer '-1=No Internet, 0=No Change, 1=Internet OK
    Public Const INTERNET_ON As Integer = 1
    Public Const INTERNET_OFF As Integer = -1
    Public Const INTERNET_NONE As Integer = 0
    ''' <summary>
    ''' Stamped at each browser query; CheckIEActivity compares it with the clock to close an idle
    ''' browser.
    ''' </summary>
    Public LastIEActivity As DateTime
    ''' <summary>
    ''' The one shared browser COM object. It is Nothing until TestAndSetBrowser creates it and
    ''' again after CloseIe, and callURL may replace it when navigation raises a COM error.
    ''' </summary>
    Private _wbBrowser As Object

    ''' <summary>
    ''' Maps a result code to a user message; unknown codes give "". Asking for -1 also marks the
    ''' connection as off. For -6 it suggests whichever browser mode is not currently selected.
    ''' </summary>
    Function GetQueryError(res As Integer) As String
        If res = 0 Then
            GetQueryError = "Success!"
        ElseIf res = -1 Then
            GetQueryError = "Unable to connect to Lantetix Analytics server. Check Internet Connection!"
            InternetStatus = INTERNET_OFF
        ElseIf res = -6 Then
            If UserProfile.ConnectionUseIeMedium Then
                GetQueryError = "Internet Explorer communication error. Please change Connection Mode to '3- Advanced' or '1- Standard'"
            Else
                GetQueryError = "Internet Explorer communication error. Please change Connection Mode to '3- Advanced' or '2- IE Protected'"
            End If
        ElseIf res = -7 Then
            GetQueryError = "Advanced Mode error : Canno't load dll. Please change Connection Mode to 'Standard'"
        ElseIf res = -2 Then
            GetQueryError = "Not connected." & Chr(13) & Chr(10) & "Please login!"
        ElseIf res = -11 Then
            GetQueryError = "Empty answer from Lantetix Analytics' server !"
        ElseIf res = -12 Then
            GetQueryError = "To use the Excel Add-in, please launch the Terminal and click Connect"
        ElseIf res = -13 Then
            GetQueryError =
                "Your current version of the Lantetix terminal does not support the Lantetix Analytics Excel add-in. You should run version 5.5 or higher"
        ElseIf res = -14 Then
            GetQueryError =
                "You are not connected to the Lantetix terminal. Please install it and connect before using Lantetix Analytics Excel add-in"
        ElseIf res = -15 Then
            GetQueryError =
                "Only 'Lantetix Enterprise' licenses can access to the Lantetix Analytics Excel add-in. Please check your Lantetix login"
        ElseIf res = -18 Then
            GetQueryError = "Login timeout!"
        ElseIf res = -25 Then
            GetQueryError = "Multi-Thread requires connection mode : Advanced!"
        Else
            GetQueryError = ""
        End If
    End Function

    ''' <summary>
    ''' Even when Quit throws, the object still goes to RCO and the field is cleared, so the next
    ''' TestAndSetBrowser builds a new instance.
    ''' </summary>
    Sub CloseIe()
        If Not IsNothing(_wbBrowser) Then
            Try
                _wbBrowser.Quit()
            Catch ex As Exception
                Log.Error("CloseIe", ex)
            End Try
            RCO(_wbBrowser)
            _wbBrowser = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Sends a query to the Analytics server and puts its reply in DataOut as a two-dimensional
    ''' array of cell texts: the rows and cells of the reply's table, or one row holding the reply's
    ''' text when it has no table. Returns 0, or a negative code that GetQueryError explains (-1 no
    ''' connection, -2 not logged in, -6 browser error, -11 empty answer).
    ''' </summary>
    Public Function GetDataFromServer(ByVal QueryString As String, ByRef DataOut As Object) As Integer
        Log.Info("    -> GetDataFromServer")
        Dim res As Integer
        If UserProfile.ConnectionMode = eConnectionMode.CookieJsonTCB Then
            res = ModCookieWebClientOld.WebGetHtml(QueryString, DataOut)
        Else
            res = GetDataFromBrowser(QueryString, DataOut)
        End If
        ' A zero result with no data becomes -11, so a zero return always comes with data.
        If res = 0 AndAlso IsNothing(DataOut) Then res = -11
        If res <> 0 Then Log.Warn("GetDataFromServer (" & res & ") " & QueryString)
        Return res
    End Function

    ''' <summary>
    ''' The browser modes: one browser, shared by all callers, loads the query and its page is read
    ''' as ParseResponse reads the HTTP client's replies.
    ''' </summary>
    Private Function GetDataFromBrowser(ByVal QueryString As String, ByRef DataOut As Object) As Integer
        ' The random parameter (0 to 999999) makes each request URL differ, so the browser does
        ' not hand back a cached page for a repeated query.
        QueryString = EncodeURL(QueryString, False) & "&Random=" & Int(1000000 * Rnd())
        Log.Debug("-> Sending Query [" & QueryString & "]")
        SyncLock BrowserLock
            LastIEActivity = DateTime.Now
            TestAndSetBrowser()
            ' TestAndSetBrowser leaves the field Nothing when no browser could be created, which
            ' is reported as -6.
            If IsNothing(_wbBrowser) Then Return -6
            _wbBrowser.Visible = UserProfile.IEVisible
            Dim res As Integer = callURL(_wbBrowser, QueryString)
            If res <> 0 Then Return res
            Dim table As Array = GetHtmlTableFromBrowser2(_wbBrowser)
            ' The not-logged-in reply is a row "-1", "Not connected" and needs at least two
            ' columns. A 1x1 array holding -1 from an empty page therefore passes through as data.
            ' DataOut is left untouched for -2.
            If UBound(table, 2) >= 1 AndAlso CStr(table(0, 0)) = "-1" AndAlso CStr(table(0, 1)) = "Not connected" Then Return -2
            DataOut = table
        End SyncLock
        ' Status is updated only after a successful read and outside the lock.
        If InternetStatus = INTERNET_OFF Then
            InternetStatus = INTERNET_ON
            RefreshNotifyIconStatus()
        ElseIf InternetStatus = INTERNET_NONE Then
            InternetStatus = INTERNET_ON
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Callback variant for TSQuotes. In CookieJsonTCB mode it fetches synchronously, parses the
    ''' reply and hands the code and data to myTSQ.DataCallBack. In any other mode it does nothing
    ''' and the callback is never called.
    ''' </summary>
    Sub GetDataCallBack(ByVal QueryString As String, myTSQ As TSQuotes)
        Log.Info("    -> GetDataFromServer")
        QueryString = EncodeURL(QueryString, False)
        QueryString = QueryString & "&Random=" & Int(1000000 * Rnd())
        Log.Debug("-> Sending Query [" & QueryString & "]")
        If UserProfile.ConnectionMode = eConnectionMode.CookieJsonTCB Then
            Dim res As Integer
            Dim ResDataOut As Object = Nothing
            Dim response As String = ModCookieWebClientOld.GetSyncStringData(QueryString, True)
            ' Unlike GetDataFromServer, a zero code with empty data is not turned into -11 here,
            ' and the icon is not refreshed when the status changes.
            res = ModCookieWebClientOld.ParseResponse(response, ResDataOut)

            If res = 0 Then
                If InternetStatus = INTERNET_OFF Then
                    InternetStatus = INTERNET_ON
                ElseIf InternetStatus = INTERNET_NONE Then
                    InternetStatus = INTERNET_ON
                End If
            End If
            myTSQ.DataCallBack(res, ResDataOut)
        End If
    End Sub


#End Region

#Region "LowLevelFunctions"

    ''' <summary>
    ''' Navigates the given browser to url and blocks until the page is complete. Returns 0, -1 when
    ''' the browser landed on its DNS error page, or -6 on any other failure.
    ''' </summary>
    Function callURL(ByVal _wbBrowser As Object, ByVal url As String) As Integer
        Dim doc As IHTMLDocument2
        Dim urlBrowser As String

        Try
            TestAndSetBrowser()

            ' A COMException from Navigate replaces the browser with a fresh one
            ' (TestAndSetBrowser(True) closes the old one). The local reference then rebinds to
            ' the new module field, visibility is reapplied and Navigate is tried again. If no
            ' replacement can be created, the error raised inside the handler reaches the outer
            ' Catch and gives -6.
            Do
                Try
                    _wbBrowser.Navigate(url)
                    Exit Do
                Catch ex As System.Runtime.InteropServices.COMException
                    Log.Error("callURL", ex)
                    TestAndSetBrowser(True)
                    _wbBrowser = Mod_WebQuery._wbBrowser
                    If UserProfile.IEVisible Then
                        _wbBrowser.Visible = True
                    Else
                        _wbBrowser.Visible = False
                    End If
                Catch ex As Exception
                    Log.Error("callURL", ex)
                    Return -6
                End Try
            Loop

            ' Both waits poll every 20 ms with no time limit, and DoEvents keeps the calling
            ' thread's messages flowing meanwhile. Busy must clear first, then ReadyState must
            ' reach complete.
            While _wbBrowser.Busy 'Wait while loading the page
                Application.DoEvents()
                Sleep(20)
            End While
            While _wbBrowser.ReadyState <>
                  tagREADYSTATE.READYSTATE_COMPLETE 'Wait until ready_state = complete
                Application.DoEvents()
                Sleep(20)
            End While
            doc = CType(_wbBrowser.Document, IHTMLDocument2)
            urlBrowser = doc.url
            ' A failed name lookup leaves the browser on its built-in dnserror.htm page, which is
            ' the only no-connection signal on this path.
            If InStr(urlBrowser, "dnserror.htm") > 0 Then
                Log.Warn(
                    "===== Lantetix Excel Add-in : CallURL() -> DSNERROR.HTM - No Internet Connection ======")
                Return -1
            Else
                Return 0
            End If
        Catch ex As Exception
            Log.Error("callURL", ex)
            Return -6
        End Try
    End Function


    ''' <summary>
    ''' Converts the loaded page into a 2-D array with ClsHtmlParser.GetSimpleHtml. When parsing
    ''' yields nothing, the result is a 1x1 array holding the raw text, or the integer -1 if that
    ''' text is empty.
    ''' </summary>
    Private Function GetHtmlTableFromBrowser2(ByRef _wbBrowser As Object) As Array
        Dim doc As HTMLDocument = CType(_wbBrowser.Document, HTMLDocument)
        Dim tableaux As IHTMLElementCollection
        tableaux = doc.getElementsByTagName("TABLE")
        ' Without any TABLE element, the page's visible text (outerText) is parsed. A parser
        ' exception is logged and handled like an empty result.
        If tableaux.length = 0 Then
            'Pas de table
            Dim ret As Array
            Try
                Dim ClsHtml As New ClsHtmlParser("", doc.documentElement.outerText.ToString())
                ret = ClsHtml.GetSimpleHtml()
            Catch ex As Exception
                Log.Error("GetHtmlTableFromBrowser2", ex)
                ret = Nothing
            End Try
            If IsNothing(ret) Then
                ret = Array.CreateInstance(GetType(Object), 1, 1)
                If doc.documentElement.outerText = "" Then
                    ret(0, 0) = -1
                Else
                    ret(0, 0) = doc.documentElement.outerText
                End If
            End If
            Return ret
        Else
            ' With tables, the HTML of the document's active element is parsed. A parser exception
            ' here is not caught and propagates to the caller.
            Dim texthtml As String = doc.activeElement.innerHTML
            Dim ClsHtml As New ClsHtmlParser("", texthtml)
            Dim ret As Array = ClsHtml.GetSimpleHtml()
            If Not IsNothing(ret) Then
                Return ret
            Else
                ret = Array.CreateInstance(GetType(Object), 1, 1)
                If texthtml = "" Then
                    ret(0, 0) = -1
                Else
                    ret(0, 0) = texthtml
                End If
                Return ret
            End If
        End If
    End Function

    Public Sub SendLogToServer(ByVal p1 As String, ByVal p2 As String, ByVal p3 As String)
        ' The lambda captures the three values, and the caller never waits for the request.
        Dim Tcb As New Thread(Sub() callLogXLactivities(p1, p2, p3))
        Tcb.Name = "callLogXLactivities"
        Tcb.IsBackground = True ' use background threads as it may stay active in some cases
        Tcb.Start()
    End Sub
    ''' <summary>
    ''' Sends one activity record as GET parameters, with p0 the user name and p1 to p3 the given
    ''' values. Nothing is sent without a user name or for a trader profile.
    ''' </summary>
    Private Sub callLogXLactivities(p1 As String, p2 As String, p3 As String)
        Program.SetThreadName("SendReportingToServer_" & RandonT.Next)
        Try
            Dim urlReporting As String
            Dim Username As String = UserProfile.UserName
            If String.IsNullOrWhiteSpace(Username) Then
                Exit Sub
            End If
            If UserProfile.IsTrader Then
                Exit Sub
            End If
            urlReporting = UserProfile.RootUrl & "logXLactivities.jsp?nb=4&p0=" & Username & "&p1=" & p1 & "&p2=" & p2 & "&p3=" & p3
            Log.Debug("SendReportingToServer: " & urlReporting)
            Dim uriReporting As New Uri(urlReporting)
            Dim requestReporting As WebRequest = WebRequest.Create(uriReporting)
            ' One-second timeout. Timeouts and HTTP errors arrive as WebException, which is
            ' swallowed without logging; other failures are logged.
            requestReporting.Timeout = 1000

            ' Only the round trip matters, so the response is closed at once to release the
            ' connection.
            requestReporting.GetResponse().Close()

        Catch ew As WebException

        Catch ex As Exception
            Log.Error("callLogXLactivities", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Closes the shared browser once ten minutes have passed since LastIEActivity. With no
    ''' browser, or with recent use, it does nothing.
    ''' </summary>
    Sub CheckIEActivity()
        If Not IsNothing(_wbBrowser) Then
            If DateDiff(DateInterval.Minute, LastIEActivity, DateTime.Now) < 10 Then
                Exit Sub
            End If
            CloseIe()
        End If
    End Sub

    ''' <summary>
    ''' Creates the shared browser only when none exists, or when ModeForce is set, in which case it
    ''' first closes the current one. With ConnectionUseIeMedium it tries InternetExplorerMedium,
    ''' then falls back to InternetExplorer. If creation fails, the field stays Nothing and only a
    ''' log entry records it.
    ''' </summary>
    Sub TestAndSetBrowser(Optional ByVal ModeForce As Boolean = False)
        If IsNothing(_wbBrowser) Or ModeForce Then
            If ModeForce Then
                CloseIe()
            End If
            If UserProfile.ConnectionUseIeMedium Then
                Try
                    _wbBrowser = New InternetExplorerMedium()
                    Log.Info(
                        "===== Lantetix Excel Add-in : New InternetExplorerMedium ======")
                Catch eaes As Exception
                    'create falied may because IE is not configured
                    Log.Error("TestAndSetBrowser - InternetExplorerMedium", eaes)
                    Try
                        _wbBrowser = New InternetExplorer()
                        Log.Info(
                            "===== Lantetix Excel Add-in : New InternetExplorer ======")
                    Catch ex As Exception
                        Log.Error("4538 TestAndSetBrowser Failed", ex)
                    End Try
                End Try
            Else
                Try
                    _wbBrowser = New InternetExplorer()
                    Log.Info(
                        "===== Lantetix Excel Add-in : New InternetExplorer ======")
                Catch ex As Exception
                    Log.Error("4539 TestAndSetBrowser Failed", ex)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Asks the desktop terminal, through COM automation, for a signed-in portal URL. Returns that
    ''' URL, or a numeric code as a string that GetQueryError explains: "-13" object not creatable,
    ''' "-14" not logged in, "-15" neither feature enabled, "-1" no URL or retries used up.
    ''' </summary>
    Public Function PartnerConnection() As String
        Dim RetryCount As Integer = MaxRetryCount
        Dim LantetixTerminal As Object = Nothing
        ' An exception from the feature checks or the parse decrements RetryCount and recreates
        ' the terminal object. With MaxRetryCount 2 the loop runs with counts 2, 1 and 0 before
        ' returning "-1". A failed CreateObject returns "-13" at once, without retrying.
        While (RetryCount >= 0)
            Try
                LantetixTerminal = CreateObject("Obnelia.LantetixApplication")
            Catch ex As Exception
                Log.Error("New LantetixApplication (-13)", ex)
                If Not IsNothing(LantetixTerminal) Then
                    RCO(LantetixTerminal)
                End If
                Return "-13"
            End Try

            Try

                ' JaltarelPlus is checked first, so a terminal with both features stores "NO" for
                ' EfPartnerIPT.
                If LantetixTerminal.FeatureEnabled("JaltarelPlus") Then
                    Dim strResultEf As String = LantetixParseConnection(LantetixTerminal)
                    ' A successful result is a URL, which is not numeric, so the setting is
                    ' written only on success; error codes such as "-14" leave it unchanged.
                    If Not IsNumeric(strResultEf) Then
                        RegEfFull.SetSettingValue("EfPartnerIPT", "NO")
                    End If
                    Return strResultEf
                ElseIf (LantetixTerminal.FeatureEnabled("Jaltarel")) Then
                    Dim strResultEf As String = LantetixParseConnection(LantetixTerminal)
                    If Not IsNumeric(strResultEf) Then
                        RegEfFull.SetSettingValue("EfPartnerIPT", "YES")
                    End If
                    Return strResultEf
                Else
                    RCO(LantetixTerminal)
                    Return "-15"
                End If

            Catch ex As Exception
                Log.Error("PartnerConnection", ex)
                Try
                    RetryCount -= 1
                Catch exi As Exception
                    Log.Error("PartnerConnection (-13) RetryCount: " & RetryCount, exi)
                    Return "-13"
                End Try
            End Try
        End While
        Return "-1"

    End Function
    ''' <summary>
    ''' Requires logged-in state 1, otherwise returns "-14". From the URL's first &amp;-separated
    ''' segment containing "usr", it takes the text after "=" in upper case as the user name, e.g.
    ''' "a=1&amp;usr=abc&amp;b=2" gives "ABC". It stores that name, clears the stored password, logs
    ''' any error there and still returns the URL. The terminal object goes to RCO on every path,
    ''' and an empty URL gives "-1".
    ''' </summary>
    Private Function LantetixParseConnection(ByRef LantetixTerminal As Object) As String
        Dim _strUsername As String = ""
        Dim nstate As Integer
        nstate = LantetixTerminal.GetLoggedInState(Nothing)
        If (nstate = 1) Then
            Dim UrlResult As String
            UrlResult = LantetixTerminal.GetFullURL(UserProfile.UrlProtocol & "www.analytics-portal.example/")
            If (UrlResult <> "") Then
                Try
                    Dim intCount As Integer = Split(UrlResult, "&").Count
                    For intLoop = 0 To intCount
                        If Split(UrlResult, "&")(intLoop).Contains("usr") Then
                            _strUsername = UCase(Split(Split(UrlResult, "&")(intLoop), "=")(1))
                            Exit For
                        End If
                    Next
                    RegEfFull.SetSettingValue("EfSettingsU", _strUsername)
                    UserProfile.UserName = _strUsername
                    RegEfFull.SetSettingValue("EfSettingsP2", "")
                    UserProfile.Password = ""
                Catch ex As Exception
                    Log.Error("PartnerConnection - FullUrl not Empty", ex)
                End Try
                RCO(LantetixTerminal)
                Return UrlResult
            End If
        Else
            Log.Warn("LantetixTerminal.GetLoggedInState(Nothing) == 1 (-14)")
            RCO(LantetixTerminal)
            Return "-14"
        End If

        RCO(LantetixTerminal)
        Return "-1"

    End Function
    ''' <summary>
    ''' Returns whatever array GetDataFromServer produced, ignoring its result code. Gives Nothing
    ''' when no data arrived or the call threw.
    ''' </summary>
    Public Function getData(Query As String) As Array

        Dim oDataOut1 As Array = Nothing
        Try
            GetDataFromServer(Query, oDataOut1)
        Catch ex As Exception
            Log.Error("getData", ex)
            Return Nothing
        End Try
        Return oDataOut1
    End Function

    ''' <summary>
    ''' Expects cell (0,0) to hold a JSON object whose mcsdataresults list starts with a header
    ''' entry. The result has mcstotal rows and six columns, filled from each data entry shifted up
    ''' one row: with mcstotal 3 and four entries, entries 1 to 3 land in rows 0 to 2. Any failure
    ''' gives Nothing.
    ''' </summary>
    Public Function getIndexDataJson(Query As String) As Array
        Dim oDataOut As Array = Nothing
        Dim oDataReturn As Array
        Dim objJson As Newtonsoft.Json.Linq.JObject
        Dim objData As Newtonsoft.Json.Linq.JArray
        Try
            GetDataFromServer(Query, oDataOut)
            ' A reply with no data is requested once more before parsing.
            If IsNothing(oDataOut) Then
                GetDataFromServer(Query, oDataOut)
            End If
            objJson = Newtonsoft.Json.Linq.JObject.Parse(oDataOut(0, 0).ToString)
            oDataReturn = Array.CreateInstance(GetType(Object), CInt(objJson.GetValue("mcstotal")), 6)
            objData = objJson.GetValue("mcsdataresults")
            Dim qc As Integer = 0
            For Each dr As Newtonsoft.Json.Linq.JArray In objData
                If qc > 0 Then
                    oDataReturn(qc - 1, 0) = dr(0)
                    oDataReturn(qc - 1, 1) = dr(1)
                    oDataReturn(qc - 1, 2) = dr(2)
                    oDataReturn(qc - 1, 3) = dr(3)
                    oDataReturn(qc - 1, 4) = dr(4)
                    oDataReturn(qc - 1, 5) = dr(5)
                End If
                qc += 1
            Next
            getIndexDataJson = oDataReturn
        Catch ex As Exception
            Log.Error("getIndexDataJson", ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds ClsCompany objects from a query reply that comes in one of three shapes, chosen
    ''' below. On any error it shows a message box and returns the companies collected so far.
    ''' </summary>
    Public Function GetCompanyListOld(Query As String) As Collection
        Dim oDataOut1 As Array = Nothing
        Dim cCompany As New Collection
        Try
            GetDataFromServer(Query, oDataOut1)
            If IsNothing(oDataOut1) Then
                GetDataFromServer(Query, oDataOut1)
            End If
            ' Replies to queries containing "magic" or "sembis" are a plain table: column 0 is the
            ' code, column 1 the name, and the other fields stay empty.
            If Query.Contains("magic") Or Query.Contains("sembis") Then
                If Not IsNothing(oDataOut1) Then
                    For qc As Integer = 0 To oDataOut1.GetLength(0) - 1
                        Dim oCompany As New ClsCompany
                        oCompany.Code = oDataOut1(qc, 0).ToString
                        oCompany.Active = ""
                        oCompany.Name = oDataOut1(qc, 1).ToString
                        oCompany.Country = ""
                        oCompany.Isin = ""
                        oCompany.Ticker = ""
                        cCompany.Add(oCompany)
                    Next
                End If
                Return cCompany
            End If
            ' Otherwise cell (0,0) holds JSON. An object starting with the 11 characters
            ' {"mcstotal" has a header entry, which is skipped, and columns code, active, ticker,
            ' country, name, ISIN.
            If Left(oDataOut1(0, 0).ToString, 11) = "{""mcstotal""" Then
                Dim objJson As Newtonsoft.Json.Linq.JObject
                Dim objData As Newtonsoft.Json.Linq.JArray
                objJson = Newtonsoft.Json.Linq.JObject.Parse(oDataOut1(0, 0).ToString)
                objData = objJson.GetValue("mcsdataresults")
                Dim qc As Integer = 0
                For Each dr As Newtonsoft.Json.Linq.JArray In objData
                    If qc > 0 Then
                        Dim oCompany As New ClsCompany
                        oCompany.Code = dr(0)
                        oCompany.Active = dr(1)
                        oCompany.Name = dr(4)
                        oCompany.Country = dr(3)
                        oCompany.Isin = dr(5)
                        oCompany.Ticker = dr(2)
                        cCompany.Add(oCompany)
                    End If
                    qc += 1
                Next
            Else
                ' Anything else is parsed as a bare JSON array with no header, in the order code,
                ' country, name, ISIN, ticker.
                Dim objData As Newtonsoft.Json.Linq.JArray
                objData = Newtonsoft.Json.Linq.JArray.Parse(oDataOut1(0, 0).ToString)
                Dim qc As Integer = 0
                For Each dr As Newtonsoft.Json.Linq.JArray In objData
                    Dim oCompany As New ClsCompany
                    oCompany.Code = dr(0)
                    oCompany.Active = ""
                    oCompany.Country = dr(1)
                    oCompany.Name = dr(2)
                    oCompany.Isin = dr(3)
                    oCompany.Ticker = dr(4)
                    cCompany.Add(oCompany)
                    qc += 1
                Next
            End If
            Return cCompany
        Catch ex As Exception
            FormMain.InvoqueIfMessageBox("Error downloading constituants!", System.Windows.MessageBoxButton.OK, "", Nothing, False)
            Log.Error("GetCompanyList", ex)
            Return cCompany
        End Try
    End Function

    ''' <summary>
    '''     Gets a list of companies (peers) for a given user list
    ''' </summary>
    ''' <param name="listName">Name of the userlist to return companies for</param>
    ''' <returns>Collection of ClsCompany objects for Userlist with given Name or empty collection</returns>
    Public Function GetCompanyList(ByVal listName As String) As Collection
        Dim companyCol As New Collection
        Dim adapterService As New AdapterService
        Try
            ' On failure the user sees a message box and gets an empty collection; a Nothing peer
            ' list also maps to an empty collection.
            Dim peers As List(Of PeerDto) = adapterService.GetUserListDetailsByName(listName)
            companyCol = MapPeersToClsCompanyCollection(peers)
            Return companyCol
        Catch ex As Exception
            FormMain.InvoqueIfMessageBox("Error downloading constituants!", System.Windows.MessageBoxButton.OK, "", Nothing, False)
            Log.Error("GetCompanyList", ex)
            Return New Collection
        End Try
    End Function

    ''' <summary>
    ''' Same as GetCompanyList, but uses the peers that AdapterService.GetPeers returns for a peer
    ''' type and a company code.
    ''' </summary>
    Public Function GetPeerGroupList(peerType As AppFolder.PeerTypeEnum, companyCode As _
                                     String) As Collection
        Dim companyCol As New Collection
        Dim adapterService As New AdapterService
        Try
            Dim peers As List(Of PeerDto) = adapterService.GetPeers(peerType, companyCode)
            companyCol = MapPeersToClsCompanyCollection(peers)
            Return companyCol
        Catch ex As Exception
            FormMain.InvoqueIfMessageBox("Error downloading constituants!", System.Windows.MessageBoxButton.OK, "", Nothing, False)
            Log.Error("GetPeerGroupList", ex)
            Return New Collection
        End Try
    End Function

    ''' <summary>
    ''' Copies each PeerDto into a ClsCompany, using the three-letter country code and leaving
    ''' Active unset. Nothing yields an empty collection, and items are added in list order to a
    ''' 1-based Collection.
    ''' </summary>
    Private Function MapPeersToClsCompanyCollection(ByVal peers As List(Of PeerDto)) As _
        Collection
        Dim companyCol As New Collection
        If peers IsNot Nothing Then
            For Each peer As PeerDto In peers
                Dim oCompany As New ClsCompany
                oCompany.Code = peer.CompanyCode
                oCompany.Name = peer.CompanyName
                oCompany.Isin = peer.Isin
                oCompany.Ticker = peer.Ticker
                oCompany.Country = peer.CountryCodeThreeLetter
                companyCol.Add(oCompany)
            Next
        End If
        Return companyCol
    End Function
#End Region

End Module
