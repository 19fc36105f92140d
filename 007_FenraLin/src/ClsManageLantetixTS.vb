' Runs one background worker that limits and tracks time-series requests to the Lantetix data
' service, and routes the service's callbacks back to the right place. Callers reach the single
' manager through Instance or StartLantetixThread, which build it on first use and start MainLoop
' on its own thread. Time series go into a waiting collection; MainLoop moves them into the open
' collection up to a cap, sends intraday or historical requests, and times out slow ones, while
' HistCallback and IntradayCallback find the open entry by its userID string key. Chain,
' instrument-detail and lookup callbacks fill shared collections or pass ClsCompany objects to
' ModCompany. The loop also drains the LantetixRequests queue and ends after long inactivity or on
' request.
Imports Lantetix.Excel.Common
Imports Lantetix.Excel.Common.Business
Imports Lantetix.Excel.Common.IDP

Public Class ClsManageLantetixTS
    ''' <summary>
    ''' Upper bound on queries sent at once. Further queries wait in LantetixWaitingQueries.
    ''' </summary>
    Public Shared MAX_CURENT_LANTETIX_QUERIES As Integer = 50
    ''' <summary>
    ''' Timeout in seconds, compared in MainLoop with DateDiff against each open query's
    ''' myStartTime: a query dispatched 21 seconds ago and not yet complete gives 21 &gt; 20 and
    ''' enters retry or timeout handling.
    ''' </summary>
    Public Shared LANTETIX_TS_TIMEOUT As Integer = 20
    ''' <summary>
    ''' Replaced by a new collection on each ChainsListCallBack and keyed "feed:chain_name"; readers
    ''' know it is filled once requestChainsFinish turns True.
    ''' </summary>
    Public Shared ChainList As Collection
    ''' <summary>
    ''' Replaced by a new collection on each ChainsDetailsCallBack and keyed "feed:symbol".
    ''' </summary>
    Public Shared ChainDetail As Collection
    ''' <summary>
    ''' Autocomplete results keyed by the "feed:symbol" code, rebuilt by
    ''' symbolSearchCallbackFromWizard.
    ''' </summary>
    Shared AutoCompCompany As Collection
    ''' <summary>
    ''' Open queries keyed by userID.ToString. The same object is the SyncLock target for both the
    ''' open and the waiting collection.
    ''' </summary>
    Private Shared LantetixOpenQueries As Collection = New Collection
    ' List of tickers being processed
    Public Shared LantetixOpenQueriesID As Collection = New Collection
    ''' <summary>
    ''' Added to without keys, so it keeps FIFO order, allows duplicates and is read by 1-based
    ''' index.
    ''' </summary>
    Private Shared LantetixWaitingQueries As Collection = New Collection
    ''' <summary>
    ''' Keyed by the "feed:symbol" code of each instrument-detail request in flight; only the key
    ''' matters, the stored QueryParams is never read here.
    ''' </summary>
    Public Shared LantetixOpenInstrumentDetailedQueries As Collection
    Public ConnectionStatus As String = ""
    ''' <summary>
    ''' Both DLL paths must exist or the constructor throws.
    ''' </summary>
    Dim LANTETIX_DLL As String = IO.Path.Combine(AppFolder.getFolder(AppFolder.folderTags.AppFolder), "Lantetix.IDP.Wrapper.dll")
    Dim LANTETIX_DS_DLL As String = IO.Path.Combine(AppFolder.getFolder(AppFolder.folderTags.AppFolder), "LantetixDS.dll")
    ''' <summary>
    ''' Set by RequestCloseLantetixThread and checked by MainLoop once per pass, after the queue
    ''' drain and sleep.
    ''' </summary>
    Dim RequestTerminationThreadTS As Boolean = False
    ''' <summary>
    ''' Stamped at the start of every MainLoop pass and returned by getMainLoopTimer; a value that
    ''' stops advancing means the loop is not cycling.
    ''' </summary>
    Private mainloopTimer As DateTime
    ''' <summary>
    ''' Incremented each time MainLoop dispatches a query from waiting to open, before any response
    ''' arrives.
    ''' </summary>
    Public StatisicNumberOfSuccessTS As Integer
    Public StatisicNumberOfTimeoutFailedTS As Integer
    Public StatisicNumberOfTimeoutRetryTS As Integer
    ''' <summary>
    ''' Set under SyncObj by StartLantetixThread and cleared by MainLoop on inactivity shutdown.
    ''' </summary>
    Private Shared instanceLantetixManager As ClsManageLantetixTS
    Private Shared ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger("ClsManageLantetixTS")
    Private Shared SyncObj As String = ""
    ''' <summary>
    ''' Created once by the first constructor as a synchronized wrapper. Because it is shared and
    ''' only created when Nothing, it survives a singleton reset together with whatever it still
    ''' holds.
    ''' </summary>
    Public Shared LantetixRequests As Queue

    Private commsLantetix As LantetixComms
    Private researcher As SymbolSearch

    ''' <summary>
    ''' Set False when a chain request is sent and True in each chain callback's Finally, even on
    ''' error; list and detail requests share this single flag.
    ''' </summary>
    Public Shared requestChainsFinish As Boolean = False


    ''' <summary>
    ''' Every read calls StartLantetixThread, so just reading Instance can build the manager and
    ''' start the loop thread.
    ''' </summary>
    Public Shared ReadOnly Property Instance As ClsManageLantetixTS
        Get
            StartLantetixThread()
            Return instanceLantetixManager
        End Get
    End Property

    Public Shared Function IsNotInicialized() As Boolean
        Return IsNothing(instanceLantetixManager)
    End Function

    ''' <summary>
    ''' Creation is checked inside SyncLock so concurrent callers build one manager and one loop. A
    ''' constructor exception passes out to the caller. The 300 ms sleep gives the new thread time
    ''' to start. A thread made this way is a foreground thread, so it keeps the process running
    ''' until MainLoop exits.
    ''' </summary>
    Public Shared Sub StartLantetixThread()
        SyncLock SyncObj
            If IsNothing(instanceLantetixManager) Then
                instanceLantetixManager = New ClsManageLantetixTS()
                Dim Lantetix_manager_thread As New Threading.Thread(AddressOf MainLoop)
                Lantetix_manager_thread.Start()
                Sleep(300)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Connects lazily in interactive mode. Any failure, including a completed connect without a
    ''' login, returns Nothing instead of throwing, so every caller (MainLoop included) may receive
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property Comms() As LantetixComms
        Get
            Try
                If IsNothing(commsLantetix) OrElse IsNothing(researcher) Then ConnectServer(True)
                If Not IsLantetixConnected() Then Throw New ClsSydatixException(ClsSydatixException.ErrId.LogOff)
                Return commsLantetix
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' ConnectServer builds researcher only after a successful login, so this can still return
    ''' Nothing; RequestInstrumentDetails checks for that.
    ''' </summary>
    Public ReadOnly Property SymbolResearcher() As SymbolSearch
        Get
            If IsNothing(researcher) Then
                ConnectServer(True)
            End If
            Return researcher
        End Get
    End Property

    Dim ManageLaunchTime As DateTime
    ''' <summary>
    ''' Backed by ManageLaunchTime; MainLoop compares it with Now for the 36000-second idle
    ''' shutdown, and each request path resets it.
    ''' </summary>
    Public Property LastActivityTime As DateTime
        Get
            Return ManageLaunchTime
        End Get
        Set(value As DateTime)
            ManageLaunchTime = value
        End Set
    End Property

    Public Function getMainLoopTimer() As DateTime
        Return mainloopTimer
    End Function
    Public Function getStatisicNumberOfSuccessTS() As Integer
        Return StatisicNumberOfSuccessTS
    End Function
    Public Function getStatisicNumberOfTimeoutFailedTS() As Integer
        Return StatisicNumberOfTimeoutFailedTS
    End Function
    Public Function getStatisicNumberOfTimeoutRetryTS() As Integer
        Return StatisicNumberOfTimeoutRetryTS
    End Function

    Private Sub New()
        ' If either DLL file is missing, the constructor throws. The exception leaves
        ' StartLantetixThread with no instance and no loop thread.
        If Not IO.File.Exists(LANTETIX_DLL) OrElse Not IO.File.Exists(LANTETIX_DS_DLL) Then
            Log.Error($"Lantetix dll is missing from {LANTETIX_DLL}")
            Throw New ClsSydatixException(False, "Lantetix dll is missing")
        End If
        ' Queue.Synchronized makes each Enqueue and Dequeue call thread-safe, so callers and
        ' MainLoop can use the queue without locks.
        If LantetixRequests Is Nothing Then
            Dim myQueue = New Queue
            LantetixRequests = Queue.Synchronized(myQueue)
        End If
        ResetStat()
    End Sub

    ''' <summary>
    ''' True only when a comms object exists and reports loginOk.
    ''' </summary>
    Public Function IsLantetixConnected() As Boolean
        If Not IsNothing(commsLantetix) Then
            If commsLantetix.loginOk Then Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Makes no connection; it only stamps activity and sets the status.
    ''' </summary>
    Public Sub ConnectServer2(Optional openLogin As Boolean = True)
        LastActivityTime = Now
        ConnectionStatus = 1
    End Sub

    ''' <summary>
    ''' Returns at once if already connected or if RegEfFull.GetDisableConnectionWindows returns
    ''' True. Otherwise it takes LantetixIDP.Comms and branches on its two flags. When neither is
    ''' set, the login timed out; the method throws if openLogin is True and returns quietly
    ''' otherwise. When loginOk is set, it builds researcher. When only errorLogin is set, the
    ''' credentials are bad; with openLogin it opens the settings form on the Login tab.
    ''' </summary>
    Public Sub ConnectServer(Optional openLogin As Boolean = True)
        If Not IsNothing(researcher) AndAlso IsLantetixConnected() Then Return
        If Business.RegEfFull.GetDisableConnectionWindows() Then Return
        Dim errLogin As Boolean = False
        Log.Info("Connecting to IDP (Lantetix Data Protocol)")
        ModNotifyIco.ShowNotifyMessage("Authentication in progress ...", 3000)
        commsLantetix = LantetixIDP.Comms
        ' Neither flag set means the login neither succeeded nor was rejected, and this is handled
        ' as a timeout.
        If Not commsLantetix.loginOk AndAlso Not commsLantetix.errorLogin Then
            ConnectionStatus = "Unable to connect to Lantetix Server. Check Internet connection!"
            Log.Error("Lantetix dll timeout")
            If Not openLogin Then
                LastActivityTime = Now
                Return
            End If
            Throw New ClsSydatixException(False, "Lantetix dll timeout")
        ElseIf commsLantetix.loginOk Then
            ' Only a successful login creates researcher, so a later call with researcher still
            ' Nothing will try to connect again.
            researcher = New SymbolSearch(commsLantetix)
            LastActivityTime = Now
            ConnectionStatus = ""
        Else
            ConnectionStatus = "Invalid Credentials"
            errLogin = commsLantetix.errorLogin
            ' With openLogin False, it returns before logging and stamping activity.
            If openLogin Then
                myMainForm.InvoqueActivateOrOpenForm("GlobalSettings", ModEnumHelper.TabSettings.Login, False)
            Else
                Return
            End If
            Log.Info("end of Connecting to IDP (Lantetix Data Protocol)")
            LastActivityTime = Now
        End If
    End Sub

    ''' <summary>
    ''' Zeroes all three counters; the constructor calls it, so each new manager starts from zero.
    ''' </summary>
    Public Sub ResetStat()
        StatisicNumberOfSuccessTS = 0
        StatisicNumberOfTimeoutFailedTS = 0
        StatisicNumberOfTimeoutRetryTS = 0
    End Sub


#Region "ChainsList"

    ''' <summary>
    ''' Instance.Comms may be Nothing when not logged in; the result arrives later in
    ''' ChainsListCallBack.
    ''' </summary>
    Public Shared Sub RequestChainsList(feednu As Integer)
        StartLantetixThread()
        Dim myChainsList As New ChainsData(Instance.Comms)
        requestChainsFinish = False
        myChainsList.getChainsList(feednu, "", New ChainsData.ChainsDataCallback(AddressOf ChainsListCallBack), -1)
    End Sub

    ''' <summary>
    ''' Rebuilds ChainList from scratch. Collection.Add throws on a duplicate key, and that
    ''' exception is caught and logged, so the list keeps only the items before the duplicate. For
    ''' example, feed 12 with chain_name ABC gives key "12:ABC", and a second "12:ABC" stops the
    ''' fill. The Finally still sets requestChainsFinish True.
    ''' </summary>
    Public Shared Sub ChainsListCallBack(items As ChainsData.ChainsDataItems, threadId As Integer)
        Try
            requestChainsFinish = False
            ChainList = New Collection
            Dim key As String
            For Each item In items.symbols
                key = item.feed & ":" & item.chain_name
                ChainList.Add(item, key)
            Next
        Catch ex As Exception
            Log.Warn(ex)
        Finally
            requestChainsFinish = True
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as RequestChainsList, answered by ChainsDetailsCallBack.
    ''' </summary>
    Public Shared Sub RequestChainsDetails(feednu As Integer, chain_name As String)
        StartLantetixThread()
        Dim myChainsList As New ChainsData(Instance.Comms)
        requestChainsFinish = False
        myChainsList.getChainsDetails(feednu, chain_name, New ChainsData.ChainsDataCallback(AddressOf ChainsDetailsCallBack), -1)
    End Sub

    ''' <summary>
    ''' Same as ChainsListCallBack, but the key uses symbol instead of chain_name, so one duplicate
    ''' "feed:symbol" stops the fill while the flag still ends True.
    ''' </summary>
    Public Shared Sub ChainsDetailsCallBack(items As ChainsData.ChainsDataItems, threadId As Integer)
        Try
            ChainDetail = New Collection
            requestChainsFinish = False
            Dim key As String
            For Each item In items.symbols
                key = item.feed & ":" & item.symbol
                ChainDetail.Add(item, key)
            Next
        Catch ex As Exception
            Log.Warn(ex)
        Finally
            requestChainsFinish = True
        End Try
    End Sub

