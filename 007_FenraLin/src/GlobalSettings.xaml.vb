' Presents a modal WPF settings window whose tabs edit login credentials, proxy settings,
' data-engine options and function defaults, and show a live monitoring view. It reads stored
' values through RegEfFull and the shared user profile, and writes them back from the main button.
' Open shows the dialog, and Window_Loaded fills each tab with its Load method, wires the
' monitoring timer and starts a background connection check whose result is marshalled back to the
' UI thread behind the shared connexionThread guard. Change handlers clear settingsSaved. Cancel,
' Escape and window closing go through SettingsSaved_Check and CleanOnClose, which hide the window
' instead of destroying it. Baseline fields captured while loading let the save methods tell which
' currency, scale-factor and partner-login values were edited.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Threading
Imports IniParser
Imports IniParser.Model
Imports System.IO
Imports Squirrel
Imports Lantetix.Excel.Common
Imports Lantetix.Excel.Common.Business
Imports Lantetix.Excel.Common.Utils
Imports Lantetix.Excel.Common.View
Imports System.Web
Imports Newtonsoft.Json.Linq
Imports FenraLin.Mod_WebQuery
Imports System.Windows.Controls
Imports System.Windows.Input
Imports FenraLin.Mod_MDI
Imports System.Net.NetworkInformation
Imports log4net

