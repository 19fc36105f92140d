Imports System.Net
Imports System.Net.Sockets
Imports FenraLin
Imports Lantetix.Excel.Common.Business
Imports Newtonsoft.Json.Linq

''' <summary>
''' The analytics portal stand-in (stubs/AnalyticsPortal), started on a free port of 127.0.0.1 and
''' pointed at by the user's settings: the ROOT URL and PORTFOLIO URL lines of EfConfig.dat, which
''' the profile reads (ClsUserProfile.ReadCfgFile).
''' </summary>
Public NotInheritable Class PortalStandIn
    Implements IDisposable

    Private ReadOnly server As Process
    Private ReadOnly savedFintemp As String = AppFolder.getFolder(AppFolder.folderTags.fintemp)
    Private ReadOnly savedRoot As String = ModInit.UserProfile.RootUrl
    Private ReadOnly savedPortfolios As String = ModInit.UserProfile.PortfolioUrl
    Private ReadOnly fintemp As String
    Public ReadOnly Root As String

    Public Sub New()
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Root = "http://127.0.0.1:" & port & "/"

        Dim folder = AppDomain.CurrentDomain.BaseDirectory
        While Not IO.File.Exists(IO.Path.Combine(folder, "Lantetix.sln"))
            folder = IO.Path.GetDirectoryName(folder.TrimEnd("/"c, "\"c))
        End While
        server = New Process With {.StartInfo = New ProcessStartInfo("mono", """" & IO.Path.Combine(folder, "bin", "LantetixAnalyticsPortal.exe") & """ " & port) With {.UseShellExecute = False, .RedirectStandardOutput = True}}
        Dim listening As New Threading.Tasks.TaskCompletionSource(Of String)
        AddHandler server.OutputDataReceived, Sub(sender, e) listening.TrySetResult(e.Data)
        server.Start()
        Try
            server.BeginOutputReadLine()
            Assert.True(listening.Task.Wait(20000), "The portal stand-in did not start")
            Assert.StartsWith("Lantetix Analytics portal stand-in on", listening.Task.Result)
        Catch
            server.Kill()
            Throw
        End Try

        fintemp = IO.Path.Combine(IO.Path.GetTempPath(), "FenraLinPortal" & port)
        IO.Directory.CreateDirectory(fintemp)
        AppFolder.setFolder(AppFolder.folderTags.fintemp, fintemp)
        IO.File.WriteAllText(IO.Path.Combine(fintemp, "EfConfig.dat"), "ROOT URL:" & Root & "app/" & vbCrLf & "PORTFOLIO URL:" & Root & "portfolio" & vbCrLf)
        ModInit.UserProfile.ReadCfgFile()

        ' ModMain cannot load here (a WPF field): the first method that names it fails whole when Mono
        ' first compiles it, later ones only where they reach it. Program.Main meets it first; so here.
        Try
            ModCurrency.ResetCur()
        Catch ex As Exception When TypeOf ex Is TypeLoadException OrElse TypeOf ex Is BadImageFormatException
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not server.HasExited Then server.Kill()
        server.WaitForExit(5000)
        server.Dispose()
        AppFolder.setFolder(AppFolder.folderTags.fintemp, savedFintemp)
        IO.Directory.Delete(fintemp, True)
        ModInit.UserProfile.RootUrl = savedRoot
        ModInit.UserProfile.PortfolioUrl = savedPortfolios
    End Sub
End Class

''' <summary>
''' The jobs that reach the analytics portal, its portfolio service and the terminal, on their
''' stand-ins. A Quick Report stops here at its first step, ClsQuickReport.GetData, which reads
''' ModMain.CancelPending (so does ModLoad.LoadData, and its answer's reader needs the dictionary's
''' scaled fields, ModInit.EfIsNumeric reading ModMain.ciClone); the tests begin behind it.
''' </summary>
<Collection("Analytics portal")>
Public Class PortalJobsTests
    Implements IClassFixture(Of PortalStandIn)

    Private ReadOnly portal As PortalStandIn

    Public Sub New(portal As PortalStandIn)
        Me.portal = portal
    End Sub

    ''' <summary>
    ''' LoadData's first step: a request set (SID) of the signed-in session, on the portal that the
    ''' profile set up at start reads from EfConfig.dat. The sign-in is the one LantetixAnalyticsLogin
    ''' makes in connection mode 4 (its end, SendLogToServer, starts a thread that reads ModMain.RandonT,
    ''' which ends the process here); its answer is the user's profile.
    ''' </summary>
    <Fact>
    Public Sub QuickReportSetIsOpenedInTheSignedInSession()
        Assert.Equal(portal.Root & "app/", New ClsUserProfile().RootUrl)
        Dim profile As Object = Nothing
        Assert.Equal(-2, ModCookieWebClientOld.WebLogin(ModInit.UserProfile.RootUrl & "xlconnection.jsp?username=demo&password=wrong&version=1_4", profile))
        Assert.Throws(Of ClsSydatixException)(Function() New ClsSID().GetSID())

        Assert.Equal(0, ModCookieWebClientOld.WebLogin(ModInit.UserProfile.RootUrl & "xlconnection.jsp?username=demo&password=demo123&version=1_4", profile))
        Assert.Equal({"USER", "demo"}, {profile(0, 0), profile(0, 1)})
        ' A non-breaking space of the answer, in either case, is dropped.
        Assert.Equal(0, ModCookieWebClientOld.ParseResponse("<table><tr><td>&NBSP;</td><td>de&nbsp;mo</td></tr></table>", profile))
        Assert.Equal({"", "demo"}, {profile(0, 0), profile(0, 1)})
        ' A request that fails is no answer.
        Assert.Equal(-1, ModCookieWebClientOld.WebGetHtml(portal.Root & "missing.jsp?x=1", profile))

        Dim first = New ClsSID().GetSID()
        Dim second = New ClsSID().GetSID()
        Assert.Matches("^S\d{6}$", first)
        Assert.NotEqual(first, second)
    End Sub

    ''' <summary>Every job checks the connection first: a refused sign-in leaves the engine "Not connected".</summary>
    <Fact>
    Public Sub RefusedSignInLeavesTheEngineNotConnected()
        Dim profile = ModInit.UserProfile
        Dim user = profile.UserName, password = profile.Password
        Try
            profile.UserName = "demo"
            profile.Password = "wrong"
            Assert.Equal(-2, profile.GetIaConnectionStatus(True))
            ' A reserved character is sent as part of the password.
            profile.Password = "demo123&x"
            Assert.Equal(-2, profile.GetIaConnectionStatus(True))

            ' Connected at the last check; three minutes on, the session is found lost.
            profile.LastSuccessConnectedTime = Now
            Assert.Equal(0, profile.GetIaConnectionStatus(True))
            ModCookieWebClientOld.FlushCookie()
            ModCookieWebClientOld.CreateHttpClient(True)
            profile.LastSuccessConnectedTime = Now.AddMinutes(-4)
            Assert.Equal(-2, profile.GetIaConnectionStatus(True))
        Finally
            profile.UserName = user
            profile.Password = password
        End Try
    End Sub

    ''' <summary>
    ''' A partner signs in through the terminal, which needs the "JaltarelPlus" or "Jaltarel" licence
    ''' (-15 otherwise, as here: the stand-in grants none). Behind that check, LantetixParseConnection
    ''' takes the terminal's sign-in address, which opens the portal session in the terminal user's name.
    ''' </summary>
    <Fact>
    Public Sub PartnerSignInNeedsTheTerminalLicence()
        Dim terminal = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Lantetix Terminal", "terminal.ini")
        Dim savedTerminal = If(IO.File.Exists(terminal), IO.File.ReadAllText(terminal), Nothing)
        Dim saved = {"EfSettingsU", "EfSettingsP2"}.ToDictionary(Function(k) k, Function(k) RegEfFull.GetSettingValue(k))
        Dim user = ModInit.UserProfile.UserName, password = ModInit.UserProfile.Password
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(terminal))
        Dim settings = "user=demo" & vbLf & "terminalToken=tok-5f1c9e2a7b3d4c60-demo" & vbLf &
            "https://www.analytics-portal.example/=" & ModInit.UserProfile.RootUrl & "xlconnection.jsp" & vbLf
        Try
            IO.File.WriteAllText(terminal, settings)
            Assert.Equal("-15", Mod_WebQuery.PartnerConnection())

            Dim parse = GetType(Mod_WebQuery).GetMethod("LantetixParseConnection", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
            Dim url = CStr(parse.Invoke(Nothing, {CreateObject("Obnelia.LantetixApplication")}))
            Assert.StartsWith(ModInit.UserProfile.RootUrl & "xlconnection.jsp?usr=demo&tkn=", url)
            Assert.Equal("DEMO", ModInit.UserProfile.UserName)
            Dim profile As Object = Nothing
            Assert.Equal(0, ModCookieWebClientOld.WebLogin(url & "&xl=true", profile))
            Assert.Equal("demo", profile(0, 1))
            ' The terminal's address is good once.
            Assert.Equal(-2, ModCookieWebClientOld.WebLogin(url & "&xl=true", profile))
        Finally
            If savedTerminal Is Nothing Then IO.File.Delete(terminal) Else IO.File.WriteAllText(terminal, savedTerminal)
            For Each setting In saved
                RegEfFull.SetSettingValue(setting.Key, setting.Value)
            Next
            ModInit.UserProfile.UserName = user
            ModInit.UserProfile.Password = password
        End Try
    End Sub

    ''' <summary>LISTINDEX: the indexes whose constituents the portal holds, for FormListIndex.</summary>
    <Fact>
    Public Sub IndexListComesFromThePortal()
        Dim ignored As Object = Nothing
        ModCookieWebClientOld.WebLogin(ModInit.UserProfile.RootUrl & "xlconnection.jsp?username=demo&password=demo123&version=1_4", ignored)
        Dim indexes = ModPeerGroup.GetIndexesWithComponents()
        Assert.Equal({"LTXUK4", "GB", "EUROTOP", "EU"}, {indexes(0, 0), indexes(0, 1), indexes(1, 0), indexes(1, 1)})
    End Sub

    ''' <summary>
    ''' DOWNLOADMYPORTFOLIO and the portfolio job, behind FormMyPortfolios and FormUploadPortfolio: the
    ''' user's portfolios, one of them as the table written to Excel, an upload and a delete, signed in
    ''' with the terminal login of the settings (lantetixLogin, lantetixPwd).
    ''' </summary>
    <Fact>
    Public Sub PortfoliosAreListedDownloadedUploadedAndDeleted()
        Dim saved = {"lantetixLogin", "lantetixPwd"}.ToDictionary(Function(k) k, Function(k) RegEfFull.GetLantetixValue(k))
        Try
            RegEfFull.SetLantetixValue("lantetixLogin", "demo")
            RegEfFull.SetLantetixValue("lantetixPwd", Lantetix.Crypto.Encrypt("demo123"))
            Dim list = ClsLantetixPortfolios.GetPortfolios()
            Assert.Equal({"Core UK", "UK core holdings"}, {CStr(list(0, 0)), CStr(list(0, 1))})

            Dim job As New ClsJob(0, "CD")
            Dim table = ClsLantetixPortfolios.GetDetailPortfolio(job, ClsLantetixPortfolios.Get1Portfolio(job, "Core UK"))
            Assert.Equal({"Core UK", "GBP", "100:LTX", "1500", "9.95", "Sterling deposit", "2500"},
                         {table(1, 1), table(2, 1), table(4, 0), table(4, 2), table(4, 3), table(6, 4), table(6, 6)}.Select(Function(cell) cell.ToString()).ToArray())

            Dim upload = JObject.Parse("{""request_data"": ""Pass through"", ""md_save_user_list_request"": {""list"": ""R&D"", ""is_portfolio"": true, ""currency"": ""EUR"", ""positions"": [{""instrument"": {""feed"": 101, ""ticker"": ""AUR""}, ""volume"": 10}]}}")
            Assert.True(ClsLantetixPortfolios.UploadPortfolio(upload).IsSuccessStatusCode)
            Assert.False(ClsLantetixPortfolios.UploadPortfolio(upload).IsSuccessStatusCode)
            ' Sent without its instrument type, the position comes back with the service's.
            Dim uploaded = ClsLantetixPortfolios.GetDetailPortfolio(job, ClsLantetixPortfolios.Get1Portfolio(job, CStr(upload("md_save_user_list_request")("list"))))
            Assert.Equal({"101:AUR", "share", "10"}, {uploaded(4, 0), uploaded(4, 1), uploaded(4, 2)}.Select(Function(cell) cell.ToString()).ToArray())
            Assert.Equal(3, ClsLantetixPortfolios.GetPortfolios().GetLength(0))
            ' A name with "&" is sent encoded.
            Assert.NotNull(ClsLantetixPortfolios.Get1Portfolio(job, "R&D"))
            Assert.True(ClsLantetixPortfolios.DeletePortfolio("R&D").IsSuccessStatusCode)
            Assert.Null(ClsLantetixPortfolios.Get1Portfolio(job, "R&D"))
            Assert.Single(ClsLantetixPortfolios._Client.DefaultRequestHeaders.Accept)

            RegEfFull.SetLantetixValue("lantetixPwd", Lantetix.Crypto.Encrypt("wrong"))
            Assert.Null(ClsLantetixPortfolios.GetPortfolios())
        Finally
            For Each setting In saved
                RegEfFull.SetLantetixValue(setting.Key, setting.Value)
            Next
        End Try
    End Sub

End Class
