Imports System.Threading
Imports System.Drawing
Imports System.Windows.Forms
Imports Newtonsoft.Json.Linq
Imports Lantetix.Excel.Common.Business
Imports Lantetix.Excel.Common.IDP
Imports Lantetix.Excel.Common.Model
Imports Lantetix.Excel.Common.Utils
Imports log4net
Imports System.Collections.Concurrent

Module ModCompany

#Region "UniverseObject"
    Private ReadOnly Log As ILog = LogManager.GetLogger("ModCompany")

    ''' <summary>
    ''' Cached details keyed by instrument code. It is Nothing until first used.
    ''' </summary>
    Public InstrumentDetailsList As Collection     ' This is the key to speed Interface when having multiple search in cell
    ''' <summary>
    ''' Successful GALSATO conversions keyed by the input GALSATO code.
    ''' </summary>
    Public GalsatoLookupDetails As Collection     ' This is the key to speed Interface when having multiple search in cell
    ''' <summary>
    ''' Replaced on every GALSATO lookup and filled by AdGalsatoLookupDetails while the caller polls it.
    ''' </summary>
    Public GalsatoLookupDetailsTemp As Collection     ' This is the key to speed Interface when having multiple search in cell
    ''' <summary>
    ''' A single shared callback is used, and whichever caller set it last gets every update.
    ''' </summary>
    Public UpdadeInstrumentDetailsListCallBack As UpdateRequestCallBack        ' This is used with Class Callback
    Public currentListView As ListView
    ' The following serieType parameters come from the structure "Collection" used in Jaltarel
    ' Here, SerieType_Undef is used when the categories is not default (market index, sector or currency)
    ' but only when the code is character string or not recognised (not included in Serie365)
    Public Const SerieType_Undef As Integer = -1    ' SERIES (CATEGORY)
    Public Const SerieType_Company As Integer = 1                      ' Jaltarel SERIESTYPE=1 ->list of companies (default category)
    Public Const SerieType_MarketIndex As Integer = 2                  ' Jaltarel SERIESTYPE=2 ->list of market indexes
    Public Const SerieType_SectorIndex As Integer = 3                  ' Jaltarel SERIESTYPE=3 ->list of sector indexes
    Public Const SerieType_Currency As Integer = 4                     ' Jaltarel SERIESTYPE=4 ->list of currencies
    Public Const SerieType_Lantetix As Integer = 5                      ' Jaltarel SERIESTYPE=5 ->list of instrument codes

    Public Sub UpdateRequestCaller()
        If IsNothing(UpdadeInstrumentDetailsListCallBack) Then
            Log.Debug("There is no callback")
        Else
            ' The callback runs on the calling thread.
            UpdadeInstrumentDetailsListCallBack.Invoke()
        End If
    End Sub
#End Region