#End Region

#Region "Header instrument details"
    Public Shared Sub RequestInstrumentDetails(myCode As String, limitResult As Integer)
        StartLantetixThread()
        Dim myQuery As New SymbolSearch.QueryParams
        ' Without a researcher (no login), no request is made.
        If IsNothing(Instance.SymbolResearcher) Then Return
        If IsNothing(LantetixOpenInstrumentDetailedQueries) Then LantetixOpenInstrumentDetailedQueries = New Collection
        ' Codes with a colon are feed:symbol. The feed is checked, and duplicates are kept out
        ' through LantetixOpenInstrumentDetailedQueries. Other codes use feed -1 and are not
        ' deduplicated.
        If myCode.Contains(":") Then
            Dim aInst As New LantetixInstrument(myCode)
            ' Invalid feeds are logged and dropped before any pending mark is added.
            If Not aInst.IsValidFeed() Then
                Dim msg = $"The feed {myCode} does not exist in our database"
                Log.Warn("RequestInstrumentDetails - " & msg)
                Return
            End If
            If Not LantetixOpenInstrumentDetailedQueries.Contains(myCode) Then
                LantetixOpenInstrumentDetailedQueries.Add(myQuery, myCode)
                Dim req As New clsLantetixRequest(myCode, New SymbolSearch.SymbolsCallback(AddressOf InstrumentDetailsCallBack), TimeSpan.FromSeconds(10), limitResult, aInst.feedID)
            Else
                ' A request for this code is already pending, so only the caller is refreshed and
                ' no second request is made.
                ModCompany.UpdateRequestCaller()
            End If
        Else
            Dim req As New clsLantetixRequest(myCode, New SymbolSearch.SymbolsCallback(AddressOf CLInstrumentDetailsCallBack), TimeSpan.FromSeconds(10), limitResult, -1)
        End If
        ' Postpones MainLoop's idle shutdown.
        Instance.LastActivityTime = Now
    End Sub

    ''' <summary>
    ''' Scans the result for the first item whose "feed:symbol" is still pending, passes it to
    ''' ModCompany as a ClsCompany, clears its pending mark and stops, so one result fills at most
    ''' one instrument. The Finally has no Catch: UpdateRequestCaller runs even when building the
    ''' company throws, and the exception still propagates.
    ''' </summary>
    Public Shared Sub InstrumentDetailsCallBack(items As SymbolSearch.SymbolItems, threadId As Integer)
        Try
            For Each item In items.symbols
                Dim tmpCodeLantetix As String = item.feed & ":" & item.symbol
                If LantetixOpenInstrumentDetailedQueries.Contains(tmpCodeLantetix) Then
                    Dim tmpComp As ClsCompany = New ClsCompany()
                    tmpComp.Name = item.fullname
                    tmpComp.Code = tmpCodeLantetix
                    tmpComp.Ticker = item.symbol
                    tmpComp.IsActive = True
                    tmpComp.bloomberg_ticker = item.bloomberg_ticker
                    tmpComp.LantetixFeedId = item.feed
                    tmpComp.LantetixFeedName = LantetixInstrument.GetFeedDescription(tmpComp.LantetixFeedId)
                    tmpComp.LantetixCurr = item.currency
                    tmpComp.Isin = item.isin
                    tmpComp.LantetixMic = item.mic
                    tmpComp.LantetixType = item.type
                    tmpComp.galsato_key = item.galsato_key
                    ModCompany.AddIntrumentDetails(tmpComp)
                    LantetixOpenInstrumentDetailedQueries.Remove(tmpCodeLantetix)
                    Exit For
                End If
            Next
        Finally
            ModCompany.UpdateRequestCaller()
        End Try
    End Sub

    ''' <summary>
    ''' Used for codes without a feed; every returned item is added, higher sort values first, then
    ''' the caller is refreshed once.
    ''' </summary>
    Public Shared Sub CLInstrumentDetailsCallBack(items As SymbolSearch.SymbolItems, threadId As Integer)
        Dim lst = (From c In items.symbols Order By c.sort Descending Select c).ToList()
        For Each item In lst
            Dim tmpCodeLantetix As String = item.feed & ":" & item.symbol
            Dim tmpComp As New ClsCompany
            tmpComp.Name = item.fullname
            tmpComp.Code = tmpCodeLantetix
            tmpComp.Ticker = item.symbol
            tmpComp.IsActive = True
            tmpComp.bloomberg_ticker = item.bloomberg_ticker
            tmpComp.LantetixFeedId = item.feed
            tmpComp.LantetixFeedName = LantetixInstrument.GetFeedDescription(tmpComp.LantetixFeedId)
            tmpComp.LantetixCurr = item.currency
            tmpComp.Isin = item.isin
            tmpComp.LantetixMic = item.mic
            tmpComp.LantetixType = item.type
            tmpComp.galsato_key = item.galsato_key
            ModCompany.AddIntrumentDetails(tmpComp)
        Next
        ModCompany.UpdateRequestCaller()
    End Sub

    ''' <summary>
    ''' An empty result returns without notifying ModCompany; each item fills only code, ticker,
    ''' feed and galsato_key.
    ''' </summary>
    Public Shared Sub GalsatoLookUpCallBack(items As GalsatoSymbolLookup.GalsatoSymbolLookupItems, threadId As Integer)
        If items.symbols.Count = 0 Then Exit Sub

        For Each item In items.symbols
            Dim tmpCodeGalsato As String = item.feed & ":" & item.symbol
            Dim tmpComp As New ClsCompany
            tmpComp.Code = tmpCodeGalsato
            tmpComp.Ticker = item.symbol
            tmpComp.IsActive = True
            tmpComp.LantetixFeedId = item.feed
            tmpComp.LantetixFeedName = LantetixInstrument.GetFeedDescription(tmpComp.LantetixFeedId)
            tmpComp.galsato_key = item.galsato_key
            ModCompany.AdGalsatoLookupDetails(tmpComp)
        Next
    End Sub

    ''' <summary>
    ''' Same mapping as CLInstrumentDetailsCallBack, but ordered by the text of each type's name and
    ''' passed to AdGalsatoLookupDetails, with no caller refresh.
    ''' </summary>
    Public Shared Sub GalsatoLookUpCallBack2(items As SymbolSearch.SymbolItems, threadId As Integer)
        Dim lst = (From c In items.symbols Order By IDPUtils.GetLantetixTypeName(c.type) Select c).ToList()
        For Each item In lst
            Dim tmpCodeLantetix As String = item.feed & ":" & item.symbol
            Dim tmpComp As New ClsCompany
            tmpComp.Name = item.fullname
            tmpComp.Code = tmpCodeLantetix
            tmpComp.Ticker = item.symbol
            tmpComp.IsActive = True
            tmpComp.bloomberg_ticker = item.bloomberg_ticker
            tmpComp.LantetixFeedId = item.feed
            tmpComp.LantetixFeedName = LantetixInstrument.GetFeedDescription(tmpComp.LantetixFeedId)
            tmpComp.LantetixCurr = item.currency
            tmpComp.Isin = item.isin
            tmpComp.LantetixMic = item.mic
            tmpComp.LantetixType = item.type
            tmpComp.galsato_key = item.galsato_key
            ModCompany.AdGalsatoLookupDetails(tmpComp)
        Next
    End Sub

