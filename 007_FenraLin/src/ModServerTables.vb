Imports Lantetix.Excel.Common.Business
Imports log4net
Imports MiriNia

''' <summary>
''' The server's reference tables: the market indexes (the web API's index list,
''' AdapterService.GetIndexList), the sector indexes and the indexes with constituents (tables of
''' the Analytics server, read through GetDataFromServer) and the currencies (the catalogue of
''' Lantetix.Excel.Common). A table is loaded once per session; one that fails to load is asked
''' for again the next time.
''' </summary>
Module ModServerTables

    Private ReadOnly Log As ILog = LogManager.GetLogger("ModServerTables")
    Private ReadOnly LockTables As New Object
    Private _MarketIndexes As List(Of IndexInfoListDto)
    Private _SectorIndexes As Collection
    Private _IndexesWithConsistituants As Collection

#Region "Indexes"

    ''' <summary>
    ''' IndexList gets one row per market index: its name in column 0 and its country code in
    ''' column 1. False when the list cannot be had.
    ''' </summary>
    Public Function ListIndexes(ByRef IndexList As Object) As Boolean
        Dim indexes As List(Of IndexInfoListDto) = MarketIndexes()
        If indexes.Count = 0 Then Return False
        Dim table(indexes.Count - 1, 1) As Object
        For i As Integer = 0 To indexes.Count - 1
            table(i, 0) = indexes(i).Name
            table(i, 1) = indexes(i).CountryCode
        Next
        IndexList = table
        Return True
    End Function

    ''' <summary>
    ''' The names of the market indexes, each also its key, so Contains(name) tells an index (the
    ''' keys of a Collection ignore case).
    ''' </summary>
    Public Function GetListMarketIndexes() As Collection
        Return NamesCollection(MarketIndexes().Select(Function(index) index.Name))
    End Function

    Public Function GetListSectorIndexes() As Collection
        Return ServerTable(UrlMagicGetAllSectorIndexes, _SectorIndexes)
    End Function

    ''' <summary>The names of the indexes whose constituents the server holds, keyed as above.</summary>
    Public Function GetListMarketIndexesWithConsistituants() As Collection
        Return ServerTable(UrlMagicGetAllIndexesWithComponents, _IndexesWithConsistituants)
    End Function

    Public Function IsValidMarketIndex(ByVal code As String) As Boolean
        Return Not String.IsNullOrWhiteSpace(code) AndAlso GetListMarketIndexes().Contains(Trim(code))
    End Function

    Public Function IsValidSectorIndex(ByVal code As String) As Boolean
        Return Not String.IsNullOrWhiteSpace(code) AndAlso GetListSectorIndexes().Contains(Trim(code))
    End Function

    Private Function MarketIndexes() As List(Of IndexInfoListDto)
        SyncLock LockTables
            If IsNothing(_MarketIndexes) OrElse _MarketIndexes.Count = 0 Then
                Try
                    _MarketIndexes = New AdapterService().GetIndexList()
                Catch ex As Exception
                    Log.Error("MarketIndexes", ex)
                    _MarketIndexes = Nothing
                    Return New List(Of IndexInfoListDto)
                End Try
            End If
            Return _MarketIndexes
        End SyncLock
    End Function

    ''' <summary>
    ''' The first column of a server table (RootUrl and urlExt), kept in cache. A failed query, or
    ''' one the server answers with -1, gives an empty collection and leaves the cache empty.
    ''' </summary>
    Private Function ServerTable(ByVal urlExt As String, ByRef cache As Collection) As Collection
        SyncLock LockTables
            If IsNothing(cache) Then
                Dim table As Array = getData(UserProfile.RootUrl & urlExt)
                If IsNothing(table) OrElse (IsNumeric(table(0, 0)) AndAlso table(0, 0) = -1) Then
                    Log.Warn("ServerTable " & urlExt & " : no table, or the server answered -1")
                    Return New Collection
                End If
                Dim names As New List(Of String)
                For row As Integer = 0 To UBound(table, 1)
                    names.Add(Trim(CStr(table(row, 0))))
                Next
                cache = NamesCollection(names)
            End If
            Return NamesCollection(cache.Cast(Of String)())
        End SyncLock
    End Function

    Private Function NamesCollection(ByVal names As IEnumerable(Of String)) As Collection
        Dim col As New Collection
        For Each name As String In names
            If Not String.IsNullOrEmpty(name) AndAlso Not col.Contains(name) Then col.Add(name, name)
        Next
        Return col
    End Function

#End Region

#Region "Currencies"

    ''' <summary>The currency catalogue by code, with the pseudo currencies REF (reporting) and LOC (listing).</summary>
    Public Function GetListCurrency() As Dictionary(Of String, CurrencyItem)
        Return CurrencyItem.GetCurrencyItemsDico(False)
    End Function

    ''' <summary>The codes of the real currencies (REF and LOC left out).</summary>
    Public Function GetListCurrencyCollection() As Collection
        Dim col As New Collection
        For Each cur As Currency In Currencies()
            col.Add(cur.code)
        Next
        Return col
    End Function

    Public Function IsValidCurrencyCode(ByVal code As String) As Boolean
        If String.IsNullOrWhiteSpace(code) Then Return False
        Return Currencies().Any(Function(cur) cur.code.Equals(Trim(code), StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>The catalogue's currencies that have a country: all but REF and LOC.</summary>
    Private Function Currencies() As IEnumerable(Of Currency)
        SyncLock LockTables
            If IsNothing(Currency.currencies) OrElse Currency.currencies.Count = 0 Then Currency.CreateListCurrency()
        End SyncLock
        Return Currency.currencies.Where(Function(cur) Not String.IsNullOrEmpty(cur.countryCode))
    End Function

    ''' <summary>A new collection of the same items, in alphabetical order.</summary>
    Public Function SortCollection(ByVal col As Collection) As Collection
        Dim sorted As New Collection
        For Each item As Object In col.Cast(Of Object)().OrderBy(Function(x) CStr(x), StringComparer.OrdinalIgnoreCase)
            sorted.Add(item)
        Next
        Return sorted
    End Function

#End Region

End Module