#Region "########## SMART SEARCH DETAILS ##########"

    ''' <summary>
    ''' Queue of EfCodes waiting for the background search thread.
    ''' </summary>
    Private InfinEfCodeSearchList As Collection
    Private ReadOnly objLockEfSearch As New Object

    Public Sub SearchLantetixInstrument(codeSearch As String, CallBack As UpdateRequestCallBack)
        ' Every new search discards the whole details cache and replaces the shared callback.
        ' Results from earlier searches have to be fetched again.
        InstrumentDetailsList = New Collection
        UpdadeInstrumentDetailsListCallBack = CallBack

        If IDPUtils.IsGalsatoCode(codeSearch) AndAlso ClsManageLantetixTS.IsGalsatoPermissioned(ClsManageLantetixTS.Instance.Comms) Then
            Dim galsatoSearch As ClsCompany = Nothing
            galsatoSearch = convertGalsatoCodeToInstrumentCodeSync(codeSearch)
            If Not IsNothing(galsatoSearch) Then     ' This part of the code only convert GALSATO Code to InstrumentCode without extracting ID, Right Part
                Dim ins = New LantetixInstrument(galsatoSearch.Code)
                codeSearch = ins.GetIdTicker
            End If
        End If


        ClsManageLantetixTS.RequestInstrumentDetails(codeSearch, 0)
    End Sub

    ''' <summary>
    ''' Codes containing ':' are converted first; an empty conversion returns Nothing. Valid EfCodes
    ''' are searched synchronously or queued for the worker, and when queued this returns Nothing
    ''' until a later call finds them in the cache. ':' codes only send a request and return
    ''' Nothing. GALSATO codes block for up to about 2.5 s.
    ''' </summary>
    Public Function GetInstrumentDetails(instrumentCode As String, Optional Synchronous As Boolean = False, Optional CallBack As UpdateRequestCallBack = Nothing) As ClsCompany
        If IsNothing(InstrumentDetailsList) Then InstrumentDetailsList = New Collection
        '' Lantetix code management
        If instrumentCode.Contains(":") Then
            instrumentCode = LantetixInstrument.ConvertInstrument(instrumentCode)
            If instrumentCode = "" Then
                Return Nothing
            End If
        End If

        ' get from list
        SyncLock (InstrumentDetailsList)
            If InstrumentDetailsList.Contains(instrumentCode) Then
                Return DirectCast(InstrumentDetailsList.Item(instrumentCode), ClsCompany)
            End If
        End SyncLock

        If ModCommon.EfIsValidEfCode(instrumentCode) Then
            '' EfCode management
            If Synchronous Then
                ' Sync
                Dim tmpCompany As ClsCompany
                ' With firstResult, results are keyed by the search text, so at most one company
                ' comes back.
                Dim tmpListCompany As Collection = SearchJaltarelInstrument(instrumentCode, True)
                If Not IsNothing(tmpListCompany) AndAlso tmpListCompany.Count > 0 Then
                    tmpCompany = DirectCast(tmpListCompany.Item(1), ClsCompany)
                    AddIntrumentDetails(tmpCompany)
                    Return tmpCompany
                Else
                    Return Nothing
                End If
            Else
                ' ASync Load with thread
                SyncLock (objLockEfSearch)
                    If IsNothing(InfinEfCodeSearchList) Then
                        InfinEfCodeSearchList = New Collection
                        Dim newThread As New Thread(AddressOf threadSearchForEfCode)
                        newThread.Start()
                    End If
                    ' Entries are added without a key, so the same code can be queued twice. The
                    ' second result is then dropped by AddIntrumentDetails, which keeps the first
                    ' entry per code.
                    InfinEfCodeSearchList.Add(instrumentCode)
                End SyncLock
            End If
        ElseIf instrumentCode.Contains(":") Then
            '' LantetixCode Management
            Try
                If IsNothing(CallBack) = False Then
                    UpdadeInstrumentDetailsListCallBack = CallBack
                End If
                ClsManageLantetixTS.RequestInstrumentDetails(instrumentCode, 2)
            Catch ex As Exception
                Log.Error("GetInstrumentDetails", ex)
            End Try

        ElseIf IDPUtils.IsGalsatoCode(instrumentCode) Then
            Try
                If IsNothing(CallBack) = False Then
                    UpdadeInstrumentDetailsListCallBack = CallBack
                End If
                Return convertGalsatoCodeToInstrumentCodeSync(instrumentCode)
            Catch ex As Exception
                Log.Error("GetInstrumentDetails", ex)
            End Try
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' This does nothing until the cache exists, which is after GetInstrumentDetails or
    ''' SearchLantetixInstrument has run. The first entry for a code wins and later details for it
    ''' are ignored.
    ''' </summary>
    Public Sub AddIntrumentDetails(ByRef myComp As ClsCompany)
        If IsNothing(InstrumentDetailsList) Then
            Log.InfoFormat("It was not possible to add the company '{0}' because InstrumentDetailsList is NULL", myComp.Code)
            Return
        End If
        SyncLock (InstrumentDetailsList)
            If Not InstrumentDetailsList.Contains(myComp.Code) Then
                InstrumentDetailsList.Add(myComp, myComp.Code)
            End If
        End SyncLock
    End Sub

    Public Sub RefreshList(myComp As ClsCompany)
        Program.SetThreadName("SearchForEfCode_" & RandonT.Next)  ' Setting thread name
        Try
            If IsNothing(currentListView) Then Exit Sub
            If IsNothing(myComp) Then Exit Sub

            Dim efCode As String = myComp.Code

            ' A blank name triggers a fresh lookup. For asynchronous paths this returns Nothing,
            ' and the refresh stops.
            If String.IsNullOrWhiteSpace(myComp.Name) Then
                myComp = GetInstrumentDetails(efCode)
            End If


            ' The list view is only touched on its own thread.
            currentListView.Invoke(New MethodInvoker(
                Sub()
                    ' The item is found by its full key before the code is shortened for display. An
                    ' unknown key gives Nothing.
                    Dim myListViewItem As ListViewItem = currentListView.Items(efCode)
                    If IsNothing(myListViewItem) Or IsNothing(myComp) Then Exit Sub

                    If efCode.Contains(":") Then efCode = LantetixInstrument.GetCodeTicker(efCode)
                    myListViewItem.SubItems(0).Text = "[" & efCode & "]  " & myComp.Name
                    myListViewItem.ImageKey = GetFlagImage(myComp.Country)

                    Dim subItemText As String = GetInstrumentLabel(GetIntrumentType(efCode))

                    ' A count of 1 means only the main text exists, so the type column is added. Otherwise
                    ' it is overwritten.
                    If myListViewItem.SubItems.Count = 1 Then
                        myListViewItem.SubItems.AddRange(New String() {subItemText})
                    Else
                        myListViewItem.SubItems(1).Text = subItemText
                    End If

                    If Not myComp.IsActive Then
                        myListViewItem.ForeColor = Color.Gray
                    End If
                End Sub))

        Catch ex As Exception
            Log.Error("RefreshList", ex)
        End Try
    End Sub

    ' This is use in Configuration Window
    Private objLockDetail As New Object
    Public Sub RefreshListCallBack()
        ' The list view is only touched on its own thread.
        If currentListView IsNot Nothing AndAlso currentListView.InvokeRequired Then currentListView.BeginInvoke(New MethodInvoker(AddressOf RefreshListCallBack)) : Return
        Program.SetThreadName("RefreshList_CallBack" & RandonT.Next)  ' Setting thread name
        If IsNothing(currentListView) Then Exit Sub
        ' objLockDetail keeps two callbacks from updating the list at the same time.
        SyncLock (objLockDetail)
            Try
                Dim myComp As ClsCompany
                For Each listItem As ListViewItem In currentListView.Items
                    Dim efCode As String = listItem.Text

                    Dim myCode As String = efCode
                    ' For ':' codes the cache key is the ID ticker, while the display uses the
                    ' code ticker. An empty ID cannot be looked up, so the item is skipped.
                    If myCode.Contains(":") Then
                        Dim ins = New LantetixInstrument(myCode)
                        efCode = ins.GetCodeTicker
                        myCode = ins.GetIdTicker
                        If myCode = "" Then Continue For
                    End If

                    SyncLock (InstrumentDetailsList)
                        If InstrumentDetailsList.Contains(myCode) Then
                            myComp = DirectCast(InstrumentDetailsList.Item(myCode), ClsCompany)
                        Else
                            Continue For    ' next
                        End If
                    End SyncLock

                    ' List Item generation
                    If IsNothing(myComp) Then Continue For

                    listItem.SubItems(0).Text = "[" & efCode & "]  " & myComp.Name
                    listItem.ImageKey = GetFlagImage(myComp.Country)

                    Dim subItemText As String = GetInstrumentLabel(GetIntrumentType(myCode))

                    If listItem.SubItems.Count = 1 Then
                        listItem.SubItems.AddRange(New String() {subItemText})
                    Else
                        listItem.SubItems(1).Text = subItemText
                    End If

                    If Not myComp.IsActive Then
                        listItem.ForeColor = Color.Gray
                    End If
                Next
            Catch ex As Exception
                Log.Error("RefreshList", ex)
            End Try
        End SyncLock
    End Sub

    ' This is use in 'SearchInstrument.vb' using when launching excel
    Public Sub threadSearchForEfCode()
        Program.SetThreadName("SearchForEfCode_" & RandonT.Next)  ' Setting thread name
        ' The short delay lets callers queue several codes before the first search starts.
        ModInit.Sleep(100)   ' Wait 0.1 seconds
        Dim EfCode As String
        Dim tmpListCompany As Collection
        Dim tmpCompany As ClsCompany
        'add from jaltarel
        While True
            ' The head entry stays in the queue while it is being searched and is removed only
            ' afterwards. The search itself runs without holding the lock, because it is a network
            ' call.
            If InfinEfCodeSearchList.Count = 0 Then
                SyncLock (objLockEfSearch)
                    ' Clearing the queue under the queue lock is what signals GetInstrumentDetails to
                    ' start a fresh worker next time.
                    If InfinEfCodeSearchList.Count = 0 Then
                        InfinEfCodeSearchList = Nothing
                        Exit While
                    End If
                End SyncLock
            Else
                SyncLock (objLockEfSearch)
                    EfCode = CStr(InfinEfCodeSearchList(1))
                End SyncLock
                tmpListCompany = SearchJaltarelInstrument(EfCode, True)
                If Not IsNothing(tmpListCompany) Then
                    If tmpListCompany.Count > 0 Then
                        tmpCompany = DirectCast(tmpListCompany.Item(1), ClsCompany)
                        AddIntrumentDetails(tmpCompany)
                    End If
                End If
                SyncLock (objLockEfSearch)
                    InfinEfCodeSearchList.Remove(1)
                End SyncLock

            End If
        End While
    End Sub
