Imports System.IO
Imports Newtonsoft.Json
Imports log4net
Imports Lantetix.Excel.Common
Imports Lantetix.Excel.Common.Business

''' <summary>
''' Holds the signed-in user's credentials, the licence flags sent by the server, and the settings
''' read from the registry through RegEfFull and from the EfConfig.dat file. It also decides the
''' connection status. One shared instance is reached through UserProfile, and its constructor loads
''' all of these settings before first use.
''' </summary>
Public Class ClsUserProfile
    ''' <summary>
    ''' The constructor hands this key to Crypto.KeyEncrypt before InitGlobalVarAndReadEfConfig
    ''' decrypts the stored password and before SaveSettings encrypts it, so that assignment must
    ''' stay first.
    ''' </summary>
    Const KEY_ENCRYPT = "ENCRYPTION_KEY_PLACEHOLDER"
    ''' <summary>
    ''' Runs QueryServeurIaConnection in the background. GetIaConnectionStatus replaces it only when
    ''' it is Nothing or the previous thread has ended, so it never starts a second check while one
    ''' is still alive.
    ''' </summary>
    Dim myConnectThread As Threading.Thread
    ''' <summary>
    ''' Backing field for UserProfile, created on first access.
    ''' </summary>
    Private Shared _userProfile As ClsUserProfile

    Public LastSuccessConnectedTime As Date
    Public MsgErr As String = ""
    Public ConnectionUseIeMedium As Boolean = False
    ''' <summary>
    ''' Year default used until the server sends an FY0 row; an unparsable FY0 value falls back to
    ''' this same call.
    ''' </summary>
    Public DateFY0FromServer As Integer = ModSettings.YearEstimates()
    ''' <summary>
    ''' Only CheckConnection takes this lock, so callers of CheckConnection run their status checks
    ''' one at a time.
    ''' </summary>
    Dim LockObject As New Object
    Public UserName As String = ""
    Public Password As String = ""

    ''' <summary>
    ''' Status of the last check. 0 means connected, -12 means partner mode with no running
    ''' terminal, and -2 is any failure not already negative. The constructor starts it at -21,
    ''' which is neither 0 nor -12, so the first call takes neither shortcut.
    ''' </summary>
    Dim LastConnectionSatus As Integer
    ''' <summary>
    ''' Public copy of LastConnectionSatus. It is refreshed on most return paths of
    ''' GetIaConnectionStatus, but not on the investment-manager return or the IPT early return.
    ''' </summary>
    Public CurrentConnectionSatus As Integer
    ''' <summary>
    ''' When True, GetIaConnectionStatus stops attempting automatic sign-in unless its caller forces
    ''' it. It is cleared by a successful TryAutoLogin, by partner mode without stored credentials,
    ''' or when a terminal comes back after a -12 status.
    ''' </summary>
    Dim HasAutologinFailed As Boolean

    ''' <summary>
    ''' Limit returned by MaxCompaniesInPG when the config file sets no QRMAX value.
    ''' </summary>
    Const MaxCompaniesInPGCFPremium As Integer = 3000

    Public IsPremium As Boolean
    Public IsTrader As Boolean
    Public IsAnalyst As Boolean
    Public IsAnalystLantetix As Boolean
    Public IsAdvisor As Boolean
    Public IsInvestorPlus As Boolean
    Public IsReutersEstimates As Boolean
    Public IsExcelUser As Boolean
    Public IsAdmin As Boolean
    Public IsZZZView As Boolean
    Public IsFY3View As Boolean
    Public AutoLogin As Boolean
    Public MyInputPath As String = ""

    'Copie dans InDir plus vers /InTemp
    Public Const CopyToInDirOld As Boolean = True
    Public IEVisible As Boolean
    Public DisableSoundAlert As Boolean
    Public MultiThread As Boolean
    Public MemCache As Boolean
    Public ProgressBarVisible As Boolean
    Public DisplayUpdate As Boolean

    Public CheckUpdateAtStartUp As Boolean
    Public CheckBetaUpdates As Boolean

    Public ConvertGalsatoCode As Boolean

    Public LoadAtStartUp As Boolean
    Public CalcModeAuto As Boolean

    Dim _MaxTsThread As Integer
    Dim _MaxWorkThread As Integer
    ''' <summary>
    ''' Mode 4 is the only mode in which the thread-count properties return non-zero values and
    ''' sign-in goes through ModCookieWebClientOld.WebLogin. The config file may set 0, 1, 2 or 4.
    ''' </summary>
    Dim _ConnectionMode As Integer

    Public ConnectionChanged As Boolean

    Public TimeOut As Integer

    Public LoadAddInHasChanged As Boolean

    Public LoadAddIn As Boolean

    Public SkipBest As Boolean
    Public ConnectionAlreadyDone As Boolean

    Public QRMaxNbCompanies As Integer
    Public RootUrl As String
    Public PortfolioUrl As String

    Public WebNbCompanies As Integer

    Public MaxUrlLength As Integer
    Public SydatixServerSysTime As Date
    Public FieldListId As Integer

    Public CLrememberInstruments As Boolean
    Public CLrememberCompanies As Boolean

    Private Shared ReadOnly Log As ILog = LogManager.GetLogger("ClsUserProfile")

    ''' <summary>
    ''' The first read runs the constructor, which reads the registry and the config file, so
    ''' settings are loaded before any caller sees the instance.
    ''' </summary>
    Public Shared ReadOnly Property UserProfile As ClsUserProfile
        Get
            If IsNothing(_userProfile) Then _userProfile = New ClsUserProfile
            Return _userProfile
        End Get
    End Property

    ''' <summary>
    ''' Runs a full status check under the lock with TryAutoLogin False, so failure may open forms.
    ''' It turns any non-zero status into a NoInternet exception.
    ''' </summary>
    Public Sub CheckConnection()
        SyncLock LockObject
            Dim ret As Integer = GetIaConnectionStatus(False)
            If ret <> 0 Then Throw New ClsSydatixException(ClsSydatixException.ErrId.NoInternet)
        End SyncLock
    End Sub

    Public Property ConnectionMode As Integer
        Get
            Return _ConnectionMode
        End Get
        Set(value As Integer)
            _ConnectionMode = value
        End Set
    End Property

    ''' <summary>
    ''' Outside mode 4 the getter reports 0 while the stored value is kept. The setter turns values
    ''' below 1 into 6. When the new value differs from the work-thread count, it deletes the queue
    ''' workers and syncs that count. For example, starting from 3/3, setting 5 deletes the workers
    ''' and leaves both at 5, while setting 0 stores 6 in both.
    ''' </summary>
    Public Property MaxTsThread As Integer
        Get
            If _ConnectionMode = 4 Then
                Return _MaxTsThread
            Else
                Return 0
            End If
        End Get
        Set(value As Integer)
            If value < 1 Then value = 6
            _MaxTsThread = value
            If Not (_MaxWorkThread = value) Then
                ModThreadQueue.DeleteWorkers()
                _MaxWorkThread = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' No setter exists; this count changes only through the MaxTsThread setter or the constructor.
    ''' </summary>
    Public ReadOnly Property MaxWorkThread As Integer
        Get
            If _ConnectionMode = 4 Then
                Return _MaxWorkThread
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property UrlProtocol As String
        Get
            Return "https://"
        End Get
    End Property

    ''' <summary>
    ''' Order matters here: first the crypto key, then the licence flags, then the defaults.
    ''' InitGlobalVarAndReadEfConfig runs last so that registry and config values replace the
    ''' defaults.
    ''' </summary>
    Sub New()
        Crypto.KeyEncrypt = KEY_ENCRYPT
        LastConnectionSatus = -21
        ResetVal()
        FieldListId = -1
        IEVisible = False
        ProgressBarVisible = True
        DisableSoundAlert = False
        DisplayUpdate = True
        MultiThread = True
        MemCache = True
        MyInputPath = ""
        IsExcelUser = False
        ' Mode 4 is set before the config file is read, so a MULTI THREAD line placed before any
        ' CONNECTION MODE line is judged against mode 4.
        ConnectionMode = 4
        ConnectionUseIeMedium = False
        QRMaxNbCompanies = -1
        RootUrl = UrlProtocol + "www.analyticsportal.example/app/"
        PortfolioUrl = UrlProtocol + "portfolios.example/portfolio"
        WebNbCompanies = 100
        MaxUrlLength = 1000
        ' These fields are set directly, bypassing the MaxTsThread setter, so construction never
        ' calls ModThreadQueue.DeleteWorkers.
        _MaxWorkThread = 3
        _MaxTsThread = 3
        ConnectionAlreadyDone = False
        SkipBest = False
        ' This default is replaced in InitGlobalVarAndReadEfConfig, where a missing EfCheckUpdates
        ' entry also counts as True.
        CheckUpdateAtStartUp = AppFolder.ContextExeMode <> AppFolder.ExeMode.ExeTest
        CheckBetaUpdates = False
        ConvertGalsatoCode = False
        LoadAtStartUp = True
        CalcModeAuto = True
        ' An old date keeps the first status check out of both the 90-second and the 3-minute
        ' windows, so the server is actually asked.
        LastSuccessConnectedTime = New Date(2000, 1, 1) 'Long Time ago
        HasAutologinFailed = False
        ' EfPartnerIPT is written as "NO" on every construction, before the config is read.
        RegEfFull.SetSettingValue("EfPartnerIPT", "NO")
        CLrememberInstruments = True
        CLrememberCompanies = True
        LoadAddInHasChanged = False
        InitGlobalVarAndReadEfConfig()

    End Sub

    ''' <summary>
    ''' Clears only the licence flags that AssignKeywordLogin or the config file can set.
    ''' IsExcelUser is not touched.
    ''' </summary>
    Public Sub ResetVal()
        IsPremium = False
        IsAnalyst = False
        IsAdvisor = False
        IsInvestorPlus = False
        IsAnalystLantetix = False

        IsAdmin = False
        IsZZZView = False
        IsFY3View = False
        IsTrader = False
        IsReutersEstimates = False
    End Sub

    ''' <summary>
    ''' The config file sits in the fintemp folder under a fixed name; ReadCfgFile treats a missing
    ''' file as empty.
    ''' </summary>
    Private Function GetCfgFileName() As String
        GetCfgFileName = Path.Combine(AppFolder.getFolder(AppFolder.folderTags.fintemp), "EfConfig.dat")
    End Function
    ''' <summary>
    ''' Worked cases: nolimit True gives 100000. A QRMAX of 500 gives 500, and a QRMAX of 0 gives 0.
    ''' No or unparsable QRMAX leaves -1, which gives 3000.
    ''' </summary>
    Public Function MaxCompaniesInPG(nolimit As Boolean) As Integer
        'If nolimit=true no checking limit of nb companies by params
        If nolimit Then Return 100000
        'retrieve max companies per excelfunction
        If QRMaxNbCompanies > -1 Then Return QRMaxNbCompanies
        Return MaxCompaniesInPGCFPremium

    End Function


    ''' <summary>
    ''' Registry values are read first and the config file last; their keys do not overlap, so the
    ''' order only matters against the constructor defaults.
    ''' </summary>
    Public Sub InitGlobalVarAndReadEfConfig()
        'Login part

        Dim strCurrState As String
        UserName = RegEfFull.GetSettingValue("EfSettingsU")
        ' The password is stored encrypted under EfSettingsP2 and decrypted with the key set on
        ' Crypto by the constructor.
        Password = Crypto.Decrypt(RegEfFull.GetSettingValue("EfSettingsP2"))

        'AutoLogin part
        AutoLogin = True
        ' AutoLogin stays True unless the entry is exactly "NO", so a missing entry means
        ' automatic sign-in.
        strCurrState = RegEfFull.GetSettingValue("EfSettingsAutoL")

        If strCurrState = "NO" Then AutoLogin = False

        ' Error handling is turned off here; any failure in the later registry calls propagates to
        ' the constructor.
        On Error GoTo 0

        'LoadAddIn At start 
        If RegEfFull.GetSettingValue("EfSettingsLoadAddinP") = "" Then RegEfFull.SetSettingValue("EfSettingsLoadAddinP", "1")
        'check updates at start
        strCurrState = RegEfFull.GetSettingValue("EfCheckUpdates")
        ' Any value other than "NO", including an empty or missing entry, turns update checks on.
        CheckUpdateAtStartUp = strCurrState <> "NO"
        'beta update
        strCurrState = RegEfFull.GetSettingValue("EfBetaUpdates")
        ' Beta updates need an explicit value: "YES" turns them on, while "NO" or a missing entry
        ' ("") turns them off.
        CheckBetaUpdates = (strCurrState <> "NO") And (strCurrState <> "")

        ConvertGalsatoCode = RegEfFull.ConvertGALSATOCodeToInstrument()

        'LoadAtStartup
        strCurrState = RegEfFull.GetSettingValue("EfResident")
        ' Only the value "1" enables loading at start-up; "0" or a missing entry leaves it off.
        LoadAtStartUp = False
        If strCurrState = "1" Then LoadAtStartUp = True

        ReadCfgFile()
    End Sub

    ''' <summary>
    ''' Empties the stored user name and password entries. AutoLogin changes only in memory, since
    ''' EfSettingsAutoL is written by SaveSettings.
    ''' </summary>
    Public Sub ProceedResetRegSetings()
        Call RegEfFull.SetSettingValue("EfSettingsU", "")
        UserName = ""
        Call RegEfFull.SetSettingValue("EfSettingsP2", "")
        AutoLogin = False

        Call RegEfFull.SetSettingValue("EfSettingsLoadAddinP", "1")
    End Sub

    Private Function GetBoolString(b As Boolean) As String
        If b Then Return "YES"
        Return "NO"
    End Function

    ''' <summary>
    ''' Credentials are written only when AutoLogin is on; otherwise the user name and password
    ''' entries already in the registry are left as they are.
    ''' </summary>
    Public Sub SaveSettings()
        'login part
        Call RegEfFull.SetSettingValue("EfSettingsAutoL", GetBoolString(AutoLogin))
        If AutoLogin Then
            Call RegEfFull.SetSettingValue("EfSettingsU", UserName)
            Call RegEfFull.SetSettingValue("EfSettingsP2", Crypto.Encrypt(Password))
        End If
        'update
        Call RegEfFull.SetSettingValue("EfCheckUpdates", GetBoolString(CheckUpdateAtStartUp))
        Call RegEfFull.SetSettingValue("EfBetaUpdates", GetBoolString(CheckBetaUpdates))
        Call RegEfFull.SetSettingValue("EfConvertGalsatoCode", GetBoolString(ConvertGalsatoCode))
        'resident
        If LoadAtStartUp Then
            Call RegEfFull.SetSettingValue("EfResident", "1")
        Else

            Call RegEfFull.SetSettingValue("EfResident", "0")
        End If

    End Sub


    ''' <summary>
    ''' Returns 0 when connected, otherwise a negative code. Passing True forces a sign-in attempt
    ''' even after an earlier failure, and keeps the terminal popup and the settings form from
    ''' opening. Checks run in this order: the investment-manager shortcut, the 90-second window,
    ''' the partner terminal, the 3-minute window with a background refresh, a synchronous server
    ''' query, and finally sign-in.
    ''' </summary>
    Public Function GetIaConnectionStatus(TryAutoLogin As Boolean) As Integer
        If RegEfFull.isInvestmentManager() Then
            Return 0
        End If

        ' Within 90 seconds of the last success the answer is 0 at once, with no server call and
        ' no partner check.
        If DateDiff(DateInterval.Second, LastSuccessConnectedTime, Now) < 90 Then
            LastConnectionSatus = 0
            CurrentConnectionSatus = LastConnectionSatus
            Return LastConnectionSatus
        End If
        ' Partner mode needs the terminal process; without it the status is -12, and the popup
        ' opens unless the caller forces sign-in.
        If RegEfFull.isLantetixPartner() Then
            If Not RegEfFull.isIPTRunning() Then
                If Not TryAutoLogin Then myMainForm.InvoqueActivateOrOpenForm("TheLaunchTerminalPopup", Nothing, False)
                LastConnectionSatus = -12
                CurrentConnectionSatus = LastConnectionSatus
                Return LastConnectionSatus
            Else
                ' A terminal that has just returned after a -12 clears the sign-in failure flag
                ' and dates the last success to 1900. That skips both time windows, and since the
                ' status is still -12 the code falls through to sign-in after the 500 ms pause.
                If LastConnectionSatus = -12 Then
                    HasAutologinFailed = False
                    LastSuccessConnectedTime = New Date(1900, 1, 1)
                    Sleep(500)
                End If

                ' The terminal must also accept creation of its COM object; otherwise the status
                ' stays -12.
                If Not IfLantetixTestIfIptRunning() Then
                    LastConnectionSatus = -12
                    CurrentConnectionSatus = LastConnectionSatus
                    Return LastConnectionSatus
                End If
            End If
        End If

        'if the last connection check related to a success connection is less than three minutes and the last connectionCheck is success
        If (DateDiff(DateInterval.Second, LastSuccessConnectedTime, Now) < 3 * 60) And LastConnectionSatus = 0 Then
            'Connection check Thread is not running
            If IsNothing(myConnectThread) Then
                ' Between 90 seconds and 3 minutes after a success, the server is re-checked in
                ' the background while 0 is returned immediately. For example, at 120 seconds a
                ' thread starts. If it fails, it moves LastSuccessConnectedTime back to 2000, so
                ' the next call takes the synchronous branch.
                myConnectThread = New Threading.Thread(AddressOf QueryServeurIaConnection)
                myConnectThread.Name = "ConnectionThread"
                myConnectThread.Start()
            Else
                If Not myConnectThread.IsAlive Then
                    myConnectThread = New Threading.Thread(AddressOf QueryServeurIaConnection)
                    myConnectThread.Name = "ConnectionThread"
                    myConnectThread.Start()
                End If
            End If
            LastConnectionSatus = 0
            CurrentConnectionSatus = LastConnectionSatus
            Return LastConnectionSatus

        ElseIf LastConnectionSatus = 0 Then
            ' In IPT mode a previously good status is accepted without querying the server, and
            ' CurrentConnectionSatus is left as it was.
            If RegEfFull.isLantetixIPT() Then Return 0
            ' The last success is older, or the background check failed: the connection is checked
            ' now, and a lost one goes on to the sign-in below.
            LastConnectionSatus = QueryServeurIaConnection()
            CurrentConnectionSatus = LastConnectionSatus
            If LastConnectionSatus = 0 Then Return LastConnectionSatus

        End If

        ' Sign-in is attempted when automatic sign-in is on and has not failed, or whenever the
        ' caller forces it.
        If (Not HasAutologinFailed And AutoLogin) Or TryAutoLogin Then
            LastConnectionSatus = Me.TryAutoLogin()
            CurrentConnectionSatus = LastConnectionSatus
            If LastConnectionSatus = 0 Then Return 0
        End If

        ' Codes that are already negative, such as -21 or -12, pass through unchanged. A
        ' non-negative leftover becomes -2 so that callers always see a negative failure.
        If Not TryAutoLogin Then myMainForm.InvoqueActivateOrOpenForm("GlobalSettings", ModEnumHelper.TabSettings.Login, False)
        If LastConnectionSatus >= 0 Then LastConnectionSatus = -2

        CurrentConnectionSatus = LastConnectionSatus
        Return LastConnectionSatus
    End Function

    ''' <summary>
    ''' Returns the result of LantetixAnalyticsLogin and sets the failure flag from it. In partner
    ''' mode, the flag can then be overridden by how the terminal connector step goes.
    ''' </summary>
    Public Function TryAutoLogin() As Integer
        Dim Res As Integer = LantetixAnalyticsLogin()
        HasAutologinFailed = Res <> 0

        If RegEfFull.isLantetixPartner() Then
            Try
                Dim lantetixLogin As String = RegEfFull.GetLantetixValue("lantetixLogin")
                Dim lantetixPwd As String = RegEfFull.GetLantetixValue("lantetixPwd")

                'Try to call IPT connector
                If Not String.IsNullOrWhiteSpace(lantetixLogin) AndAlso Not String.IsNullOrWhiteSpace(lantetixPwd) Then
                    ' Connects the terminal connector only when both partner credentials are
                    ' stored and it is not already connected.
                    If Not ClsManageLantetixTS.Instance.IsLantetixConnected() Then ClsManageLantetixTS.Instance.ConnectServer(True)
                Else
                    'Set the flag to false so the connector is tried each time the connection is lost
                    HasAutologinFailed = False
                End If

            Catch ex As Exception
                'connector call failed -> don't try anymore
                HasAutologinFailed = True
            End Try

        End If

        Return Res
    End Function


    ''' <summary>
    ''' Always True outside partner mode. Otherwise the result depends on whether the COM object can
    ''' be created, and the Finally block releases whatever was created through RCO.
    ''' </summary>
    Public Function IfLantetixTestIfIptRunning() As Boolean
        If Not RegEfFull.isLantetixPartner() Then Return True
        Dim MyObj As Object = Nothing
        Try
            MyObj = CreateObject("Ontrade.LantetixApplication")
            Return True
        Catch ex As Exception
            Log.Error(ex)
            Return False
        Finally
            RCO(MyObj)
        End Try

    End Function
    ''' <summary>
    ''' Used both by the background thread and synchronously. Failure resets all session ids and
    ''' ages the last success to 2000, so the next status check cannot use the time windows. Success
    ''' records the current time and sets ConnectionAlreadyDone.
    ''' </summary>
    Private Function QueryServeurIaConnection() As Integer
        Dim MyUrl As String
        Dim MyObj As Object = Nothing

        MyUrl = RootUrl + "isconnected.jsp?Dummy="
        Dim Res As Integer = GetDataFromServer(MyUrl, MyObj)
        If Res <> 0 Then
            ResetAllSID(False)
            LastSuccessConnectedTime = New Date(2000, 1, 1)
            Return Res
        Else
            LastSuccessConnectedTime = Now
            ConnectionAlreadyDone = True
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Builds the sign-in URL, requests it, and on success loads the licence and profile rows from
    ''' the reply. The return value is 0 or the server/partner error code.
    ''' </summary>
    Public Function LantetixAnalyticsLogin() As Integer
        Dim MyUrl As String = ""
        Dim MyResp As Object = Nothing
        Dim ServerResponse As Integer
        Dim Engineversion As String = RegEfFull.GetSettingValue("EfAddinVersion")

        If RegEfFull.isLantetixPartner() Then
            ' PartnerConnection returns either a URL or an error code as text; a numeric string is
            ' returned as the result without any request.
            MyUrl = PartnerConnection()
            'PartnerConnection retourne une URL (String) si le login marche
            'ou un integer avec l'err code si le login ne marche pas.
            If IsNumeric(MyUrl) Then
                Return CInt(MyUrl)
            ElseIf MyUrl <> "" Then
                MyUrl = MyUrl + "&xl=true"
            End If
        Else
            ' The user name and password are URL-escaped. The version is the EfAddinVersion entry
            ' followed by "_" and the mode, for example V_4 in mode 4.
            MyUrl = RootUrl & "xlconnection.jsp?username=" & Uri.EscapeDataString(UserName) & "&password=" & Uri.EscapeDataString(Password) & "&version=" & Engineversion & "_" & ConnectionMode
        End If

        ' In partner mode, when RootUrl points to the current host, an older host name in the
        ' partner URL is rewritten to match. http is upgraded to https only when that rewrite
        ' happened.
        If RegEfFull.isLantetixPartner Then
            If (UserProfile.RootUrl.Contains("analyticsportal")) Then
                If (MyUrl.Contains("legacyportal")) Then
                    MyUrl = MyUrl.Replace("legacyportal", "analyticsportal")
                    If (MyUrl.Contains("http://")) Then
                        MyUrl = MyUrl.Replace("http://", "https://")
                    End If
                End If
            End If
        End If

        ' IPT mode reports success here, after the URL is built but before any request or profile
        ' update.
        If RegEfFull.isLantetixIPT() Then Return 0

        If UserProfile.ConnectionMode = 4 Then
            ServerResponse = ModCookieWebClientOld.WebLogin(MyUrl, MyResp)
        Else
            ServerResponse = GetDataFromServer(MyUrl, MyResp)

        End If

        If Not IsNothing(MyResp) Then
            Log.Info("CONNECTION IA: " + GetQueryError(ServerResponse))
        Else
            Log.Info("CONNECTION IA failed: no answer from server.")
        End If

        ' Each row of the 2-D reply carries a keyword in column 0 and its value in the last
        ' column. For example, a row ("PREMIUM", ..., "1") sets IsPremium.
        If ServerResponse = 0 Then
            LastSuccessConnectedTime = Now
            ' The server's answer holds the user's profile and licence, a keyword and its value a row.
            For row As Integer = 0 To UBound(MyResp, 1)
                AssignKeywordLogin(CStr(MyResp(row, 0)), CStr(MyResp(row, UBound(MyResp, 2))))
            Next
            ' System information is sent only after a successful sign-in.
            SendLogToServer("EXCEL_SystemInfo_2.0", SystemInfo(), "")
        End If

        Return ServerResponse
    End Function

    ''' <summary>
    ''' Splits the file on CRLF and each line at its first colon, then applies each pair. For
    ''' example, "Root URL: host/app/" gives the keyword "Root URL" and the value " host/app/",
    ''' which are trimmed later. A missing or unreadable file changes nothing.
    ''' </summary>
    Public Sub ReadCfgFile()
        Dim strAll As String
        Try
            strAll = My.Computer.FileSystem.ReadAllText(GetCfgFileName)
        Catch
            strAll = ""
        End Try

        If strAll = "" Then Exit Sub
        Dim PosRc As Integer = 1
        Dim PosRcEnd As Integer = 1
        While PosRcEnd <> 0
            PosRcEnd = InStr(PosRc, strAll, vbCrLf)
            Dim strLine As String
            If PosRcEnd = 0 Then
                strLine = Mid(strAll, PosRc)
            Else
                ' Lines ended only by LF are not split and reach the keyword matcher as one
                ' string.
                strLine = Mid(strAll, PosRc, PosRcEnd - PosRc)
            End If
            Dim PosColon As Integer
            PosColon = InStr(1, strLine, ":")
            Dim myKeyWord As String
            Dim myValue As String
            If PosColon = 0 Then
                myKeyWord = strLine
                myValue = ""
            Else
                myKeyWord = Mid(strLine, 1, PosColon - 1)
                myValue = Mid(strLine, PosColon + 1)
            End If
            AssignmyKeywordter(myKeyWord, myValue)
            ' Moves past the two characters of CRLF. When no CRLF remains, PosRcEnd is 0 and the
            ' loop ends after the final piece.
            PosRc = PosRcEnd + 2
        End While
    End Sub



    ''' <summary>
    ''' Keywords are matched case-insensitively, but most values must be exactly "YES" or "NO". Only
    ''' the IE medium, admin-type flags and calculation-mode keys uppercase the value. Unknown
    ''' keywords and unmatched values leave settings unchanged.
    ''' </summary>
    Private Sub AssignmyKeywordter(ByVal myKeyword As String, ByVal myValue As String)
        myKeyword = UCase(Trim(myKeyword))
        myValue = Trim(myValue)
        ' This key can only turn visibility on; "NO" leaves the current value.
        If myKeyword = "IE VISIBLE" Then
            If myValue = "YES" Then IEVisible = True
        ElseIf myKeyword = "PROGRESSBAR VISIBLE" Then
            If myValue = "YES" Then
                ProgressBarVisible = True
            ElseIf myValue = "NO" Then
                ProgressBarVisible = False
            End If
        ElseIf myKeyword = "DISABLE SOUND ALERT" Then
            If myValue = "YES" Then
                DisableSoundAlert = True
            ElseIf myValue = "NO" Then
                DisableSoundAlert = False
            End If
        ElseIf myKeyword = "MEMCACHE" Then
            If myValue = "YES" Then
                MemCache = True
            ElseIf myValue = "NO" Then
                MemCache = False
            End If
        ElseIf myKeyword = "EXCEL REFRESH VISIBLE" Then
            If myValue = "YES" Then
                DisplayUpdate = True
            ElseIf myValue = "NO" Then
                DisplayUpdate = False
            End If
        ElseIf myKeyword = "MULTI THREAD" Then
            ' The test uses the mode in effect at this point in the file, so a later CONNECTION
            ' MODE line does not revisit this choice.
            If (myValue = "YES" AndAlso ConnectionMode = 4) Then
                MultiThread = True
                If MaxTsThread = 0 Then
                    MaxTsThread = 6
                End If
            Else
                MultiThread = False
            End If
        ElseIf myKeyword = "MYINPUT PATH" Then
            MyInputPath = myValue

        ElseIf myKeyword = "CONNECTION MODE" Then
            ' Other values, including "3", keep the current mode.
            If myValue = "0" Or myValue = "1" Or myValue = "2" Or myValue = "4" Then
                ConnectionMode = CInt(myValue)
            End If
        ElseIf myKeyword = "CONNECTION USE IE MEDIUM" Then
            ConnectionUseIeMedium = UCase(myValue) = "YES"
        ElseIf myKeyword = "QRMAX" Then
            ' Resetting to -1 first means an unparsable value removes any earlier override and
            ' MaxCompaniesInPG falls back to its constant.
            QRMaxNbCompanies = -1

            Try
                QRMaxNbCompanies = CInt(myValue)
            Catch ex As Exception

            End Try


        ElseIf myKeyword = "ISADMIN" Then
            If UCase(myValue) = "YES" Then IsAdmin = True
        ElseIf myKeyword = "ISZZZVIEW" Then
            If UCase(myValue) = "YES" Then IsZZZView = True
        ElseIf myKeyword = "ISFY3VIEW" Then
            If UCase(myValue) = "YES" Then IsFY3View = True


        ElseIf myKeyword = "ROOT URL" Then
            If myValue = "" Then
                RootUrl = UrlProtocol + "www.analyticsportal.example/app/"
            Else
                If Not myValue.Contains("http") Then
                    RootUrl = UrlProtocol + myValue
                Else
                    RootUrl = myValue
                End If
            End If

        ElseIf myKeyword = "PORTFOLIO URL" Then
            If myValue <> "" Then PortfolioUrl = myValue

        ElseIf myKeyword = "PACKET COMPANIES SIZE" Then
            Dim iSizeTmp As Integer = 0

            iSizeTmp = CInt(myValue)
            ' Only 11 to 500 is accepted: 10 is ignored, while 200 is taken.
            If iSizeTmp > 10 AndAlso iSizeTmp <= 500 Then WebNbCompanies = iSizeTmp

        ElseIf myKeyword = "MAXURLLENGTH" Then
            Try
                MaxUrlLength = CInt(myValue)
                If Err.Number <> 0 Then
                    MaxUrlLength = 1000
                End If
            Catch ex As Exception
                MaxUrlLength = 1000
            End Try

        ElseIf myKeyword = "TIMEOUT" Then
            Try
                ' An unparsable value gives 180 seconds; with no TIMEOUT line the field keeps its
                ' default of 0.
                TimeOut = CInt(myValue)
            Catch ex As Exception
                TimeOut = 180
            End Try
        ElseIf myKeyword = "MAX TS THREAD" Then
            Try
                ' This goes through the setter, so a new value may delete the queue workers and a
                ' value below 1 becomes 6.
                MaxTsThread = CInt(myValue)
            Catch ex As Exception
                MaxTsThread = 6
            End Try

        ElseIf myKeyword = "CALCULATION MODE" Then
            ' Any value other than AUTO, case-insensitively, selects manual calculation.
            If UCase(myValue) = "AUTO" Then CalcModeAuto = True Else CalcModeAuto = False

        End If
    End Sub


    ''' <summary>
    ''' Both keyword and value are uppercased, so a user name sent by the server is stored in
    ''' capitals. An empty USER value keeps the current name.
    ''' </summary>
    Private Sub AssignKeywordLogin(ByVal myKeyword As String, ByVal myValue As String)
        myKeyword = Trim(UCase(myKeyword))
        myValue = Trim(UCase(myValue))
        If myKeyword = "USER" Then
            If myValue = "" Then
                Exit Sub
            End If
            UserName = myValue
        ElseIf myKeyword = "MULTEXESTIMATES" Or myKeyword = "REUTERSESTIMATES" Then
            IsReutersEstimates = ConvertBool(myValue)
        ElseIf myKeyword = "TIMESTAMP" Then
            If myValue <> "" Then
                Try
                    SydatixServerSysTime = FromServeDateToDate(myValue)
                Catch

                End Try

            End If
        ElseIf myKeyword = "FIELDPROFILE" Then
            Try
                FieldListId = CInt(myValue)
                ' Two field profile ids are replaced by other ids and set the matching flags; any
                ' other number is kept as sent, and a non-numeric value leaves FieldListId
                ' unchanged.
                If FieldListId = 860 Then
                    ' InvestorPlus
                    IsAdvisor = False
                    IsInvestorPlus = True
                    FieldListId = 1020
                    RegEfFull.SetSettingValue("EfProfile", "InvestorPlus")


                ElseIf FieldListId = 862 Then
                    ' Analyst Lantetix
                    IsAnalyst = True
                    IsAnalystLantetix = True
                    FieldListId = 1022
                End If
            Catch
            End Try
        ElseIf myKeyword = "FY0" Then
            Try
                DateFY0FromServer = CInt(myValue)
            Catch
                DateFY0FromServer = ModSettings.YearEstimates()
            End Try
        ElseIf myKeyword = "ALTFUNDSRC" Then
        ElseIf myKeyword = "PREMIUM" Then
            ' EfProfile is written only for a flag that comes out True, so when several are True
            ' the last such row in the reply decides the stored profile.
            IsPremium = ConvertBool(myValue)
            If IsPremium Then
                RegEfFull.SetSettingValue("EfProfile", "Premium")
            End If
        ElseIf myKeyword = "TRADER" Then ' enter the license for trader
            IsTrader = ConvertBool(myValue)
            If IsTrader Then
                RegEfFull.SetSettingValue("EfProfile", "Trader")
            End If
        ElseIf myKeyword = "ANALYST" Then
            IsAnalyst = ConvertBool(myValue)
            If IsAnalyst Then
                RegEfFull.SetSettingValue("EfProfile", "Analyst")
            End If
        ElseIf myKeyword = "ADVISOR" Then
            IsAdvisor = ConvertBool(myValue)
            If IsAdvisor Then
                RegEfFull.SetSettingValue("EfProfile", "Advisor")
            End If
        ElseIf myKeyword = "ADDIN" Then
        End If
    End Sub

    ''' <summary>
    ''' TRUE, VRAI, YES and 1 are accepted in any case; anything else, including empty, is False.
    ''' </summary>
    Private Function ConvertBool(ByVal myVal As String) As Boolean
        myVal = UCase(myVal)
        If myVal = "TRUE" Or myVal = "VRAI" Or myVal = "YES" Or myVal = "1" Then
            Return True
        End If
        Return False
    End Function


    Public Function GetShortUserName()
        Try
            Dim ShortUsername As String = ""
            Dim PosArob As Integer
            GetShortUserName = ""
            If Len(UserProfile.UserName) >= 6 Then
                ShortUsername = Left(UserProfile.UserName, 6)
                PosArob = InStr(ShortUsername, "@")
                If PosArob = 6 Then
                    ShortUsername = Left(ShortUsername, PosArob - 1) & "_"
                ElseIf PosArob > 0 Then
                    ShortUsername = Left(ShortUsername, PosArob - 1) & "_" & Mid(ShortUsername, PosArob + 1)
                End If
            Else
                ShortUsername = UserProfile.UserName
            End If
            Return ShortUsername
        Catch ex As Exception
            Log.Error("GetShortUserName", ex)
            Return ""
        End Try

    End Function
    Public Function GetFY0() As Integer
        Return DateFY0FromServer
    End Function


    Public Function GetSwitchRtoF() As Boolean
        Return True
    End Function


    ''' <summary>
    ''' Picks the licence text in priority order: Premium, then Analyst, then Advisor, then
    ''' InvestorPlus. With IsPremium and IsAnalyst both True, the Premium text wins. It also shows
    ''' or hides the About form's licence label, returning an empty string when no flag is set.
    ''' </summary>
    Public Function GetlcienseType() As String
        Dim s As String = ""

        ' Change are made by the server
        FormAbout.lblLicense.Visible = True
        If IsPremium Then
            s = "Lantetix Analytics Premium"
        ElseIf IsAnalyst Then
            If IsAnalystLantetix Then
                s = "Lantetix Plus (Lantetix Analytics Analyst)"
            Else
                s = "Lantetix Analytics Analyst"
            End If
        ElseIf IsAdvisor Then
            s = "Lantetix Analytics Advisor"
        ElseIf IsInvestorPlus Then
            s = "Lantetix Plus"
        Else
            FormAbout.lblLicense.Visible = False
        End If
        FormAbout.Refresh()
        Return s
    End Function


    ''' <summary>
    ''' After a connection change, it clears session ids, calls Mod_WebQuery.CloseIe, and ages the
    ''' last success so that the next GetIaConnectionStatus queries the server. It always returns
    ''' True.
    ''' </summary>
    Public Function GetFromSettings() As Boolean
        If ConnectionChanged Then
            ResetAllSID(False)
            Mod_WebQuery.CloseIe()
            UserProfile.LastSuccessConnectedTime = New Date(2000, 1, 1)
        End If


        Return True
    End Function


End Class