Public Class GlobalSettings
    ''' <summary>
    ''' SetControlStatus matches these texts to colour a label green or red, and LoadMonitoring uses
    ''' the same colours for them.
    ''' </summary>
    Private Const CONNECTED As String = "Connected"
    Private Const NOT_CONNECTED As String = "Not connected"
    Private Const REFRESHING_STATUS = "Refreshing Connection Status"
    Private Const RECONNECTING = "Trying to reconnect ..."
    Private Shared ReadOnly Log As ILog = LogManager.GetLogger("GlobalSettings")
    Private Const MY_NAME = "GlobalSettings"
    ''' <summary>
    ''' Ok_Click compares btnOk.Content with APPLY and DISCONNECT to choose its branch; every
    ''' assignment to btnOk.Content in this class sets APPLY.
    ''' </summary>
    Private Const DISCONNECT As String = "Disconnect"
    Private Const CONNECT As String = "Connect"
    Private Const APPLY As String = "Apply"

    ''' <summary>
    ''' Window_Loaded resets this to Nothing and Cancel_Click sets it to MessageReport.Cancel; Open
    ''' returns whatever it holds once ShowDialog returns.
    ''' </summary>
    Private ResponseReport As MessageReport
    Public MyJob As ClsJob
    ''' <summary>
    ''' Shared by every instance of the window. It is non-Nothing while a background status check
    ''' runs, which makes CheckConnexion skip starting another; getConnectionState sets it back to
    ''' Nothing after its UI update.
    ''' </summary>
    Private Shared connexionThread As System.Threading.Thread = Nothing
    ''' <summary>
    ''' DispatchConnexion attaches the tick handler and a one-second interval; SelectTabMonitor
    ''' starts the timer and each tab change stops it.
    ''' </summary>
    Private dispatcherTimer As New DispatcherTimer
    ''' <summary>
    ''' Currency code and scale factor as loaded by SetDefaultCurrency and SetDefaultScaleFactor;
    ''' SaveFunctionsModule compares against them to decide whether to write and to trigger a
    ''' refresh of default values.
    ''' </summary>
    Private _DefaultCurrency As String
    Private _DefaultScaleFactor As String
    Private _DefaultRoundingDecimail As String
    ''' <summary>
    ''' Holds -2 while onLoad is True and after the Disconnect branch of Ok_Click; otherwise it
    ''' holds the last CurrentConnectionSatus copied by UpdateConnexionStatus.
    ''' </summary>
    Private IAConnectState As Integer
    ''' <summary>
    ''' Filled by SetLoginControlsPartnerMode only when isLantetixPartner is True; in non-partner
    ''' mode they keep their previous values.
    ''' </summary>
    Private _LantetixUser As String
    Private _LantetixPassword As String
    Private _Lantetix_Ip As String
    Private _Lantetix_Port As String
    Private TestConnection As Boolean

    ''' <summary>
    ''' Settings_Changed and Proxy_Settings_Changed clear this; Apply in Ok_Click and CleanOnClose
    ''' set it again. While it is False, SettingsSaved_Check asks before the window is hidden.
    ''' </summary>
    Private settingsSaved As Boolean = True
    ''' <summary>
    ''' SaveProxy sets this when the proxy IP text differs from the stored one, and Ok_Click then
    ''' asks for a restart.
    ''' </summary>
    Private proxySettingsChanged As Boolean = False
    ''' <summary>
    ''' True until the end of Window_Loaded; while it is set, UpdateConnexionStatus shows state -2
    ''' instead of the profile's state.
    ''' </summary>
    Private onLoad As Boolean = True

    ''' <summary>
    ''' Shows the window modally and returns the dialog result; selectedTab may be Nothing, -1, a
    ''' number or numeric text.
    ''' </summary>
    Public Shadows Function Open(Optional selectedTab As Object = Nothing) As MessageReport

        ' Collapsed outside partner mode each time Open runs, so a change of partner mode made
        ' inside the window shows on the proxy tab only at the next Open.
        If Not Lantetix.Excel.Common.Business.RegEfFull.isLantetixPartner() Then
            Me.tabProxy.Visibility = System.Windows.Visibility.Collapsed
        Else
            Me.tabProxy.Visibility = System.Windows.Visibility.Visible
        End If
        Dim response As MessageReport
        Dim numericTab As Integer = -1
        ' selectedTab is converted to text for parsing, so 3 and "3" both give numericTab = 3 and
        ' the proxy tab.
        Integer.TryParse(selectedTab, numericTab)
        ' A Nothing or -1 argument leaves the tab that is already selected.
        If selectedTab <> -1 And Not IsNothing(selectedTab) Then
            SelectTab(numericTab)
        End If
        ' ShowDialog blocks until the window is hidden; Cancel_Click and the Closing handler hide
        ' it, which keeps this instance available to be shown again.
        Me.ShowDialog()
        response = ResponseReport
        Return response
    End Function

    ''' <summary>
    ''' Resets the result, fills the five tabs from stored settings, wires the monitoring timer,
    ''' brings the window to the front and starts an asynchronous connection check.
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        ResponseReport = Nothing
        LoadLogin()
        LoadProxy()
        LoadDataEngine()
        LoadFunctionsModule()
        LoadMonitoring()
        InvokeDispatchConnexion()
        Me.Focus()
        Me.Visibility = Windows.Visibility.Visible
        Activate()
        TopMost = True
        ' Cleared before the check below, so its result is displayed as the real state rather than
        ' -2.
        onLoad = False
        ' Asynchronous, so the window appears at once and the status labels update when the
        ' background check returns.
        CheckConnexion(True, False)
    End Sub

    ''' <summary>
    ''' In synchronous mode the UI thread waits for GetIaConnectionStatus with a wait cursor shown.
    ''' In asynchronous mode a call made while a check is already running is dropped, not queued.
    ''' </summary>
    Public Sub CheckConnexion(AutoLogin As Boolean, Optional synchronous As Boolean = True)
        If (synchronous) Then
            'if synchronous user is waiting, so we change cursor
            Me.Cursor = Cursors.Wait
            ModInit.UserProfile.GetIaConnectionStatus(ModInit.UserProfile.AutoLogin)
            UpdateConnexionStatus()
            Me.Cursor = Cursors.Arrow
        Else
            'if async we don't take carre of the UI
            If (connexionThread Is Nothing) Then
                ' The field is assigned before Start, so another call arriving on the UI thread
                ' sees it and returns; the thread clears the field itself.
                connexionThread = New System.Threading.Thread(Sub() getConnectionState())
                connexionThread.Start()
            Else
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs on the background thread started by CheckConnexion. WPF controls may only be touched
    ''' from their own thread, so UpdateConnexionStatus is pushed back through Dispatcher.Invoke,
    ''' which waits until the UI update has finished.
    ''' </summary>
    Public Function getConnectionState() As Integer
        ModInit.UserProfile.GetIaConnectionStatus(ModInit.UserProfile.AutoLogin)
        Me.Dispatcher.Invoke(Sub()
                                 UpdateConnexionStatus()
                             End Sub)
        ' Clearing the shared guard last lets the next asynchronous CheckConnexion start a new
        ' thread.
        connexionThread = Nothing
    End Function

    ''' <summary>
    ''' Dispatcher.Invoke runs the delegate synchronously on the window's thread, so this can be
    ''' called from any thread; from the UI thread it runs directly.
    ''' </summary>
    Public Sub InvokeDispatchConnexion()
        Me.Dispatcher.Invoke(Sub()
                                 DispatchConnexion()
                             End Sub)
    End Sub

    Public Sub DispatchConnexion()

        ' Handler for the monitoring refresh; the timer runs only after SelectTabMonitor starts
        ' it.
        AddHandler dispatcherTimer.Tick, AddressOf dispatcherTimer_Tick
        dispatcherTimer.Interval = New TimeSpan(0, 0, 1)

        ModCircleBar.StopProgressBar(Nothing)
    End Sub

    ''' <summary>
    ''' Lets other threads select a tab by marshalling onto the UI thread. The enum is converted to
    ''' the Integer that SelectTab expects, so its numeric values must match the Case numbers there.
    ''' </summary>
    Public Sub InvokeSelectTab(tab As ModEnumHelper.TabSettings)
        Me.Dispatcher.Invoke(Sub()
                                 SelectTab(tab)
                             End Sub)
    End Sub

    ''' <summary>
    ''' Maps 1 and 2 to the login tab, 3 to proxy, 4 to data engine, 5 to functions module and 6 to
    ''' monitoring; any other number, including 0, selects the data-engine tab. A change of
    ''' selection raises TabControl_SelectionChanged, which reloads that tab.
    ''' </summary>
    Public Sub SelectTab(tab As Integer)
        Select Case tab
            Case 1
                Me.tabLogin.IsSelected = True
            Case 2
                Me.tabLogin.IsSelected = True
            Case 3
                Me.tabProxy.IsSelected = True
            Case 4
                Me.tabDataEngine.IsSelected = True
            Case 5
                Me.tabFunctionsModule.IsSelected = True
            Case 6
                Me.tabMonitoring.IsSelected = True
            Case Else
                Me.tabDataEngine.IsSelected = True
        End Select
    End Sub

    ''' <summary>
    ''' Shared by the Cancel button and the Escape key. When SettingsSaved_Check returns False
    ''' nothing happens, and the window stays open with its edits intact.
    ''' </summary>
    Private Sub Cancel_Click(sender As Object, e As RoutedEventArgs)
        If SettingsSaved_Check() Then
            ' CleanOnClose reloads the functions tab from storage, so its edits made since the
            ' last Apply are dropped before hiding.
            CleanOnClose()
            ClsWpfThread.CleanWpf(Me.Name)
            ' Hiding instead of closing ends ShowDialog in Open while keeping this instance for
            ' reuse.
            Me.Visibility = Visibility.Hidden
            ResponseReport = MessageReport.Cancel
        End If

    End Sub

    Private Sub btnLaunch_Click(sender As Object, e As RoutedEventArgs)
        ModInit.myMainForm.InfoUserLaunchTerminal()
    End Sub

    ''' <summary>
    ''' Errors from SetLoginControlsPartnerMode are logged and swallowed so the profile credentials
    ''' are still copied below. Outside isInvestmentManager mode, the IA text boxes receive the
    ''' profile's username, password and auto-login flag.
    ''' </summary>
    Private Sub LoadLogin()
        Try
            SetLoginControlsPartnerMode()

        Catch ex As Exception
            Log.Error(ex)
        End Try
        If Not Lantetix.Excel.Common.Business.RegEfFull.isInvestmentManager() Then
            txtIAuserName.Text = ModInit.UserProfile.UserName
            txtIApassword.Password = ModInit.UserProfile.Password
            ckbIARememberLogin.IsChecked = ModInit.UserProfile.AutoLogin
        End If

    End Sub

    ''' <summary>
    ''' myControl is late-bound, so any control with Text and Foreground works. CONNECTED is green,
    ''' NOT_CONNECTED red and "INTERNET_OFF" orange; any other text, for example REFRESHING_STATUS,
    ''' is gray.
    ''' </summary>
    Private Sub SetControlStatus(myControl As Object, Value As String)
        myControl.Text = Value
        Select Case Value
            Case CONNECTED
                myControl.Foreground = Brushes.Green
            Case NOT_CONNECTED
                myControl.Foreground = Brushes.Red
            Case "INTERNET_OFF"
                myControl.Foreground = Brushes.Orange
            Case Else
                myControl.Foreground = Brushes.Gray

        End Select
    End Sub

    ''' <summary>
    ''' Must run on the UI thread; getConnectionState calls it through the dispatcher. It reads the
    ''' state GetIaConnectionStatus left in CurrentConnectionSatus, sets the IA message and launch
    ''' button, and in partner mode then shows the state kept by ClsManageLantetixTS.
    ''' </summary>
    Public Sub UpdateConnexionStatus()
        Dim mMsg As String
        ' In isInvestmentManager mode this block is skipped, so IAConnectState and the IA labels
        ' keep their previous values.
        If Not Lantetix.Excel.Common.Business.RegEfFull.isInvestmentManager() Then
            Dim connectState As Integer = ModInit.UserProfile.CurrentConnectionSatus
            lblIAErrorLogin.Text = ""
            lblIAErrorLogin.Visibility = Windows.Visibility.Visible
            lblIAErrorLogin.Foreground = Brushes.Orange
            lblInfErrorLogin.Text = ""
            lblInfErrorLogin.Foreground = Brushes.Orange
            If onLoad Then
                IAConnectState = -2
            Else
                IAConnectState = connectState
            End If
            ckbSwitchPartner.Visibility = Windows.Visibility.Visible

            Log.Debug("DEBUG PRINT - UpdateConnexionStatuts -> connectState : " & IAConnectState.ToString)
            ' OK clears the message and hides btnLaunch, and VersionMismatch shows it; the other
            ' cases leave btnLaunch as it was. Each non-OK case takes its text from GetQueryError,
            ' except FunctionalError, where UserProfile.MsgErr replaces it.
            Select Case IAConnectState
                Case ModEnumHelper.WebQueryError.OK
                    lblIAErrorLogin.Text = ""
                    btnLaunch.Visibility = Windows.Visibility.Hidden
                Case ModEnumHelper.WebQueryError.FunctionalError
                    lblIAErrorLogin.Text = GetQueryError(IAConnectState)
                    lblIAErrorLogin.Text = UserProfile.MsgErr
                Case ModEnumHelper.WebQueryError.NotFound
                    lblIAErrorLogin.Text = GetQueryError(IAConnectState)

                Case ModEnumHelper.WebQueryError.VersionMismatch
                    btnLaunch.Visibility = Windows.Visibility.Visible
                    lblIAErrorLogin.Text = GetQueryError(IAConnectState)
                Case Else
                    lblIAErrorLogin.Text = GetQueryError(IAConnectState)

            End Select

        End If

        If Lantetix.Excel.Common.Business.RegEfFull.isLantetixPartner() Then
            lblInfErrorLogin.Visibility = Windows.Visibility.Visible
            ' The partner label follows IsLantetixConnected; when that is False it shows the
            ' ConnectionStatus text of the same instance.
            If (ClsManageLantetixTS.Instance.IsLantetixConnected()) Then
                SetControlStatus(lblInfStatusConnection, CONNECTED)
                lblInfErrorLogin.Text = ""
            Else
                SetControlStatus(lblInfStatusConnection, NOT_CONNECTED)
                lblInfErrorLogin.Text = ClsManageLantetixTS.Instance.ConnectionStatus
            End If
            btnOk.Content = APPLY

        Else
            If IAConnectState <> ModEnumHelper.WebQueryError.OK Then
                btnOk.Content = APPLY
            Else
                btnOk.Content = APPLY
            End If
        End If


    End Sub

    ''' <summary>
    ''' Rebuilds the login tab for the current mode and, in partner mode, captures the baseline
    ''' credentials and server address. It is called at load, on each switch to the login tab, and
    ''' from SaveLoginAndCheckConnection after the partner flag is written.
    ''' </summary>
    Private Sub SetLoginControlsPartnerMode()

        lblEnterIA_Login.Visibility = Visibility.Visible
        lblEnterIA_LoginHelp.Visibility = Visibility.Visible

        If Lantetix.Excel.Common.Business.RegEfFull.isLantetixPartner() Then

            'hide IA login
            txtIAuserName.IsEnabled = False
            txtIAuserName.Visibility = Visibility.Collapsed
            txtIApassword.IsEnabled = False
            txtIApassword.Visibility = Visibility.Collapsed
            ckbIARememberLogin.IsEnabled = False

            lblEnterLantetixLogin.Visibility = Visibility.Collapsed
            lblEnterLantetixLoginHelp.Visibility = Visibility.Visible
            lblEnterLantetixLogin.Visibility = Visibility.Collapsed
            lblEnterLantetixLoginHelp.Visibility = Visibility.Visible
            lblEnterLantetixLogin.Visibility = Visibility.Collapsed
            lblEnterLantetixLoginHelp.Visibility = Visibility.Visible
            ' Of the repeated assignments above, only this last pair counts: both partner login
            ' labels end up visible.
            lblEnterLantetixLogin.Visibility = Visibility.Visible
            lblEnterLantetixLoginHelp.Visibility = Visibility.Visible

            ckbSwitchPartner.Visibility = Windows.Visibility.Visible

            lblEnterIA_Login.Text = "You are currently using the IPT authentication method."
            lbl_username.Visibility = Visibility.Collapsed
            lbl_password.Visibility = Visibility.Collapsed
            ckbIARememberLogin.Visibility = Visibility.Collapsed
            ' A stored credential is tried first; without one, the login comes from RegEfFull and
            ' the password from the stored lantetixPwd value.
            Dim cred = Utils.CredentialUtil.GetCredential("Lantetix login credentials")
            If cred Is Nothing Then
                _LantetixUser = Lantetix.Excel.Common.Business.RegEfFull.GetLantetixValue("lantetixLogin")
                If (Lantetix.Excel.Common.Business.RegEfFull.isInvestmentManager()) Then
                    pnlIALogin.Visibility = Windows.Visibility.Collapsed
                Else
                    ' With no stored login, one is derived from the profile username and written
                    ' back so later loads find it. The username is lowercased and "inf_" removed,
                    ' so "INF_ABC" becomes "abc". Any exception here, such as a Nothing username,
                    ' is ignored and the field stays empty.
                    If Utils.StringExtension.IsEmpty(_LantetixUser) Then
                        Try
                            _LantetixUser = ModInit.UserProfile.UserName.ToLower.Replace("inf_", "")
                            Lantetix.Excel.Common.Business.RegEfFull.SetLantetixValue("lantetixLogin", _LantetixUser)
                        Catch ex As Exception
                        End Try

                    End If
                End If
                ' The stored value goes through Crypto.Decrypt, matching the Crypto.Encrypt call
                ' in SaveLantetixLogin.
                Dim base64Password = Lantetix.Excel.Common.Business.RegEfFull.GetLantetixValue("lantetixPwd")
                _LantetixPassword = Crypto.Decrypt(base64Password)
            Else
                _LantetixUser = cred.Username
                ' A credential without an encrypted password falls back to the stored lantetixPwd
                ' value; otherwise the credential supplies the password.
                If Utils.StringExtension.IsEmpty(cred.PasswordEncrypt) Then
                    Dim base64Password = Lantetix.Excel.Common.Business.RegEfFull.GetLantetixValue("lantetixPwd")
                    _LantetixPassword = Crypto.Decrypt(base64Password)
                Else
                    _LantetixPassword = cred.DecryptPassword()
                End If

            End If

            ' These four fields are the baseline SaveLantetixLogin compares against, so they must
            ' be reset whenever the text boxes are refilled.
            _Lantetix_Ip = Lantetix.Excel.Common.Business.RegEfFull.GetLantetixValue("lantetix_ip")
            _Lantetix_Port = Lantetix.Excel.Common.Business.RegEfFull.GetLantetixValue("lantetix_port")
            txtInfUsername.Text = _LantetixUser
            txtInfPassword.Password = _LantetixPassword
            txtInfIPAdress.Text = _Lantetix_Ip
            txtInfPort.Text = _Lantetix_Port

        Else
            'show IA login
            txtIAuserName.IsEnabled = True
            ' Non-partner mode re-enables the IA inputs and hides the partner labels; the captured
            ' baseline fields are left untouched.
            txtIAuserName.Visibility = Visibility.Visible
            txtIApassword.IsEnabled = True
            txtIApassword.Visibility = Visibility.Visible
            ckbIARememberLogin.IsEnabled = True
            lblEnterIA_Login.Text = "Please enter your Lantetix Analytics username and password"
            lbl_username.Visibility = Visibility.Visible
            lbl_password.Visibility = Visibility.Visible
            ckbIARememberLogin.Visibility = Visibility.Visible
            'show partner checkbox
            ckbSwitchPartner.Visibility = Windows.Visibility.Visible

            lblEnterLantetixLogin.Visibility = Visibility.Collapsed
            lblEnterLantetixLoginHelp.Visibility = Visibility.Collapsed


        End If
        ' Any rebuild of the login tab leaves the button on APPLY, so the next Ok_Click takes its
        ' Apply branch.
        btnOk.Content = APPLY


    End Sub

    ''' <summary>
    ''' Copies stored proxy values into the proxy tab. Only "YES", in any letter case, turns on
    ''' auto-configuration, and a proxy type other than NONE, HTTPS or SOCKS shows as none.
    ''' </summary>
    Private Sub LoadProxy()
        If Lantetix.Excel.Common.Business.RegEfFull.GetProxyValue("useProxyScript").EqualsIgnoreCase("YES") Then
            ckbAutoConfiguration.IsChecked = True
        Else
            ckbAutoConfiguration.IsChecked = False
        End If

        If Lantetix.Excel.Common.Business.RegEfFull.GetProxyType() = Constant.ProxyType.NONE Then
            rdbProxyNone.IsChecked = True
        ElseIf Lantetix.Excel.Common.Business.RegEfFull.GetProxyType() = Constant.ProxyType.HTTPS Then
            rdbProxyHTTPS.IsChecked = True
        ElseIf Lantetix.Excel.Common.Business.RegEfFull.GetProxyType() = Constant.ProxyType.SOCKS Then
            rdbProxySOCKS.IsChecked = True
        Else
            'default
            rdbProxyNone.IsChecked = True
        End If

        lblAutoConfigurationAdress.Text = Lantetix.Excel.Common.Business.RegEfFull.GetProxyValue("proxyScript")
        lblProxyIPAdress.Text = Lantetix.Excel.Common.Business.RegEfFull.GetProxyValue("proxyIP")
        lblProxyPort.Text = Lantetix.Excel.Common.Business.RegEfFull.GetProxyValue("proxyPort")
        lblFirewallUserName.Text = Lantetix.Excel.Common.Business.RegEfFull.GetProxyValue("proxyUsername")

        ' The firewall password is stored encrypted and decrypted here. The HTTP proxy password
        ' below is read and written without Crypto, matching SaveProxy.
        Dim base64Password = Lantetix.Excel.Common.Business.RegEfFull.GetProxyValue("proxyPwd")
        lblFirewallPassword.Password = Crypto.Decrypt(base64Password)

        lblProxyHTTPIPAdress.Text = Lantetix.Excel.Common.Business.RegEfFull.GetProxyValue("HTTPProxyIP")
        lblHTTPProxyPort.Text = Lantetix.Excel.Common.Business.RegEfFull.GetProxyValue("HTTPProxyPort")
        lblHTTPProxyUsername.Text = Lantetix.Excel.Common.Business.RegEfFull.GetProxyValue("HTTPProxyUsername")
        lblHTTPProxyPassword.Password = Lantetix.Excel.Common.Business.RegEfFull.GetProxyValue("HTTPProxyPassword")

    End Sub

    ''' <summary>
    ''' Recomputes LoadAddIn from whether the add-in is installed or registered unless
    ''' LoadAddInHasChanged is set, which SaveDataEngine does when the user changes the option.
    ''' </summary>
    Private Sub LoadDataEngine()
        If Not UserProfile.LoadAddInHasChanged Then
            UserProfile.LoadAddIn = ModExcelApp.IsXlaInstalled OrElse ModSettings.IsXlaRegistred()
        End If

        ckbLoadAddInStartup.IsChecked = UserProfile.LoadAddIn
        ' In batch mode the update options are hidden and unchecked, so SaveDataEngine stores
        ' False for both.
        If (AppFolder.ContextExeMode = AppFolder.ExeMode.BatchMode) Then
            ckbAutomaticUpdate.Visibility = System.Windows.Visibility.Collapsed
            ckbBetaUpdate.Visibility = System.Windows.Visibility.Collapsed
            ckbAutomaticUpdate.IsChecked = False
            ckbBetaUpdate.IsChecked = False
        Else
            ckbAutomaticUpdate.Visibility = System.Windows.Visibility.Visible
            ckbBetaUpdate.Visibility = System.Windows.Visibility.Visible
            ckbAutomaticUpdate.IsChecked = UserProfile.CheckUpdateAtStartUp
            ckbBetaUpdate.IsChecked = UserProfile.CheckBetaUpdates
        End If

        ' Outside isInvestmentManager mode the symbology group is collapsed, but SaveDataEngine
        ' still saves whatever the Yes button holds.
        If Lantetix.Excel.Common.Business.RegEfFull.isInvestmentManager() Then
            lblGalsatoSymbology.Visibility = Visibility.Visible
            groupGalsatoSymbology.Visibility = Visibility.Visible
            rdbConvertGalsatoCodeYes.IsChecked = ModInit.UserProfile.ConvertGalsatoCode
            rdbConvertGalsatoCodeNo.IsChecked = Not rdbConvertGalsatoCodeYes.IsChecked
        Else
            lblGalsatoSymbology.Visibility = Visibility.Collapsed
            groupGalsatoSymbology.Visibility = Visibility.Collapsed
        End If
        ' The stored flag is inverted: "0" means events are not disabled, so the box is checked,
        ' and any other value, including empty text, leaves it unchecked. SaveDataEngine writes
        ' the inverse back.
        Dim disableEventParameter As String = Lantetix.Excel.Common.Business.RegEfFull.GetSettingValue("EfDisableEvents")
        ckbExcelEvents.IsChecked = (disableEventParameter = "0")
        rdbAutoCalculationYes.IsChecked = ModInit.UserProfile.CalcModeAuto
        rdbAutoCalculationNo.IsChecked = Not rdbAutoCalculationYes.IsChecked
    End Sub

    ''' <summary>
    ''' Fills the functions tab from stored values and refreshes the _Default baselines.
    ''' CleanOnClose and a switch to this tab also call it, which throws away unsaved edits on it.
    ''' </summary>
    Private Sub LoadFunctionsModule()
        SetDefaultChargeIndicator()
        SetDefaultPeriod()
        'Set Currency DropDwon list
        If IsNothing(cmbCurrency.DataContext) Then
            ' The currency list is built once per window, while DataContext is Nothing. Entries
            ' keyed "LOC" in any case are dropped, so that key never appears in the combo box.
            Dim currencyList As New Dictionary(Of String, Lantetix.Excel.Common.Business.CurrencyItem)
            Dim currencyListWithoutLoc As New Dictionary(Of String, Lantetix.Excel.Common.Business.CurrencyItem)

            currencyList = ModServerTables.GetListCurrency()
            For Each Item As KeyValuePair(Of String, Lantetix.Excel.Common.Business.CurrencyItem) In currencyList
                If Not Utils.StringExtension.EqualsIgnoreCase(Item.Key, "LOC") Then
                    currencyListWithoutLoc.Add(Item.Key, Item.Value)
                End If
            Next
            cmbCurrency.DataContext = currencyListWithoutLoc.Values
        End If

        ' Must follow the list setup, because SetDefaultCurrency walks cmbCurrency.DataContext to
        ' find the index.
        SetDefaultCurrency()
        SetDefaultScaleFactor()
        SetDefaultDisplayError()
        SetDefaultNewQRMode()
        SetDefaultManagerIDP()
    End Sub

    ''' <summary>
    ''' SaveFunctionsModule writes this checkbox back as FmIndicator YES or NO.
    ''' </summary>
    Private Sub SetDefaultChargeIndicator()
        If Lantetix.Excel.Common.Business.RegEfFull.GetDisplayLoadIndicator() Then
            ckbDisplayIndicator.IsChecked = True
        Else
            ckbDisplayIndicator.IsChecked = False
        End If
    End Sub

    ''' <summary>
    ''' Case is ignored. Unknown or empty text selects historical, which SaveFunctionsModule then
    ''' writes as "HISTORICAL" on the next Apply.
    ''' </summary>
    Private Sub SetDefaultPeriod()
        Select Case Lantetix.Excel.Common.Business.RegEfFull.GetPeriodParameter().ToUpper
            Case "HISTORICAL"
                rdbPeriodHist.IsChecked = True
            Case "ESTIMATES"
                rdbPeriodEst.IsChecked = True
            Case "MANUAL"
                rdbPeriodMan.IsChecked = True
            Case Else
                rdbPeriodHist.IsChecked = True
        End Select
    End Sub

    ''' <summary>
    ''' A stored code longer than three characters is treated as a local-currency form and converted
    ''' through transformLocalCurrencies before lookup.
    ''' </summary>
    Private Sub SetDefaultCurrency()
        Dim c_currency As Lantetix.Excel.Common.Business.CurrencyItem
        If Lantetix.Excel.Common.Business.RegEfFull.GetDefaultCurrency().Length > 3 Then       'local currenies
            c_currency = Lantetix.Excel.Common.Business.CurrencyItem.getCurrencyItemBycode(Lantetix.Excel.Common.Business.CurrencyItem.transformLocalCurrencies(Lantetix.Excel.Common.Business.RegEfFull.GetDefaultCurrency(), True))
        Else
            c_currency = Lantetix.Excel.Common.Business.CurrencyItem.getCurrencyItemBycode(Lantetix.Excel.Common.Business.RegEfFull.GetDefaultCurrency())
        End If
        ' The position of the first case-insensitive code match becomes SelectedIndex; if the
        ' third item matches, the index is 2. With no match, the selection is left as it was.
        Dim iCount As Integer = 0
        For Each currency As Lantetix.Excel.Common.Business.CurrencyItem In cmbCurrency.DataContext
            If currency.Code.EqualsIgnoreCase(c_currency.Code) Then
                cmbCurrency.SelectedIndex = iCount
                Exit For
            Else
                iCount += 1
            End If
        Next
        ' Baseline that SaveFunctionsModule compares the selected code against.
        _DefaultCurrency = c_currency.Code
    End Sub

    Private Sub SetDefaultScaleFactor()
        ' SaveFunctionsModule compares the combo text against the value captured here.
        cmbScaleFactor.Text = Lantetix.Excel.Common.Business.RegEfFull.GetDefaultScaleactor()
        _DefaultScaleFactor = cmbScaleFactor.Text
    End Sub

    ''' <summary>
    ''' "ERROR" in any case selects the error display; everything else, including empty text,
    ''' selects NA.
    ''' </summary>
    Private Sub SetDefaultDisplayError()
        Select Case Lantetix.Excel.Common.Business.RegEfFull.GetDefaultDisplayError().ToUpper
            Case "NA"
                rdbDisplayNA.IsChecked = True
            Case "ERROR"
                rdbDisplayError.IsChecked = True
            Case Else
                rdbDisplayNA.IsChecked = True
        End Select
    End Sub

    ''' <summary>
    ''' Only "TRUE", in any case, checks the box; "FALSE" and any other value leave it unchecked.
    ''' </summary>
    Private Sub SetDefaultNewQRMode()
        Select Case Lantetix.Excel.Common.Business.RegEfFull.GetDisplayNewQRMode().ToUpper
            Case "TRUE"
                ckbDisplayNewQR.IsChecked = True
            Case "FALSE"
                ckbDisplayNewQR.IsChecked = False
            Case Else
                ckbDisplayNewQR.IsChecked = False
        End Select
    End Sub
    ''' <summary>
    ''' The option is shown only in partner mode and is checked when DisableIDPManager is False.
    ''' Outside partner mode the box keeps its state, and SaveFunctionsModule still writes it to
    ''' EfDisableRTDPanel.
    ''' </summary>
    Private Sub SetDefaultManagerIDP()
        If (Lantetix.Excel.Common.Business.RegEfFull.isLantetixPartner()) Then
            borderDisplayIDPManager.Visibility = Visibility.Visible
            Select Case Lantetix.Excel.Common.Business.RegEfFull.DisableIDPManager()
                Case False
                    ckbDisplayIDPManager.IsChecked = True
                Case True
                    ckbDisplayIDPManager.IsChecked = False
            End Select
        Else
            borderDisplayIDPManager.Visibility = Visibility.Collapsed

        End If
    End Sub
    Private Sub LoadMonitoring()
        ' InternetStatus 1 means connected; any other value, including 0, shows not connected.
        If Mod_WebQuery.InternetStatus = 1 Then
            lblInternetConnection.Text = CONNECTED
            lblInternetConnection.Foreground = Brushes.Green
        Else
            lblInternetConnection.Text = NOT_CONNECTED
            lblInternetConnection.Foreground = Brushes.Red
        End If
        lblConnectionMode.Text = UserProfile.ConnectionMode
    End Sub

    ''' <summary>
    ''' SaveLoginAndCheckConnection runs first in every branch, so the partner flag and the IA
    ''' credentials are stored and checked before anything else.
    ''' </summary>
    Private Sub Ok_Click(sender As Object, e As RoutedEventArgs)
        Dim bOk As Boolean = SaveLoginAndCheckConnection()
        ' Apply branch: every tab's Save method runs, then the profile calls GetFromSettings and
        ' SaveSettings, and the unsaved-changes flag is cleared.
        If btnOk.Content = APPLY Then
            SaveProxy()
            SaveDataEngine()
            SaveFunctionsModule()

            If Lantetix.Excel.Common.Business.RegEfFull.isLantetixPartner() Then
                SaveLantetixLogin()
            End If

            ' Placed after all the Save methods so both calls run after the new values are
            ' written.
            ModInit.UserProfile.GetFromSettings()
            ModInit.UserProfile.SaveSettings()
            settingsSaved = True
            ' A failed connection check sends the user to the login tab after everything else has
            ' been saved.
            If Not bOk Then
                SelectTab(ModEnumHelper.TabSettings.Login)
            End If

            Log.Debug("DEBUG PRINT - Ok_Click +  btnOk.Content = APPLY -> connectState : " & IAConnectState.ToString)
            ' SaveProxy sets proxySettingsChanged only for a changed proxy IP, so other proxy
            ' edits save without the restart prompt.
            If (proxySettingsChanged) Then
                Dim ifMessageBox = New Common.View.IfMessageBox
                ifMessageBox.Owner = Me
                ifMessageBox.ShowMessage("Please restart FenraLin!", MessageBoxButton.OK, "", Nothing, False, False)
            End If
            ModNotifyIco.ShowNotifyMessage("All settings successfully saved.", 3000)

        Else
            If btnOk.Content = DISCONNECT Then
                IAConnectState = -2
                CheckConnexion(False)
                Log.Debug("DEBUG PRINT - Ok_Click +  btnOk.Content = DISCONNECT -> connectState : " & IAConnectState.ToString)
            Else
                ' This branch saves only the login; the proxy, data-engine and functions settings
                ' are left untouched.
                ModInit.UserProfile.GetFromSettings()
                ModInit.UserProfile.SaveSettings()
                If Lantetix.Excel.Common.Business.RegEfFull.isLantetixPartner() Then
                    SaveLantetixLogin()
                    ' ConnectServer runs on the UI thread, so the wait cursor stays until it
                    ' returns.
                    Dim lantetixStatus As Boolean = ClsManageLantetixTS.Instance.IsLantetixConnected()
                    If Not lantetixStatus Then
                        'if lantetix is not connexion, we might need to indicate that the process is running
                        Me.Cursor = Cursors.Wait
                        ClsManageLantetixTS.Instance.ConnectServer(False)
                        Me.Cursor = Cursors.Arrow
                    End If
                    ' In isInvestmentManager mode with isIPTRunning False, the user is told to
                    ' start the terminal.
                    If Lantetix.Excel.Common.Business.RegEfFull.isInvestmentManager() AndAlso Not Lantetix.Excel.Common.Business.RegEfFull.isIPTRunning() Then
                        ModInit.myMainForm.InfoUserLaunchTerminal()
                    End If
                Else

                End If

                CheckConnexion(False)

            End If
        End If

    End Sub

    Private Sub Window_PreviewKeyDown(sender As Object, e As KeyEventArgs)

        Select Case e.Key

            Case Key.Escape
                Cancel_Click(Me, New RoutedEventArgs)

        End Select

    End Sub

    ''' <summary>
    ''' Writes the IA credentials into UserProfile, stores the partner flag from ckbSwitchPartner,
    ''' rebuilds the login tab, and returns True only when GetIaConnectionStatus(True) reports OK.
    ''' The status call runs on the UI thread, so the window waits for it.
    ''' </summary>
    Private Function SaveLoginAndCheckConnection() As Boolean
        Dim isModified As Boolean = False

        ' Partner mode forces auto-login on, whatever the checkbox says.
        ModInit.UserProfile.AutoLogin = ckbIARememberLogin.IsChecked OrElse Lantetix.Excel.Common.Business.RegEfFull.isLantetixPartner()

        ' The username is replaced only if it differs ignoring case: a profile name "abc" with
        ' "ABC" typed stays "abc". The password comparison below is exact.
        If Not Utils.StringExtension.EqualsIgnoreCase(ModInit.UserProfile.UserName, txtIAuserName.Text) Then
            ModInit.UserProfile.UserName = txtIAuserName.Text
            isModified = True
        End If
        If Not ModInit.UserProfile.Password.Equals(txtIApassword.Password) Then
            ModInit.UserProfile.Password = txtIApassword.Password
            isModified = True
        End If

        ' The branches differ only in the stored EfPartner value. An indeterminate checkbox counts
        ' as unchecked and stores "NO".
        If ckbSwitchPartner.IsChecked Then
            Lantetix.Excel.Common.Business.RegEfFull.SetSettingValue("EfPartner", "LANTETIX")
            SetLoginControlsPartnerMode()
            Return ModInit.UserProfile.GetIaConnectionStatus(True) = ModEnumHelper.WebQueryError.OK
        Else
            Lantetix.Excel.Common.Business.RegEfFull.SetSettingValue("EfPartner", "NO")
            SetLoginControlsPartnerMode()
            Return ModInit.UserProfile.GetIaConnectionStatus(True) = ModEnumHelper.WebQueryError.OK
        End If


    End Function



    ''' <summary>
    ''' Writes only the fields whose text differs from the values captured by
    ''' SetLoginControlsPartnerMode. Case is ignored except for the password, so a change in
    ''' letter case alone is written only for the password. The return
    ''' value is the live connection state, not whether anything was saved.
    ''' </summary>
    Private Function SaveLantetixLogin() As Boolean
        Dim isModified As Boolean = False

        If Not Utils.StringExtension.EqualsIgnoreCase(_LantetixUser, txtInfUsername.Text) Then
            Lantetix.Excel.Common.Business.RegEfFull.SetLantetixValue("lantetixLogin", txtInfUsername.Text)
            isModified = True
        End If

        If Not String.Equals(_LantetixPassword, txtInfPassword.Password) Then
            ' Stored encrypted; the load path reads lantetixPwd back through Crypto.Decrypt.
            Lantetix.Excel.Common.Business.RegEfFull.SetLantetixValue("lantetixPwd", Crypto.Encrypt(txtInfPassword.Password))
            isModified = True
        End If

        If Not Utils.StringExtension.EqualsIgnoreCase(_Lantetix_Ip, txtInfIPAdress.Text) Then
            Lantetix.Excel.Common.Business.RegEfFull.SetLantetixValue("lantetix_ip", txtInfIPAdress.Text)
            isModified = True
        End If

        If Not Utils.StringExtension.EqualsIgnoreCase(_Lantetix_Port, txtInfPort.Text) Then
            Lantetix.Excel.Common.Business.RegEfFull.SetLantetixValue("lantetix_port", txtInfPort.Text)
            isModified = True
        End If

        Return ClsManageLantetixTS.Instance.IsLantetixConnected()
    End Function

    ''' <summary>
    ''' Writes every proxy field from the tab, changed or not, then recreates the HTTP client.
    ''' CheckConnection_Click also calls it, so testing the connection stores the proxy settings
    ''' too.
    ''' </summary>
    Private Sub SaveProxy()
        If ckbAutoConfiguration.IsChecked Then
            Lantetix.Excel.Common.Business.RegEfFull.SetProxyValue("useProxyScript", "YES")
        Else
            Lantetix.Excel.Common.Business.RegEfFull.SetProxyValue("useProxyScript", "NO")
        End If

        ' Must run before proxyIP is overwritten below, or the comparison would always match. A
        ' stored value that differs only in letter case does not set the flag.
        If Not Utils.StringExtension.EqualsIgnoreCase(Lantetix.Excel.Common.Business.RegEfFull.GetProxyValue("proxyIP"), lblProxyIPAdress.Text) Then
            proxySettingsChanged = True
        Else
            proxySettingsChanged = False
        End If
        If rdbProxyNone.IsChecked Then
            Lantetix.Excel.Common.Business.RegEfFull.SetProxyValue("proxyType", Constant.ProxyType.NONE)
        ElseIf rdbProxyHTTPS.IsChecked Then
            Lantetix.Excel.Common.Business.RegEfFull.SetProxyValue("proxyType", Constant.ProxyType.HTTPS)
        ElseIf rdbProxySOCKS.IsChecked Then
            Lantetix.Excel.Common.Business.RegEfFull.SetProxyValue("proxyType", Constant.ProxyType.SOCKS)
        Else
            'default
            Lantetix.Excel.Common.Business.RegEfFull.SetProxyValue("proxyType", Constant.ProxyType.NONE)
        End If
        Dim proxyPort As String
        ' A port that IsNumeric rejects, such as empty text or "80a", is replaced by "80"; "8080"
        ' is kept.
        proxyPort = If(IsNumeric(lblProxyPort.Text), lblProxyPort.Text, "80")
        Lantetix.Excel.Common.Business.RegEfFull.SetProxyValue("proxyScript", lblAutoConfigurationAdress.Text)
        Lantetix.Excel.Common.Business.RegEfFull.SetProxyValue("proxyIP", lblProxyIPAdress.Text)
        Lantetix.Excel.Common.Business.RegEfFull.SetProxyValue("proxyPort", proxyPort)
        Lantetix.Excel.Common.Business.RegEfFull.SetProxyValue("proxyUsername", lblFirewallUserName.Text)
        ' Only the firewall password is encrypted; the HTTP proxy password is stored as typed, and
        ' LoadProxy reads it back unchanged.
        Lantetix.Excel.Common.Business.RegEfFull.SetProxyValue("proxyPwd", Crypto.Encrypt(lblFirewallPassword.Password))
        Lantetix.Excel.Common.Business.RegEfFull.SetProxyValue("HTTPProxyIP", lblProxyHTTPIPAdress.Text)
        Lantetix.Excel.Common.Business.RegEfFull.SetProxyValue("HTTPProxyPort", lblHTTPProxyPort.Text)
        Lantetix.Excel.Common.Business.RegEfFull.SetProxyValue("HTTPProxyUsername", lblHTTPProxyUsername.Text)
        Lantetix.Excel.Common.Business.RegEfFull.SetProxyValue("HTTPProxyPassword", lblHTTPProxyPassword.Password)
        'CreateHttpClient will force the client creation
        Dim forceReset = True
        ' Comes after all the writes, so the new client is created once the proxy values are
        ' stored; CheckConnection_Click probes only after this call.
        ModCookieWebClientOld.CreateHttpClient(forceReset)
    End Sub

    ''' <summary>
    ''' The nullable IsChecked values are converted to Boolean on assignment, with indeterminate
    ''' counting as False.
    ''' </summary>
    Private Sub SaveDataEngine()
        UserProfile.CheckUpdateAtStartUp = ckbAutomaticUpdate.IsChecked
        UserProfile.CheckBetaUpdates = ckbBetaUpdate.IsChecked
        UserProfile.ConvertGalsatoCode = rdbConvertGalsatoCodeYes.IsChecked
        UserProfile.CalcModeAuto = rdbAutoCalculationYes.IsChecked
        ' A changed add-in option sets LoadAddInHasChanged, which stops LoadDataEngine from
        ' recomputing it, and applies the change through UpdateLoadAddIn.
        If UserProfile.LoadAddIn <> ckbLoadAddInStartup.IsChecked Then
            UserProfile.LoadAddInHasChanged = True
            UserProfile.LoadAddIn = ckbLoadAddInStartup.IsChecked
            ModSettings.UpdateLoadAddIn()
        End If

        ' Inverse of LoadDataEngine: a checked box stores "0" and an unchecked one stores "1".
        Lantetix.Excel.Common.Business.RegEfFull.SetSettingValue("EfDisableEvents", If(ckbExcelEvents.IsChecked, "0", "1"))
    End Sub

    ''' <summary>
    ''' Only currency and scale factor are compared with their baselines, and only a change to one
    ''' of them triggers a refresh of default values. The other function settings are written on
    ''' every Apply.
    ''' </summary>
    Private Sub SaveFunctionsModule()
        Dim settingChanged As Boolean = False
        'Save Currency
        Dim curr As Lantetix.Excel.Common.Business.CurrencyItem = cmbCurrency.SelectedValue
        If Not Utils.StringExtension.EqualsIgnoreCase(_DefaultCurrency, curr.Code) Then
            settingChanged = True
            Lantetix.Excel.Common.Business.RegEfFull.SetSettingValue("FmCurrency", curr.Code)
        End If

        'Save Scale Factor
        If Not Utils.StringExtension.EqualsIgnoreCase(_DefaultScaleFactor, cmbScaleFactor.Text) Then
            settingChanged = True
            Lantetix.Excel.Common.Business.RegEfFull.SetSettingValue("FmScaleactor", cmbScaleFactor.Text)
        End If

        'Save Period Parameter
        If rdbPeriodEst.IsChecked Then
            ' With no period button checked, nothing is written and the stored value stays.
            Lantetix.Excel.Common.Business.RegEfFull.SetSettingValue("FmPeriodParameter", "ESTIMATES")
        ElseIf rdbPeriodHist.IsChecked Then
            Lantetix.Excel.Common.Business.RegEfFull.SetSettingValue("FmPeriodParameter", "HISTORICAL")
        ElseIf rdbPeriodMan.IsChecked Then
            Lantetix.Excel.Common.Business.RegEfFull.SetSettingValue("FmPeriodParameter", "MANUAL")
        End If

        'Save Indicator
        If ckbDisplayIndicator.IsChecked Then
            Lantetix.Excel.Common.Business.RegEfFull.SetSettingValue("FmIndicator", "YES")
        Else
            Lantetix.Excel.Common.Business.RegEfFull.SetSettingValue("FmIndicator", "NO")
        End If

        'Save Display Error
        If rdbDisplayNA.IsChecked Then
            ' As with the period, no write happens if neither display button is checked.
            Lantetix.Excel.Common.Business.RegEfFull.SetSettingValue("FmDisplayError", "NA")
        ElseIf rdbDisplayError.IsChecked Then
            Lantetix.Excel.Common.Business.RegEfFull.SetSettingValue("FmDisplayError", "ERROR")
        End If

        'Save Display Mode QR
        If ckbDisplayNewQR.IsChecked Then
            Lantetix.Excel.Common.Business.RegEfFull.SetSettingValue("FmQRMode", "TRUE")
        Else
            Lantetix.Excel.Common.Business.RegEfFull.SetSettingValue("FmQRMode", "FALSE")
        End If

        If ckbDisplayIDPManager.IsChecked Then
            ' A checked box stores "NO" in EfDisableRTDPanel and an unchecked box stores "YES".
            Lantetix.Excel.Common.Business.RegEfFull.SetSettingValue("EfDisableRTDPanel", "NO")
        Else
            Lantetix.Excel.Common.Business.RegEfFull.SetSettingValue("EfDisableRTDPanel", "YES")
        End If

        If settingChanged Then
            ModExcelApp.TriggerRefreshDefaultValues()

        End If

    End Sub

    Private Sub ResetPush_Click(sender As Object, e As RoutedEventArgs)

        If IsNothing(MyJob) Then
            ModSettings.SoundAlert()
        Else
        End If
    End Sub

    Private Sub ResetFunctionCache_Click(sender As Object, e As RoutedEventArgs)
        ModExcelApp.TriggerResetFunction()
    End Sub

    ''' <summary>
    ''' Saves the proxy tab first so the probes below use it. A GetSyncStringData result of "-1", in
    ''' any case, counts as unreachable; each failure shows its own message, and the success message
    ''' appears only when both probes pass.
    ''' </summary>
    Private Sub CheckConnection_Click(sender As Object, e As RoutedEventArgs)
        Dim bAllIsOK As Boolean = True
        Dim IasUrl As String = ModInit.UserProfile.RootUrl & "isconnected.jsp?Dummy="
        Dim InfinServer As String = "https://data.example/ping-pong"
        Dim LantetixServer1 As String = "login1.example"
        Dim LantetixServer2 As String = "login2.example"
        Dim LantetixServer3 As String = "login3.example"

        SaveProxy()

        If Utils.StringExtension.EqualsIgnoreCase(ModCookieWebClientOld.GetSyncStringData(IasUrl, True), "-1") Then
            bAllIsOK = False
            Dim ifMessageBox = New Common.View.IfMessageBox
            ifMessageBox.Owner = Me
            ifMessageBox.ShowMessage("Cannot reach server Lantetix Analytics server: " & ModInit.UserProfile.RootUrl, MessageBoxButton.OK, "", Nothing, False, False)
        End If

        If Utils.StringExtension.EqualsIgnoreCase(ModCookieWebClientOld.GetSyncStringData(InfinServer, False), "-1") Then
            bAllIsOK = False
            Dim ifMessageBox = New Common.View.IfMessageBox
            ifMessageBox.Owner = Me
            ifMessageBox.ShowMessage("Cannot reach server Lantetix Analytics server: " & InfinServer, MessageBoxButton.OK, "", Nothing, False, False)
        End If

        If bAllIsOK Then
            Dim ifMessageBox = New Common.View.IfMessageBox
            ifMessageBox.Owner = Me
            ifMessageBox.ShowMessage("All settings are OK " & vbNewLine & vbNewLine & "Lantetix's servers are accessible.", MessageBoxButton.OK, "", Nothing, False, False)
        End If

    End Sub

    ''' <summary>
    ''' Sends one ICMP echo with a 4-byte payload, DontFragment set and a 2000 ms timeout, and
    ''' returns True only on IPStatus.Success. Exceptions, such as one from an unresolvable name,
    ''' are logged and give False.
    ''' </summary>
    Private Function PingServer(IP As String) As Boolean
        Dim pingSender As Ping = New Ping()
        Dim options As PingOptions = New PingOptions()
        Dim data As String = "abcd"
        Dim buffer() As Byte = System.Text.Encoding.ASCII.GetBytes(data)

        options.DontFragment = True

        Try
            Dim reply As PingReply = pingSender.Send(IP, 2000, buffer, options)
            Return reply.Status = IPStatus.Success
        Catch ex As Exception
            Log.Error(ex)
        End Try
        Return False

    End Function

    Private Sub OpenLog_Click(sender As Object, e As RoutedEventArgs)

        ' Without a user profile, the alert sound plays instead of the logs opening.
        If IsNothing(UserProfile) Then
            ModSettings.SoundAlert()
        Else
            ModSettings.OpenLogFiles()
        End If

    End Sub

    Private Sub ClearLog_Click(sender As Object, e As RoutedEventArgs)

        Dim ifMessageBox = New Common.View.IfMessageBox
        ifMessageBox.Owner = Me
        Dim ret As MessageReport = ifMessageBox.ShowMessage("Are you sure you want to clear the log files?", MessageBoxButton.OKCancel, "", Nothing, False, False)
        ' Log files are cleared only on OK; any other answer does nothing.
        If ret = MessageReport.OK Then
            ModSettings.ClearLogFile()
        End If

    End Sub

    Private Sub EngineDirectory_Click(sender As Object, e As RoutedEventArgs)
        ' Opens Windows Explorer at the folder that AppFolder returns for the engine tag.
        Process.Start("explorer.exe", AppFolder.getFolder(AppFolder.folderTags.engine))
    End Sub


    Private Sub ToolsDirectory_Click(sender As Object, e As RoutedEventArgs)
        Process.Start("explorer.exe", AppFolder.getFolder(AppFolder.folderTags.tools))
    End Sub

    Private Sub IALoginHelp_click(sender As Object, e As RoutedEventArgs)
        Process.Start("https://help.example/excel-add-in/latest/?contentKey=102")
    End Sub
    Private Sub LantetixLoginHelp_click(sender As Object, e As RoutedEventArgs)
        Process.Start("https://help.example/excel-add-in/latest/?contentKey=102")
    End Sub

    ''' <summary>
    ''' Runs on each tab change: stops the monitoring timer and unchecks always-on-top, then reloads
    ''' the newly selected tab. The login tab is rebuilt and checked asynchronously, the functions
    ''' tab is reloaded from storage (dropping its unsaved edits), and the monitoring tab starts the
    ''' timer.
    ''' </summary>
    Private Sub TabControl_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        dispatcherTimer.Stop()
        ckbAlwaysOnTop.IsChecked = False
        If tabLogin.IsSelected Then
            SetLoginControlsPartnerMode()
            CheckConnexion(UserProfile.AutoLogin, False)

        ElseIf tabFunctionsModule.IsSelected Then
            btnOk.Content = APPLY
            LoadFunctionsModule()
        Else
            btnOk.Content = APPLY
            If tabMonitoring.IsSelected Then
                SelectTabMonitor()
            End If
        End If

    End Sub

    Private Sub SelectTabMonitor()
        ' Starts one-second refreshes that last until the next tab change.
        dispatcherTimer.Start()
    End Sub

    ''' <summary>
    ''' DispatcherTimer raises Tick on the UI thread, so labels are set directly, with Booleans and
    ''' numbers converted implicitly to text such as "True". GetIaConnectionStatus(True) runs on
    ''' each tick, so the UI thread waits for it once per second.
    ''' </summary>
    Private Sub dispatcherTimer_Tick(sender As Object, e As System.EventArgs)
        Me.lblDateTime.Text = String.Format("{0:yyyy-MM-dd HH:mm:ss}", DateTime.Now)
        Me.lblInfServerConnection.Text = ClsManageLantetixTS.Instance.IsLantetixConnected()
        Me.lblIAServerConnection.Text = ModInit.UserProfile.GetIaConnectionStatus(True)
        LoadLantetixInfos()
        LoadInfinInfos()
        LoadExcelInfos()
    End Sub

    Private Sub LantetixResetStats_Click(sender As Object, e As RoutedEventArgs)
        ClsManageLantetixTS.Instance.ResetStat()

    End Sub

    Private Sub ExcelStatus_Click(sender As Object, e As RoutedEventArgs)
        ExcelWrapper.StatisticExcelReset()
    End Sub

    Private Sub KillExcel_Click(sender As Object, e As RoutedEventArgs)
        ModSettings.KillExcelInstances()
    End Sub

    Private Sub LoadLantetixInfos()
        Try
            ' Nothing is shown before ClsManageLantetixTS is initialised. Any later exception is
            ' logged, and labels not yet reached keep their old text.
            If ClsManageLantetixTS.IsNotInicialized Then Exit Sub
            lblInfLoginDLL.Text = ClsManageLantetixTS.Instance.IsLantetixConnected()
            lblInfSucessfull.Text = ClsManageLantetixTS.Instance.getStatisicNumberOfSuccessTS()
            lblInfRetryCount.Text = ClsManageLantetixTS.Instance.getStatisicNumberOfTimeoutRetryTS()
            lblInfFailed.Text = ClsManageLantetixTS.Instance.getStatisicNumberOfTimeoutFailedTS()

            ' Age of the main loop's last timestamp; more than 200 ms turns the label red.
            Dim tSpan As TimeSpan = Date.Now - ClsManageLantetixTS.Instance.getMainLoopTimer
            If tSpan.TotalMilliseconds > 200 Then
                lblInfMainThreadTime.Foreground = Brushes.Red
            Else
                lblInfMainThreadTime.Foreground = Brushes.Black
            End If
            ' Shows the TimeSpan's seconds component and its milliseconds padded to three digits:
            ' 1234 ms reads "1.234" and 5 ms reads "0.005".
            lblInfMainThreadTime.Text = tSpan.Seconds & "." & Format(tSpan.Milliseconds, "000")
            lblInfOpenQueries.Text = ClsManageLantetixTS.Instance.getLantetixOpenQueries
            lblInfWaitingQueries.Text = ClsManageLantetixTS.Instance.getLantetixWaitingQueries()

        Catch ex As Exception
            Log.Error("LoadLantetixInfos (Lantetix connection)", ex)
            Return

        End Try
    End Sub

    ''' <summary>
    ''' Counts *.xml and *.json files in the input folder separately, and adds both background
    ''' queues for the pending total. For example, 3 XML and 2 JSON files show 3 and 2, and queues
    ''' of 1 and 4 show 5.
    ''' </summary>
    Private Sub LoadInfinInfos()
        lblIAMultiThread.Text = ModInit.UserProfile.MultiThread
        lblIANbThread.Text = ModInit.UserProfile.MaxTsThread
        lblIAMainThreadTime.Text = ""
        Dim aInDir As New DirectoryInfo(Lantetix.Excel.Common.Business.AppFolder.getFolder(AppFolder.folderTags.input))
        Dim aryJobsList() As FileInfo = aInDir.GetFiles("*.xml")


        lblIAInDirXML.Text = aryJobsList.Count()
        aryJobsList = aInDir.GetFiles("*.json")
        lblIAInDirJASON.Text = aryJobsList.Count()
        lblIAPendingJob.Text = ModBackGroundTasks.XmlFilesQueue.Count() + ModBackGroundTasks.JobsQueue.Count()
        lblIAActiveJob.Text = ModMain.ActiveJob
    End Sub

    Private Sub LoadExcelInfos()
        lblExcelAutoRetry.Text = ExcelWrapper.StatisicNumberOfExcelRetry
        lblExcelAutoSuccess.Text = ExcelWrapper.StatisicNumberOfExcelOK
        lblExcelAutoFailed.Text = ExcelWrapper.StatisicNumberOfExcelFailed
        lblExceHandles.Text = HWDList.Count
        ' The label reads "process count - COM objects", for example "2 - 15". More than one
        ' process named EXCEL turns it red.
        Dim nbInstances As Long = Business.ProcessInfo.GetProcessCount("EXCEL")
        lblExcelInstances.Text = nbInstances & " - " & ExcelWrapper.NbCOMObject.ToString
        If nbInstances > 1 Then
            lblExcelInstances.Foreground = Brushes.Red
        Else
            lblExcelInstances.Foreground = Brushes.White
        End If

    End Sub

    Private Sub AlwaysOnTop_Changed(sender As Object, e As RoutedEventArgs)
        ' The nullable IsChecked is converted to Boolean, with indeterminate meaning not topmost.
        TopMost = ckbAlwaysOnTop.IsChecked
    End Sub

    Private Sub GlobalSettings_Closed(sender As Object, e1 As EventArgs)
        ' Runs the same cleanup as Cancel_Click when the window does close.
        CleanOnClose()
        ClsWpfThread.CleanWpf(Me.Name)
    End Sub

    ''' <summary>
    ''' e.Cancel ends up True in every case, so closing never destroys the window. If settings are
    ''' saved or the prompt is confirmed, the window is cleaned up and hidden; otherwise it stays
    ''' open unchanged.
    ''' </summary>
    Private Sub GlobalSettings_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If SettingsSaved_Check() Then
            CleanOnClose()
            ClsWpfThread.CleanWpf(Me.Name)
            e.Cancel = True
            Me.Visibility = Visibility.Hidden
        End If
        e.Cancel = True
    End Sub

    ''' <summary>
    ''' Returns True when nothing is pending or the user answers OK, and the caller then hides the
    ''' window without saving. Any other answer returns False, and the caller keeps the window open.
    ''' </summary>
    Private Function SettingsSaved_Check() As Boolean
        If Not settingsSaved Then
            Dim ifMessageBox = New Common.View.IfMessageBox
            ifMessageBox.Owner = Me
            Dim ret As MessageReport = ifMessageBox.ShowMessage(String.Format("Please click on 'Apply' in the settings window to save your changes.{0}Click on 'Cancel' to apply your changes", vbNewLine), MessageBoxButton.OKCancel, "", Nothing, False, False)

            If ret <> MessageReport.OK Then Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Each activation while the login tab is selected starts an asynchronous refresh; activations
    ''' during a running check are dropped by the connexionThread guard.
    ''' </summary>
    Private Sub GlobalSettings_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        If tabLogin.IsSelected Then
            CheckConnexion(False, False)
            Log.Debug("DEBUG PRINT - GlobalSettings_Activated -> connectState : " & IAConnectState.ToString)
        End If
    End Sub

    Private Sub rdbPeriod_Checked(sender As Object, e As RoutedEventArgs)
        ' Shared handler for the period buttons; the manual warning shows only while the manual
        ' button is checked.
        If rdbPeriodMan.IsChecked Then
            lblPeriodManWarn.Visibility = Windows.Visibility.Visible
        Else
            lblPeriodManWarn.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub

    Private Sub ExcelEvents_Checked(sender As Object, e As RoutedEventArgs)
        ' Stays visible until CleanOnClose hides it again.
        lblExcelEvents.Visibility = Windows.Visibility.Visible
    End Sub

    Private Sub CleanOnClose()
        'Reset settings to initial values if they have been modified
        LoadFunctionsModule()
        ' Only the functions tab is reloaded here; the other tabs keep what they show until their
        ' own Load method runs again.
        lblExcelEvents.Visibility = Windows.Visibility.Collapsed
        lblDefaultSettings.Visibility = Windows.Visibility.Collapsed
        ' Cleared so the next close or cancel does not prompt again.
        settingsSaved = True
    End Sub

    ''' <summary>
    ''' Marks the window as having unsaved edits and shows the notice until Apply or CleanOnClose.
    ''' </summary>
    Private Sub Settings_Changed(sender As Object, e As EventArgs)
        lblDefaultSettings.Visibility = Windows.Visibility.Visible
        settingsSaved = False
    End Sub
    Private Sub Proxy_Settings_Changed(sender As Object, e As RoutedEventArgs)
        lblDefaultSettings.Visibility = Windows.Visibility.Visible
        settingsSaved = False
    End Sub
    ''' <summary>
    ''' Imports server and proxy values from an INI file in the user's Documents folder, section
    ''' "IAS", and writes them straight to stored settings without going through Apply. Every value
    ''' is read before the first write, so an exception while reading, such as one from a missing
    ''' file, is logged and nothing is stored.
    ''' </summary>
    Private Sub btnImportIPTConf_Click(sender As Object, e As RoutedEventArgs)
        Dim Conf As IniData
        Dim IPTConf As String
        Try
            IPTConf = IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, "Ontrade", "ontrade.ini")
            Dim Parser As New FileIniDataParser
            Conf = Parser.ReadFile(IPTConf)
            Dim Address As String = Conf("IAS")("Address")
            Dim Port As String = Conf("IAS")("Port")
            Dim ProxyAddress As String = Conf("IAS")("ProxyAddress")
            Dim ProxyPort As String = Conf("IAS")("ProxyPort")
            Dim ProxyUsername As String = Conf("IAS")("ProxyUserName")
            Dim ProxyPassword As String = Conf("IAS")("ProxyPassword")
            Dim ProxyType As String = Conf("IAS")("ProxyType")
            ' ProxyType is stored as the file's text, whereas SaveProxy stores a
            ' Constant.ProxyType value; LoadProxy shows any value other than those three constants
            ' as none.
            Lantetix.Excel.Common.Business.RegEfFull.SetProxyValue("proxyType", ProxyType)
            Lantetix.Excel.Common.Business.RegEfFull.SetProxyValue("proxyIP", ProxyAddress)
            Lantetix.Excel.Common.Business.RegEfFull.SetProxyValue("proxyPort", ProxyPort)
            Lantetix.Excel.Common.Business.RegEfFull.SetProxyValue("proxyUsername", ProxyUsername)
            ' Encrypted before storage, so LoadProxy's Crypto.Decrypt reads it back.
            Lantetix.Excel.Common.Business.RegEfFull.SetProxyValue("proxyPwd", Crypto.Encrypt(ProxyPassword))
            Lantetix.Excel.Common.Business.RegEfFull.SetLantetixValue("lantetix_ip", Address)
            Lantetix.Excel.Common.Business.RegEfFull.SetLantetixValue("lantetix_port", Port)
            ' Reloading after the writes refreshes the form. Through LoadLogin, it also refreshes
            ' the baseline values SaveLantetixLogin compares against.
            LoadProxy()
            LoadLogin()
        Catch ex As Exception
            Log.Error(ex)
        End Try

    End Sub

End Class