#End Region

#Region "Search universe"

    ''' <summary>
    ''' Return details of the instrument
    ''' </summary>
    ''' <param name="EfCode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CompanyGetDetails(EfCode As String) As String
        ' Without the synchronous flag, an EfCode that is not yet cached returns "" on the first
        ' call while its lookup is queued.
        Dim myCompany As ClsCompany = GetInstrumentDetails(EfCode)
        Dim myReturn As String = ""
        If IsNothing(myCompany) Then Return myReturn     ' EfCode Invalid

        Dim message3 As String = IDPUtils.GetLantetixTypeName(myCompany.LantetixType)
        ' An empty type name is reported as asset type "Company".
        If String.IsNullOrEmpty(message3) Then
            ' Save ISIN code and Ticker
            myReturn = "Type         : " & If(myCompany.Code.Contains(":"), "InstrumentCode", "CompanyCode") & vbNewLine &
                       "Code        : " & myCompany.Code & vbNewLine &
                       "Name       : " & myCompany.Name & vbNewLine &
                       "ISIN         : " & myCompany.Isin & vbNewLine &
                       "Ticker      : " & myCompany.Ticker & vbNewLine &
                       "Asset type : Company"
        Else
            ' Save ISIN code and Ticker
            myReturn = "Type         : " & If(myCompany.Code.Contains(":"), "InstrumentCode", "CompanyCode") & vbNewLine &
                      "Code        : " & myCompany.Code & vbNewLine &
                      "Name       : " & myCompany.Name & vbNewLine &
                      "ISIN         : " & myCompany.Isin & vbNewLine &
                      "Ticker      : " & myCompany.Ticker & vbNewLine &
                      "Asset type : " & message3
        End If

        If myCompany.Country <> "" Then
            myReturn &= vbNewLine & "Country  : " & myCompany.Country
        End If

        ' Save searched code if different from current code (tagged entry)
        If (myCompany.SearchEntry <> myCompany.Code) AndAlso (myCompany.SearchEntry <> "") Then
            myReturn &= vbNewLine & "Old Code : " & myCompany.SearchEntry
        End If

        If myCompany.bloomberg_ticker <> "" Then
            myReturn &= vbNewLine & "Bloomberg Code : " & myCompany.bloomberg_ticker
        End If
        If myCompany.LantetixCurr <> "" Then
            myReturn &= vbNewLine & "Currency : " & myCompany.LantetixCurr
        End If
        If myCompany.LantetixMic <> "" Then
            myReturn &= vbNewLine & "MIC : " & myCompany.LantetixMic
        End If

        Return myReturn
    End Function

    Public Function SearchJaltarelInstrumentOld(search As String, Optional firstResult As Boolean = False) As Collection
        Try
            Dim tmpCompanyList As New Collection

            Dim JSonReturn As String
            If ModInit.UserProfile.ConnectionMode = 4 Then
                JSonReturn = ModCookieWebClientOld.WebGetJson(search)
            Else
                JSonReturn = GetJsonautocomplete(search)
            End If
            If String.IsNullOrWhiteSpace(JSonReturn) Then
                Return Nothing
            End If

            Dim arr As JArray
            Try
                arr = JArray.Parse(JSonReturn)
            Catch ex As Exception
                Log.Error("SearchJaltarelInstrument", ex)
                ' A parse failure gives an empty collection, while an empty response gives
                ' Nothing.
                Return tmpCompanyList
            End Try
            For Each entry As JObject In arr
                Dim tmpCompany As New ClsCompany
                Dim obj As JObject = JObject.Parse(entry.ToString)
                tmpCompany.Name = CStr(obj.GetValue("name"))
                ' Every "@" in a name is shown as "a".
                tmpCompany.Name = tmpCompany.Name.Replace("@", "a")
                tmpCompany.Code = CStr(obj.GetValue("efcode"))
                tmpCompany.Active = CStr(obj.GetValue("active"))
                tmpCompany.Country = CStr(obj.GetValue("country"))
                tmpCompany.Isin = CStr(obj.GetValue("isin"))
                tmpCompany.Ticker = CStr(obj.GetValue("ticker"))
                tmpCompany.SearchEntry = search

                If firstResult Then
                    If Not tmpCompanyList.Contains(tmpCompany.SearchEntry) Then
                        tmpCompanyList.Add(tmpCompany, tmpCompany.SearchEntry)
                    End If
                Else
                    ' Results are keyed by code, so a repeated code in the response throws. The
                    ' outer handler then returns Nothing for the whole search.
                    tmpCompanyList.Add(tmpCompany, tmpCompany.Code)
                End If
            Next
            Return tmpCompanyList
        Catch ex As Exception
            Log.Error("SearchJaltarelInstrument", ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing on a missing response or any exception, and an empty collection when there
    ''' are no results. Only the first ISIN is kept.
    ''' </summary>
    Public Function SearchJaltarelInstrument(search As String, Optional firstResult As Boolean = False, Optional excludeInactive As Boolean = True) As Collection
        Try
            Dim tmpCompanyList As New Collection

            Dim adapter As New AdapterService
            Dim response = adapter.searchCompany(search, Nothing, excludeInactive)
            If IsNothing(response) OrElse IsNothing(response.data) OrElse IsNothing(response.data.results) Then
                Return Nothing
            End If

            For Each entry In response.data.results

                Dim tmpCompany As New ClsCompany


                tmpCompany.Name = entry.name
                If Not IsNothing(tmpCompany.Name) Then tmpCompany.Name = tmpCompany.Name.Replace("@", "a")
                tmpCompany.Code = entry.id
                tmpCompany.Country = entry.country_code
                If Not IsNothing(entry.isin) AndAlso entry.isin.Any Then
                    tmpCompany.Isin = entry.isin(0)
                Else
                    tmpCompany.Isin = String.Empty
                End If
                tmpCompany.Ticker = entry.ticker

                tmpCompany.SearchEntry = search

                If firstResult Then
                    If Not tmpCompanyList.Contains(tmpCompany.SearchEntry) Then
                        tmpCompanyList.Add(tmpCompany, tmpCompany.SearchEntry)
                    End If
                Else
                    tmpCompanyList.Add(tmpCompany, tmpCompany.Code)
                End If
            Next
            Return tmpCompanyList
        Catch ex As Exception
            Log.Error("SearchJaltarelInstrument", ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Return the first Lantetix code
    ''' </summary>
    ''' <param name="search"></param>
    ''' <returns></returns>
    Public Function GetFirstLantetixCode(search As String) As String
        Try

            Dim adapter As New AdapterService
            ' Asks for a single result and returns its first Lantetix code, or Nothing.
            Dim response = adapter.searchCompany(search, 1)
            If IsNothing(response) OrElse IsNothing(response.data) OrElse IsNothing(response.data.results) OrElse response.data.results.Count = 0 Then
                Return Nothing
            End If

            Dim entry = response.data.results(0)

            If Not IsNothing(entry.lantetix_code) AndAlso entry.lantetix_code.Any Then
                Return entry.lantetix_code(0)
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Log.Error("GetFirstLantetixCode", ex)
            Return Nothing
        End Try
    End Function


    Public Function GetJsonautocomplete(search As String) As String
        Dim url = ModInit.UserProfile.RootUrl & "autocomplete?keyname=" & System.Uri.EscapeDataString(search)
        Dim uri As New Uri(url)
        Dim req As Net.WebRequest = Net.WebRequest.Create(uri)
        ' The timeout is in milliseconds, 5 s. Exceptions from the request reach the caller.
        req.Timeout = 5000
        Using rep As Net.WebResponse = req.GetResponse
            Dim FromCacheTimes As Integer = 0
            If rep.IsFromCache Then
                FromCacheTimes += 1
            End If
            Using streamRep As IO.Stream = rep.GetResponseStream, srRep As New IO.StreamReader(streamRep)

                Dim jsonReturn As String = srRep.ReadToEnd().ToString

                Return jsonReturn
            End Using
        End Using
    End Function


#End Region


#Region "Detail UniverseSelection management"
    ''' <summary>
    ''' This function add the instrumentCode to the Listview object UniversSelection
    ''' </summary>
    ''' <param name="UniversSelection">Listview will be a listview object</param>
    ''' <param name="instrumentCode">instrumentCode</param>
    ''' <param name="instrumentType">Optional Type that you want</param>
    ''' <param name="instrumentCodeAction"></param>
    ''' <returns>The type which has been sent back by the Smart service</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function AddIntrumentToSelection(UniversSelection As ListView, instrumentCode As String, Optional instrumentType As Integer = 0, Optional instrumentCodeAction As Boolean? = Nothing) As Integer
        Dim myComp As ClsCompany = Nothing
        Dim mListItem As ListViewItem = Nothing

        ' A type of 0 means "detect from the code". The detected or updated type is what the
        ' function returns.
        If instrumentType = 0 Then
            instrumentType = GetIntrumentType(instrumentCode)
        End If

        ' Try to get ListViewItem if present
        If UniversSelection.Items.ContainsKey(instrumentCode) Then
            mListItem = UniversSelection.Items(instrumentCode)
        Else
            'Verification if the instrument are known
            If Not instrumentCode.Contains(":") AndAlso (Not ModCommon.EfIsValidEfCode(instrumentCode)) AndAlso instrumentType <= SerieType_Company Then
                'Else search the company informations 
                updateUniversSelection(UniversSelection, instrumentCode, myComp, instrumentType)
            ElseIf instrumentCode.Contains(":") AndAlso IsNothing(instrumentCodeAction) Then
                ' Get the ID because instrumentcode is equals to ID Ticker
                If updateUniversSelection(UniversSelection, instrumentCode, myComp, instrumentType) > 0 Then
                    ' Add main code lantetix
                    mListItem = UniversSelection.Items.Add(instrumentCode, instrumentCode, instrumentType)
                End If
            ElseIf Not ModCommon.EfIsValidEfCode(instrumentCode) AndAlso instrumentType = SerieType_Company Then
            Else
                ' The third argument of this overload is the image index, set to the type. The
                ' ImageKey set next takes its place.
                mListItem = UniversSelection.Items.Add(instrumentCode, instrumentCode, instrumentType)
                mListItem.ImageKey = GetFlagImage(Nothing)    ' Country is empty
            End If
        End If

        If IsNothing(mListItem) Then
            If UniversSelection.Items.ContainsKey(instrumentCode) Then
                mListItem = UniversSelection.Items(instrumentCode)
            Else
                mListItem = UniversSelection.Items.Add(instrumentCode, instrumentCode, "")
            End If
        End If

        If IsNothing(mListItem) = False AndAlso mListItem.SubItems.Count = 1 Then
            mListItem.SubItems.AddRange(New String() {GetInstrumentLabel(instrumentType)})     ' Sector
        End If


        ' Only companies and instrument codes fetch details. The fetch is asynchronous, so myComp
        ' is usually Nothing on the first add, and RefreshListCallBack fills the item in later.
        If (instrumentType = 1 OrElse instrumentType = 5) Then
            myComp = GetInstrumentDetails(instrumentCode, False, AddressOf RefreshListCallBack)
        End If


        If IsNothing(myComp) = False Then
            mListItem.SubItems(0).Text = "[" & instrumentCode & "]  " & myComp.Name
            mListItem.ImageKey = GetFlagImage(myComp.Country)
            If Not myComp.IsActive Then
                mListItem.ForeColor = Color.Gray
            End If
        Else
            ' Data has not been fetched yet
            If (IDPUtils.IsGalsatoCode(instrumentCode)) Then
                mListItem.SubItems(0).Text = "[" & instrumentCode & "]  No match found"
                mListItem.ImageKey = GetFlagImage(Nothing)    ' Country is empty
                mListItem.ForeColor = Color.Gray
            End If
        End If

        ' The warning colour is applied last, so it overrides gray for inactive instruments. It is
        ' not applied to instrument codes.
        If instrumentCodeAction.GetValueOrDefault(False) AndAlso instrumentType <> SerieType_Lantetix Then
            mListItem.ForeColor = Mod_Constants.WarningColor
        End If

        Return instrumentType
    End Function


    ''' <summary>
    ''' This private function was created because inside the function AddIntrumentToSelection
    ''' there is a simular code in 2 parts. This function group these code.
    ''' </summary>
    ''' <param name="UniversSelection"></param>
    ''' <param name="instrumentCode"></param>
    ''' <param name="myComp"></param>
    ''' <param name="intrumentType"></param>
    ''' <returns>The instrument type, 0 if the search failed</returns>
    ''' <remarks></remarks>
    Private Function updateUniversSelection(ByRef UniversSelection As ListView, ByRef instrumentCode As String, ByVal myComp As ClsCompany, ByRef intrumentType As Integer) As Integer
        Dim tmpListCompany As Collection = SearchJaltarelInstrument(instrumentCode)
        If IsNothing(tmpListCompany) Then
            UniversSelection.Items.Add(instrumentCode, "[" & instrumentCode & "]  INVALID CODE !", 0)
            Return 0
        Else
            ' Exactly one match turns the entry into a company and replaces the typed text with
            ' that company's code. For example, a name search returning one hit becomes its
            ' efcode.
            If tmpListCompany.Count = 1 Then
                myComp = DirectCast(tmpListCompany.Item(1), ClsCompany)

                intrumentType = SerieType_Company
                instrumentCode = myComp.Code
                Return intrumentType
            ElseIf tmpListCompany.Count > 1 AndAlso intrumentType = -1 Then
                UniversSelection.Items.Add(instrumentCode, "[" & instrumentCode & "]  NO EXACT MATCH !", 0)
                Return intrumentType
            ElseIf intrumentType = SerieType_Company Then
                UniversSelection.Items.Add(instrumentCode, "[" & instrumentCode & "]  INVALID CODE !", 0)
                Return intrumentType
            End If
        End If

    End Function

    Public Function GetInstrumentLabel(serieType As Integer) As String
        Select Case serieType
            ' This trick to display the good type of instruments on the listview
            ' On V4, we decide to show the 3 cols
            Case SerieType_Company
                Return "Company"
            Case SerieType_MarketIndex
                Return "Index"
            Case SerieType_SectorIndex
                Return "Sector"
            Case SerieType_Currency
                Return "Currency"
            Case SerieType_Lantetix
                Return "InstrumentCode"
            Case Else
                Return "Unknown"
        End Select
    End Function

    ''' <summary>
    ''' Get type of instrument from its code
    ''' </summary>
    ''' <param name="myCode"></param>
    ''' <returns> -1 if no code has been found
    '''           1 Is for list of companies
    '''           2 Is for indexes
    '''           3 Is for SummaryTypeSector
    '''           4 Is for SummaryTypeCurrency
    '''           5 Is for SummaryTypeLantetixCode because these codes may change
    '''           </returns>
    Public Function GetIntrumentType(myCode As String) As Integer
        ' Save in shortName values
        If ModCommon.EfIsValidEfCode(myCode) Then
            ' Test if we can avoid to retreive it from internet.
            Return SerieType_Company
        End If

        ' These checks run in order and the first match wins. A code matching several patterns
        ' gets the earlier type, and both Lantetix and GALSATO codes map to SerieType_Lantetix.
        If IsValidCurrencyCode(myCode) Then
            Return SerieType_Currency
        ElseIf IsValidMarketIndex(myCode) Then
            Return SerieType_MarketIndex
        ElseIf IsValidSectorIndex(myCode) Then
            Return SerieType_SectorIndex
        ElseIf IDPUtils.IsLantetixCode(myCode) Then
            Return SerieType_Lantetix
        ElseIf IDPUtils.IsGalsatoCode(myCode) Then
            Return SerieType_Lantetix

        End If
        Return SerieType_Undef
    End Function

    'Sub for refreshing universe of listviews if event or initialization
    'Key of Dictionary Component only contain the efcode and its fetched
    Public Sub RefreshUniverse(comp As ClsCompany)
        '' Potential dead lock on locks on currentList's main elements
        Dim newthread As New Thread(Sub() RefreshList(comp))
        ' Each call starts its own thread, so there is no ordering between refreshes.
        newthread.Start()
    End Sub

    Public Sub AddCompanyToSelection(UniversSelection As ListView, myComp As ClsCompany, Optional instrumentCodeAction As Boolean = False)
        If IsNothing(myComp) Then
            Return
        End If

        ' buisness logic
        ' ADD and REPLACE "WARNING" COLOR
        If UniversSelection.Items.ContainsKey(myComp.Code) Then
            ' Do not add
            Return
        End If

        Dim s As String = "[" & myComp.Code & "]   " & myComp.Name

        Dim myListItem As ListViewItem = UniversSelection.Items.Add(myComp.Code, s, 0)

        myListItem.SubItems.AddRange(New String() {"Company"})     'Adds the type to the listview
        myListItem.ImageKey = GetFlagImage(myComp.Country)

        ' The warning colour takes precedence over gray for inactive companies.
        If instrumentCodeAction Then
            myListItem.ForeColor = Mod_Constants.WarningColor
        ElseIf Not myComp.IsActive Then
            myListItem.ForeColor = Color.Gray
        End If

    End Sub


    ''' <summary>
    ''' Return the name of the flag image or empty string if country is null
    ''' </summary>
    ''' <param name="country"></param>
    ''' <returns></returns>
    Public Function GetFlagImage(country As String) As String
        ' For example, "FR" gives "drap_FR.png". An empty or Nothing country, as passed when the
        ' country is unknown, gives "MyIcon".
        If country.IsNotEmpty Then
            Return "drap_" & country & ".png"
        Else
            Return "MyIcon"
        End If
    End Function
#End Region

#Region "GALSATO tmp"

    Public Function convertGalsatoCodeToInstrumentCodeSync(inputCode As String) As ClsCompany

        ' Without GALSATO permission nothing is looked up or cached.
        If ClsManageLantetixTS.IsGalsatoPermissioned(ClsManageLantetixTS.Instance.Comms) = False Then
            Return Nothing
        End If

        If IsNothing(GalsatoLookupDetails) Then
            GalsatoLookupDetails = New Collection
        End If
        ' VB Collection keys are case-insensitive, so "abc" and "ABC" share one cache entry. The
        ' request itself is always sent upper-cased.
        If GalsatoLookupDetails.Contains(inputCode) Then
            Return DirectCast(GalsatoLookupDetails(inputCode), ClsCompany)
        End If
        Dim TimeOut As Integer = 0
        Dim myCompany As ClsCompany = Nothing

        ' empty collection
        GalsatoLookupDetailsTemp = New Collection

        ClsManageLantetixTS.VWDlookup(ClsManageLantetixTS.Instance.Comms, inputCode.ToUpper)
        Do While (GalsatoLookupDetailsTemp.Count = 0)
            ' This check allows 51 polls of 10 ms, about 0.5 s. After that the blocking fallback
            ' below can wait roughly another 2 s.
            If TimeOut > 50 Then Exit Do       ' Timeout 0.5 seconde 2014-11-20
            ModInit.Sleep(10)
            TimeOut += 1
        Loop

        ' Avoid extra loops in case of not found
        If GalsatoLookupDetailsTemp.Count <> 0 Then myCompany = DirectCast(GalsatoLookupDetailsTemp.Item(1), ClsCompany)
        ' A ".TICKER" look-up is answered by the ticker, a key look-up by the key.
        If myCompany IsNot Nothing AndAlso If(inputCode.StartsWith("."), "." & myCompany.Ticker, myCompany.galsato_key).EqualsIgnoreCase(inputCode) Then
            ' Add and return value
            GalsatoLookupDetails.Add(myCompany, inputCode)
            Return myCompany
        Else
            'This call is blocking
            myCompany = SearchForWwdKey(inputCode)

            If Not IsNothing(myCompany) Then
                GalsatoLookupDetails.Add(myCompany, inputCode)
            End If

            Return myCompany
        End If
    End Function

    Public Sub AdGalsatoLookupDetails(ByRef myComp As ClsCompany)
        ' Arrivals before the first lookup are ignored. Duplicates by code are dropped.
        If IsNothing(GalsatoLookupDetailsTemp) Then
            Log.InfoFormat("It was not possible to add the company '{0}' because GalsatoLookupDetails is NULL", myComp.Code)
            Return
        End If
        SyncLock (GalsatoLookupDetailsTemp)
            If Not GalsatoLookupDetailsTemp.Contains(myComp.Code) Then
                GalsatoLookupDetailsTemp.Add(myComp, myComp.Code)
            End If
        End SyncLock
    End Sub

    Public Function convertGalsatoCodeToInstrumentCodeS(inputCode As String) As String
        Dim myReturn As ClsCompany = convertGalsatoCodeToInstrumentCodeSync(inputCode)
        If myReturn Is Nothing Then
            Return Nothing
        Else
            Return myReturn.Code
        End If
    End Function

    Private Function SearchForWwdKey(inputCode As String) As ClsCompany
        Dim TimeOut As Integer = 0
        Dim myComp As ClsCompany

        Dim tmplantetixRequest As New clsLantetixRequest(inputCode, AddressOf ClsManageLantetixTS.GalsatoLookUpCallBack2, TimeSpan.FromSeconds(2), 10, -1)

        Do While (GalsatoLookupDetailsTemp.Count = 0)
            ' This check allows 201 polls of 10 ms, about 2 s, before the matching pass runs over
            ' whatever has arrived.
            If TimeOut > 200 Then '' Timeout 
                Exit Do
            End If
            ModInit.Sleep(10)
            TimeOut += 1
        Loop

        For Each myComp In GalsatoLookupDetailsTemp
            ' Here only an entry whose galsato_key matches the input, ignoring case, is accepted.
            ' Other arrivals are skipped.
            If myComp.galsato_key.EqualsIgnoreCase(inputCode) Then
                Return myComp
            End If
        Next

        Return Nothing

    End Function


#End Region


    ''' <summary>
    ''' The callback takes no arguments, so handlers read the shared caches themselves.
    ''' </summary>
    Public Delegate Sub UpdateRequestCallBack()

End Module