#End Region


    ''' <summary>
    ''' Each pass dispatches waiting queries up to the cap, checks open ones for completion or
    ''' timeout, drains LantetixRequests, sleeps 100 ms and then checks the two exit conditions.
    ''' Every pass reads Instance, which takes the SyncObj lock.
    ''' </summary>
    Private Shared Sub MainLoop()
        Program.SetThreadName("LantetixMainLoop_" & RandonT.Next())
        Dim aLantetixTS As LantetixTS
        While True
            Instance.mainloopTimer = Now
            SyncLock LantetixOpenQueries
                ' Moves queries from waiting to open while fewer than MAX_CURENT_LANTETIX_QUERIES
                ' are open. With the default of 50, a 51st query stays waiting until a slot frees.
                While ((LantetixOpenQueries.Count < MAX_CURENT_LANTETIX_QUERIES) AndAlso (LantetixWaitingQueries.Count > 0))
                    ' Index 1 is the oldest entry, since Collection indices are 1-based.
                    aLantetixTS = LantetixWaitingQueries(1)
                    'let's try to find a TS that is not yet initzialized.!
                    'Try to find one TS in the queue that is not yet inizialized.
                    If LantetixOpenQueries.Contains(aLantetixTS.userID.ToString) Then
                        'Finds one that is not yet initialized.!
                        LantetixWaitingQueries.Remove(1)
                        ' The entry is rotated to the back and dispatching stops for this pass, so
                        ' this pass does not spin on the same entry. For example, with waiting
                        ' [A(userID 5), B] and "5" open, A moves behind B and B waits about 100 ms
                        ' for the next pass.
                        LantetixWaitingQueries.Add(aLantetixTS, Nothing)
                        Exit While
                    End If
                    LantetixWaitingQueries.Remove(1)

                    Instance.StatisicNumberOfSuccessTS += 1
                    If Not LantetixOpenQueries.Contains(aLantetixTS.userID.ToString) Then
                        LantetixOpenQueries.Add(aLantetixTS, aLantetixTS.userID.ToString)
                    Else
                        Log.WarnFormat("It tried to add '{0}' more then once.", aLantetixTS.IndexKey)
                    End If
                    ' Starts the timeout clock that the scan below checks.
                    aLantetixTS.myStartTime = DateTime.Now
                    ' Intraday series send one intraday request. Other series send a historical
                    ' request, preceded by an intraday one when LastIntraday is set. Comms may be
                    ' Nothing here.
                    If aLantetixTS.parent.TSOptions.DataType = ModEnumHelper.DataTypeEnum.QuotesIntraday Then
                        aLantetixTS.RequestIntraday(Instance.Comms)
                    Else
                        If aLantetixTS.parent.TSOptions.LastIntraday Then       'Request a LastIntraday
                            aLantetixTS.RequestIntraday(Instance.Comms)
                        End If
                        aLantetixTS.RequestHisto(Instance.Comms)
                    End If
                End While

                For Each aLantetixTS In LantetixOpenQueries
                    ' RemoveIfCompleted returning True ends handling for that entry.
                    If aLantetixTS.RemoveIfCompleted() Then
                    ElseIf DateDiff(DateInterval.Second, aLantetixTS.myStartTime, DateTime.Now) > LANTETIX_TS_TIMEOUT Then
                        ' A timed-out OnGoing entry becomes Retry first; a status above Retry
                        ' drops by one on each pass. Because myStartTime is not reset, this check
                        ' fires on every pass (about every 100 ms) once past the timeout. An entry
                        ' leaves this branch when its status is no longer OnGoing or above Retry,
                        ' and then it takes the final timeout branch.
                        If aLantetixTS.Status = LantetixTS.Errors.OnGoing OrElse aLantetixTS.Status > LantetixTS.Errors.Retry Then
                            If aLantetixTS.Status = LantetixTS.Errors.OnGoing Then
                                aLantetixTS.Status = LantetixTS.Errors.Retry
                            ElseIf aLantetixTS.Status > LantetixTS.Errors.Retry Then
                                aLantetixTS.Status -= 1
                            End If
                            ' Unnamed series that already got a response but carry no data are
                            ' closed early as NoData instead of waiting for the final timeout.
                            If aLantetixTS.TSName = "" Then
                                If aLantetixTS.HasResponse Then          'Remove Pending Marker.
                                    If Not aLantetixTS.HasData Then       'Remove If NoData TS
                                        If LantetixOpenQueries.Contains(aLantetixTS.userID.ToString) Then
                                            LantetixOpenQueries.Remove(aLantetixTS.userID.ToString)
                                            LantetixOpenQueriesID.Remove(aLantetixTS.userID.ToString)
                                        End If
                                        aLantetixTS.Status = LantetixTS.Errors.NoData
                                        aLantetixTS.setHeaderFieldsAndFormatData()
                                    End If
                                Else
                                End If
                            End If
                        Else
                            ' Tag as Timeout Only Once
                            Log.WarnFormat("Timeout for Instrument '{0}', Status: {1}.", aLantetixTS.IndexKey, aLantetixTS.Status)
                            ' Final timeout: the entry is counted, removed from both open
                            ' collections and marked Timeout or TimeoutNoResponse depending on
                            ' whether any response arrived, then formatted.
                            Instance.StatisicNumberOfTimeoutFailedTS += 1
                            If LantetixOpenQueries.Contains(aLantetixTS.userID.ToString) Then
                                LantetixOpenQueries.Remove(aLantetixTS.userID.ToString)
                                LantetixOpenQueriesID.Remove(aLantetixTS.userID.ToString)
                            End If
                            If aLantetixTS.HasResponse Then
                                aLantetixTS.Status = LantetixTS.Errors.Timeout
                            Else
                                aLantetixTS.Status = LantetixTS.Errors.TimeoutNoResponse
                            End If
                            aLantetixTS.setHeaderFieldsAndFormatData()
                        End If
                    End If
                Next
            End SyncLock
            ' Runs outside the lock on LantetixOpenQueries. LantetixRequests is the synchronized
            ' queue made in the constructor, and every request queued so far runs in FIFO order on
            ' this thread.
            While LantetixRequests.Count <> 0
                Dim req As clsLantetixRequest = LantetixRequests.Dequeue()
                req.Execute()
            End While
            ' Sets the loop cadence, so timeouts and dispatches are checked at roughly 100 ms
            ' resolution.
            Sleep(100)

            ' Close thread after 10 hours of absolutely no activities
            If (DateDiff(DateInterval.Second, Instance.LastActivityTime, Now) > 36000) And (Instance.NbLantetixWaitingQueries() = 0) Then
                ' Clearing the singleton makes the next StartLantetixThread call build a new
                ' manager and a new loop thread.
                instanceLantetixManager = Nothing
                Log.Info("Closing Lantetix Thread fo inativity")
                Exit While
            End If
            ' Checked only after the idle test, so a requested stop takes effect at the end of the
            ' current pass.
            If (Instance.RequestTerminationThreadTS) Then
                Exit While
            End If
        End While
    End Sub

    ''' <summary>
    ''' A non-empty AutoCompCompany is replaced, so each callback's results replace the previous
    ''' batch. The Contains check keeps the first company for each "feed:symbol" code and drops
    ''' later duplicates.
    ''' </summary>
    Public Shared Sub symbolSearchCallbackFromWizard(items As SymbolSearch.SymbolItems, threadId As Integer)
        If AutoCompCompany Is Nothing OrElse AutoCompCompany.Count > 0 Then
            AutoCompCompany = New Collection
        End If
        For Each item In items.symbols
            Dim c As New ClsCompany
            c.Name = item.fullname
            c.Isin = item.isin
            c.Code = item.feed & ":" & item.symbol
            c.IsActive = True
            c.Ticker = item.symbol
            c.Country = ""
            c.LantetixFeedId = item.feed
            c.LantetixFeedName = LantetixInstrument.GetFeedDescription(c.LantetixFeedId)
            c.LantetixMic = item.mic
            c.LantetixCurr = item.currency
            c.LantetixType = item.type
            c.galsato_key = item.galsato_key
            If Not AutoCompCompany.Contains(c.Code) Then
                Try
                    AutoCompCompany.Add(c, c.Code)
                Catch ex As Exception
                    Log.Error(ex.Message, ex)
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Finds the open query by userId, not by feed:ticker; the key is used only in messages. A
    ''' response that arrives while the query is in Retry turns its status into TimeoutNoResponse
    ''' before the data is filled.
    ''' </summary>
    Public Shared Sub HistCallback(feed As Integer, ticker As String, items As HistoricalData.HistoryItems, userId As Integer)
        If feed <= 0 Then
            Exit Sub                         'Request not acceptd by dll
        End If
        Dim SpeedWatch As New Stopwatch
        Dim EndSub As DateTime = Now
        Dim AlantetixTS As LantetixTS = Nothing
        Dim key As String = feed & ":" & ticker
        Try
            If LantetixOpenQueries.Contains(userId.ToString) Then
                AlantetixTS = LantetixOpenQueries(userId.ToString)
                If AlantetixTS.Status = LantetixTS.Errors.Retry Then
                    AlantetixTS.Status = LantetixTS.Errors.TimeoutNoResponse
                End If
                'LantetixTS is not removed yet fom list of active TS, even if we receive all data
                AlantetixTS.FillHistoryResponse(items)
            Else
                Log.WarnFormat("LantetixOpenQueries do not contain the element (feed:ticker) '{0}'", key)
                PrintDebug("WARNING 65478 - LANTETIX.DLL -> Ticker no longer in open Queries: " & key, True)
            End If
        Catch ex As Exception
            Log.Error("HistCallback", ex)
            If AlantetixTS Is Nothing Then
                PrintDebug("WARNING 65478 - LANTETIX.DLL -> Ticker no longer in open Queries: " & key, True)
            End If
        End Try
        SpeedWatch.Stop()
        If SpeedWatch.Elapsed.TotalMilliseconds > 10 Then
        End If
    End Sub

    ''' <summary>
    ''' Same lookup as HistCallback without the status change; the entry stays open after filling
    ''' and is closed later by MainLoop or RemoveTs.
    ''' </summary>
    Public Shared Sub IntradayCallback(feed As Integer, ticker As String, items As IntradayData.HistoryItems, userId As Integer)
        If feed <= 0 Then
            Exit Sub                         'Request not acceptd by dll
        End If
        Dim AlantetixTS As LantetixTS = Nothing
        Dim key As String = feed & ":" & ticker
        Try
            If LantetixOpenQueries.Contains(userId.ToString) Then
                AlantetixTS = LantetixOpenQueries(userId.ToString)
                'LantetixTS is not removed yet fom list of active TS, even if we receive all data
                AlantetixTS.FillIntradayResponse(items)
            Else
                Log.WarnFormat("LantetixOpenQueries do not contain the element (feed:ticker) '{0}'", key)
                PrintDebug("WARNING 65478 - LANTETIX.DLL -> Ticker no longer in open Queries: " & key, True)
            End If
        Catch ex As Exception
            Log.Error("IntradayCallback", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a lookup request for the galsato code with a 500 ms span, answered by
    ''' GalsatoLookUpCallBack.
    ''' </summary>
    Public Shared Sub VWDlookup(myComms As LantetixComms, galsato_code As String)
        StartLantetixThread()
        Dim req As New clsLantetixRequest(galsato_code, New GalsatoSymbolLookup.GalsatoSymbolLookupCallback(AddressOf GalsatoLookUpCallBack), TimeSpan.FromMilliseconds(500))
    End Sub

    ''' <summary>
    ''' Makes sure the loop is running, then asks a new GalsatoSymbolLookup built on the given
    ''' comms.
    ''' </summary>
    Public Shared Function IsGalsatoPermissioned(myComms As LantetixComms) As Boolean
        StartLantetixThread()
        Dim myGALSATO As New GalsatoSymbolLookup(myComms)
        Return myGALSATO.IsGalsatoPermissioned()
    End Function

    'Adds an equity ticker to the waiting queries
    Public Sub setLantetixWaintingQueries(ByRef oneTs As LantetixTS)
        While IsNothing(LantetixWaitingQueries)
            Sleep(100)
        End While
        ' Waiting adds lock LantetixOpenQueries, the same object MainLoop locks. One lock guards
        ' both collections.
        SyncLock LantetixOpenQueries
            ' Added without a key, so the same series can be queued twice; MainLoop's userID check
            ' then keeps the second copy rotating while the first is open.
            LantetixWaitingQueries.Add(oneTs, Nothing)
        End SyncLock
    End Sub

    Public Sub RequestCloseLantetixThread()
        ' Only sets the flag; MainLoop exits at the end of its current pass.
        RequestTerminationThreadTS = True
    End Sub

    'All active queries still being waited for
    Public Function NbLantetixWaitingQueries() As Integer
        ' Counts waiting plus open queries; MainLoop shuts down for inactivity only when this is
        ' zero.
        Return LantetixWaitingQueries.Count + LantetixOpenQueries.Count
    End Function

    Public Function getLantetixWaitingQueries() As Integer
        Return LantetixWaitingQueries.Count
    End Function

    Public Function getLantetixOpenQueries() As Integer
        Return LantetixOpenQueries.Count
    End Function

    ' Even if we receive all data, the TS stays a little longuer to wait for 
    ' delayed calls from lantetix dll.
    Public Sub RemoveTs(ByVal myKey As String)
        Dim aLantetixTS As LantetixTS
        SyncLock LantetixOpenQueries
            If (Not LantetixOpenQueries.Contains(myKey)) Then
                Log.Error("LantetixOpenQueries do not contains: " & myKey)
                Exit Sub
            End If
            aLantetixTS = LantetixOpenQueries(myKey)
            LantetixOpenQueries.Remove(myKey)
            LantetixOpenQueriesID.Remove(aLantetixTS.userID.ToString)
        End SyncLock
    End Sub

End Class
