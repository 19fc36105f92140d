' Lists, downloads, uploads, updates and deletes portfolios on the Lantetix portfolio service over
' HTTP, using one shared HttpClient. Each request method first calls ServerService, re-adds the
' JSON Accept header, sets Basic authentication from the stored credentials, and then blocks on
' the async call through .Result. The download path runs LaunchDownloadPortfolioThread, then
' DownloadPortfolioEndProcess on its own thread, then Get1Portfolio for the raw JObject, then
' GetDetailPortfolio to lay it out as a grid, then ModPeerGroup.OutputWritePG2. Upload, update and
' delete hand back the raw HttpResponseMessage, and GetResponseMessageAsync can read its body.
' Errors are logged and turned into Nothing instead of being rethrown.
Imports System.Net.Http
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Threading
Imports Lantetix
Imports FenraLin.ModPeerGroup
Imports Lantetix.Excel.Common.IDP
Imports Lantetix.Excel.Common.Business

''' <summary>
''' gets your portfolio from the lantetix website
''' </summary>
Public Class ClsLantetixPortfolios
    ''' <summary>
    ''' Listing, upload and update use this root; the single-portfolio get and the delete append
    ''' "?list=" and the name. It is the user profile's portfolio address (PORTFOLIO URL of EfConfig.dat).
    ''' </summary>
    Shared ReadOnly Property rootPortfolios As String
        Get
            ' The profile value is read again on every access, so a changed portfolio address
            ' applies from the next request onward.
            Return UserProfile.PortfolioUrl
        End Get
    End Property

    ''' <summary>
    ''' Every method logs its failures here, with its own name as the message.
    ''' </summary>
    Private Shared ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger("ClsLantetixPortfolios")

    ''' <summary>
    ''' Basic service of this class with timeout and connexionlimit
    ''' </summary>
    Public Shared _Client As Net.Http.HttpClient = Nothing
    ''' <summary>
    ''' The header and authorization state set here and by the callers lives on the shared client,
    ''' so every later request on any thread sees it.
    ''' </summary>
    Public Shared Sub ServerService()
        ' The client is created only on first use and then reused, so the 15-second timeout set at
        ' creation covers every later request.
        If IsNothing(_Client) Then
            _Client = New HttpClient
            _Client.Timeout = TimeSpan.FromSeconds(15)
        End If
        ' This process-wide default is set again on every call.
        Net.ServicePointManager.DefaultConnectionLimit = 20
        ' Each request adds its Accept value to the shared client, so the previous one goes first.
        _Client.DefaultRequestHeaders.Accept.Clear()
    End Sub

    ''' <summary>
    ''' Builds the basic authentication header from the stored login and password
    ''' </summary>
    Public Shared Function GetAuthentificationHeader() As Headers.AuthenticationHeaderValue
        Dim login As String = Nothing
        login = RegEfFull.GetLantetixValue("lantetixLogin")
        Dim encryptedPwd As String = RegEfFull.GetLantetixValue("lantetixPwd")
        Dim pwd As String = Crypto.Decrypt(encryptedPwd)
        ' Login and password are joined by a colon and ASCII-encoded, so any non-ASCII character
        ' becomes "?". For example, "ab" and "cd" give "ab:cd", which is sent as "YWI6Y2Q=".
        Dim credentials As Object = Encoding.ASCII.GetBytes(login & ":" & pwd)
        Return New Headers.AuthenticationHeaderValue("Basic", Convert.ToBase64String(CType(credentials, Byte())))
    End Function

    ''' <summary>
    '''  Used to list portfolios that already exist on lantetix
    ''' </summary>
    ''' <returns> listed portfolios in lantetix object format а. if not, Nothing </returns>
    Public Shared Function GetPortfolios() As System.Array
        Try
            ServerService()
            _Client.DefaultRequestHeaders.Accept.Add(New Headers.MediaTypeWithQualityHeaderValue("application/json"))
            ' Credentials are read and decrypted again on every request, so changed stored values
            ' take effect without restarting.
            _Client.DefaultRequestHeaders.Authorization = GetAuthentificationHeader()
            ' GetStringAsync throws on a non-success status, and .Result blocks the caller and
            ' wraps any failure. Both cases end in the Catch below with Nothing.
            Dim listPortfolios = _Client.GetStringAsync(rootPortfolios).Result
            Dim jsonParam As Newtonsoft.Json.Linq.JObject = New JObject

            Dim jsonListPortfolios = Newtonsoft.Json.Linq.JObject.Parse(listPortfolios)

            Dim indice As Integer = 0
            ' If the response has no "md_list_all_response" array, this is Nothing, and the Count
            ' below throws, so the method returns Nothing.
            Dim portfolios As Newtonsoft.Json.Linq.JArray = jsonListPortfolios.Item("md_list_all_response")
            ' VB array bounds are upper bounds, so this allocates Count+1 rows and 2 columns. With
            ' 3 portfolios, rows 0 to 2 get the name and description and row 3 stays empty. The
            ' cells hold JSON tokens, not strings.
            Dim tableau As Object(,) = New Object(portfolios.Count, 1) {}
            ' Each element must be a JSON object, because any other kind of element fails the cast
            ' and ends the listing with Nothing.
            For Each entry As JObject In portfolios
                tableau(indice, 0) = entry("list")
                tableau(indice, 1) = entry("description")
                indice += 1
            Next
            Return tableau
        Catch ex As Exception
            Log.Error("GetPortfolios", ex)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns portfolio composition and characteristic passed as argument
    ''' </summary>
    ''' <param name="myPortfolioName">Name of the portfolio, url encoded here</param>
    Public Shared Function Get1Portfolio(myJob As ClsJob, myPortfolioName As String) As Object
        Try
            ' WebUtility.UrlEncode turns spaces into "+", so "My PF" is requested as
            ' "?list=My+PF".
            Dim myEncoded As String = Net.WebUtility.UrlEncode(myPortfolioName)

            ServerService()
            _Client.DefaultRequestHeaders.Accept.Add(New Headers.MediaTypeWithQualityHeaderValue("application/json"))
            _Client.DefaultRequestHeaders.Authorization = GetAuthentificationHeader()
            Dim listResult = _Client.GetStringAsync(rootPortfolios & "?list=" & myEncoded).Result
            Dim jsonParam As Newtonsoft.Json.Linq.JObject = New JObject
            Dim jsonListResult = Newtonsoft.Json.Linq.JObject.Parse(listResult)

            ' The whole parsed response is returned as Object, and GetDetailPortfolio reads it
            ' late-bound under "md_get_user_list_response".
            Return jsonListResult
        Catch ex As Exception
            Log.Error("Get1Portfolio", ex)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Convert jObject into excel format array
    ''' </summary>
    Public Shared Function GetDetailPortfolio(myJob As ClsJob, ByRef result As Object) As System.Array
        ' The grid keeps row 0 empty. In full mode, rows 1 and 2 hold the name and currency, row 3
        ' holds the headers, and data starts at row 4. In code-only mode, data starts at row 1 in
        ' a single column. If result is Nothing or lacks the response key, the late-bound reads
        ' throw and Nothing is returned.
        Try
            Dim ArrayIndex As Integer = 1
            Dim columnCount As Integer = 0
            Dim cashindex As Integer = 0
            Dim otherIndex As Integer = 0
            Dim emptyPf = False

            Dim positions As Newtonsoft.Json.Linq.JArray = result.Item("md_get_user_list_response").Item("positions")
            Dim cash As Newtonsoft.Json.Linq.JArray = result.Item("md_get_user_list_response").Item("cash")
            Dim other As Newtonsoft.Json.Linq.JArray = result.Item("md_get_user_list_response").Item("other")
            Dim tableau As Object(,) = New Object(0, 0) {}
            If IsNothing(positions) Then
                If IsNothing(cash) = True And IsNothing(other) = True Then
                    tableau = New Object(3, 3) {}
                    emptyPf = True
                Else
                    tableau = New Object(3, 0) {}
                End If
            Else
                If myJob.EfCodeDldOnly = False Then
                    ' Positions take columns 0 to 3. Rows run to Count+3, so with 2 positions they
                    ' are written at rows 4 and 5.
                    tableau = New Object(positions.Count + 3, 3) {}
                    columnCount = columnCount + 4
                Else
                    tableau = New Object(positions.Count + 1, 0) {}
                End If

            End If
            ' ReDim without Preserve clears the grid, which does no harm here because nothing is
            ' written until all the resizing is done. Cash gets three columns to the right of any
            ' position columns, and its rows go below the position rows, so the blocks form a
            ' staircase.
            If IsNothing(cash) = False And myJob.EfCodeDldOnly = False Then
                If columnCount = 0 Then
                    ReDim tableau(UBound(tableau) + cash.Count, UBound(tableau, 2) + 2)
                Else
                    ReDim tableau(UBound(tableau) + cash.Count, UBound(tableau, 2) + 3)

                End If
                cashindex = columnCount
                columnCount += 3
            End If
            If IsNothing(other) = False And myJob.EfCodeDldOnly = False Then
                ' When cash exists, "other" items reuse the cash description, currency and value
                ' columns and add one "Item type" column. For example, 2 positions, 1 cash and 1
                ' other item give a grid with rows 0 to 7 and columns 0 to 7: the cash row is 6
                ' (columns 4 to 6) and the other row is 7 (columns 4 to 7).
                If IsNothing(cash) = False Then
                    ReDim tableau(UBound(tableau) + other.Count, UBound(tableau, 2) + 1)
                    otherIndex = cashindex
                    columnCount += 1
                Else
                    ' Without cash, "other" gets its own four columns, starting at column 0 when
                    ' there are no positions or at column 4 when there are.
                    If columnCount = 0 Then
                        ReDim tableau(UBound(tableau) + other.Count, UBound(tableau, 2) + 3)

                    Else
                        ReDim tableau(UBound(tableau) + other.Count, UBound(tableau, 2) + 4)

                    End If
                    otherIndex = columnCount
                    columnCount += 4
                End If
            End If
            If myJob.EfCodeDldOnly = False Then

                ArrayIndex = 4
                tableau(1, 0) = "Portfolio Name"
                tableau(1, 1) = result.Item("md_get_user_list_response").Item("list")
                tableau(2, 0) = "Currency"
                tableau(2, 1) = result.Item("md_get_user_list_response").Item("currency")
                ' An empty portfolio, with no positions, cash or other items, still gets the four
                ' position headers in its 4x4 grid.
                If IsNothing(positions) = False Or emptyPf Then
                    tableau(3, 0) = "Instrument code"
                    tableau(3, 1) = "Instrument type"
                    tableau(3, 2) = "Volume"
                    tableau(3, 3) = "Average price"
                End If
                If IsNothing(cash) = False Then
                    tableau(3, cashindex) = "Description"
                    tableau(3, cashindex + 1) = "Currency"
                    tableau(3, cashindex + 2) = "Value"
                End If
                If IsNothing(other) = False Then
                    If IsNothing(cash) = False Then
                        tableau(3, otherIndex + 3) = "Item type"
                    Else
                        tableau(3, otherIndex) = "Description"
                        tableau(3, otherIndex + 1) = "Currency"
                        tableau(3, otherIndex + 2) = "Value"
                        tableau(3, otherIndex + 3) = "Item type"
                    End If

                End If
            End If

            ' ArrayIndex runs on from block to block, so each cash or other row sits below the
            ' last position row. In code-only mode the cash and other loops still advance it
            ' without writing anything.
            If Not IsNothing(positions) Then
                For Each research As JObject In positions
                    Dim NewDetailCodeFeed As Integer = research.Item("instrument")("feed")
                    Dim NewDetailTicker As String = research.Item("instrument")("ticker")
                    ' The feed number and ticker are joined as "feed:ticker", for example 12 and
                    ' "ABC" give "12:ABC", and this string is passed to GetCodeTicker.
                    Dim NewDetailCode As String = LantetixInstrument.GetCodeTicker(NewDetailCodeFeed & ":" & NewDetailTicker)
                    tableau(ArrayIndex, 0) = NewDetailCode
                    If myJob.EfCodeDldOnly = False Then
                        ' instrument_type and volume are required. If either is missing, ToString
                        ' throws, and the whole grid becomes Nothing.
                        tableau(ArrayIndex, 1) = research.Item("instrument")("instrument_type").ToString
                        tableau(ArrayIndex, 2) = research.Item("volume").ToString
                        ' avg_price is optional, and a missing key leaves an empty cell. The same
                        ' rule applies to "value" in the cash and other blocks.
                        If IsNothing(research.Item("avg_price")) = False Then
                            tableau(ArrayIndex, 3) = research.Item("avg_price").ToString
                        Else
                            tableau(ArrayIndex, 3) = String.Empty
                        End If
                    End If
                    ArrayIndex += 1
                Next
            End If
            If Not IsNothing(cash) Then
                For Each research As JObject In cash
                    If myJob.EfCodeDldOnly = False Then
                        tableau(ArrayIndex, cashindex) = research.Item("description").ToString
                        tableau(ArrayIndex, cashindex + 1) = research.Item("currency").ToString
                        If IsNothing(research.Item("value")) = False Then
                            tableau(ArrayIndex, cashindex + 2) = research.Item("value").ToString
                        Else
                            tableau(ArrayIndex, cashindex + 2) = String.Empty
                        End If
                    End If
                    ArrayIndex += 1
                Next
            End If
            If Not IsNothing(other) Then
                For Each research As JObject In other
                    If myJob.EfCodeDldOnly = False Then
                        tableau(ArrayIndex, otherIndex) = research.Item("description").ToString
                        tableau(ArrayIndex, otherIndex + 1) = research.Item("currency").ToString
                        If IsNothing(research.Item("value")) = False Then
                            tableau(ArrayIndex, otherIndex + 2) = research.Item("value").ToString
                        Else
                            tableau(ArrayIndex, otherIndex + 2) = String.Empty
                        End If
                        tableau(ArrayIndex, otherIndex + 3) = research.Item("type").ToString
                    End If
                    ArrayIndex += 1
                Next
            End If
            Return tableau

        Catch ex As Exception
            Log.Error("GetDetailPortfolio", ex)
            Return Nothing
        End Try

    End Function

    Public Shared Sub LaunchDownloadPortfolioThread(myJob As ClsJob)
        ' The download runs on its own foreground thread, so the caller returns at once while the
        ' process stays alive until the download finishes.
        Dim ThreadPFDld As New Thread(Sub() DownloadPortfolioEndProcess(myJob))
        ThreadPFDld.Name = "Download Portfolio Thread "
        ThreadPFDld.Start()
    End Sub

    Private Shared Sub DownloadPortfolioEndProcess(myJob As ClsJob)
        ModCircleBar.StartProgressBar(myJob)
        Try
            ' The layout is chosen only when none is set: Narrow for a code-only download, Wide
            ' otherwise.
            If myJob.WideCompanyFmt = ClsJob.OutputLayout.None Then
                myJob.WideCompanyFmt = If(myJob.EfCodeDldOnly, ClsJob.OutputLayout.Narrow, ClsJob.OutputLayout.Wide)
            End If
            If myJob.EfCodeDldOnly Then
                myJob.SetTitle = False
            End If
            Dim result As Object = Get1Portfolio(myJob, myJob.PortfolioName)
            ' A failed fetch gives Nothing here, GetDetailPortfolio then returns Nothing as well,
            ' and that value is still passed to the output step.
            Dim tableau As Array = GetDetailPortfolio(myJob, result)
            ModPeerGroup.OutputWritePG2(myJob, tableau, "PF")
        Catch ex As Exception
            Log.Error("DownloadPortfolioEndProcess", ex)

        End Try
        ' Every exception is caught above, so the progress bar is always stopped.
        ModCircleBar.StopProgressBar(Nothing)
    End Sub
    ''' <summary>
    ''' Uploads your portfolio on lantetix servers
    ''' </summary>
    Public Shared Function UploadPortfolio(Portfolio As Newtonsoft.Json.Linq.JObject) As Object
        Try
            ServerService()
            _Client.DefaultRequestHeaders.Accept.Add(New Headers.MediaTypeWithQualityHeaderValue("application/json"))
            _Client.DefaultRequestHeaders.Authorization = GetAuthentificationHeader()

            ' The portfolio is sent as indented JSON in a UTF-8 body with the application/json
            ' content type.
            Dim serializedInput As String = Newtonsoft.Json.JsonConvert.SerializeObject(Portfolio, Formatting.Indented)
            Dim content As Net.Http.HttpContent = New StringContent(serializedInput, Encoding.UTF8, "application/json")
            ' PostAsync does not throw on an error status, so the caller receives a response
            ' whatever its status code.
            Dim response As Net.Http.HttpResponseMessage = _Client.PostAsync(rootPortfolios, content).Result

            Return response
        Catch httpEx As HttpRequestException

        Catch ex As Exception
            Log.Error("UploadPortfolio", ex)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Used to update user only time series in portfolio
    ''' </summary>
    Public Shared Function UpdatePortfolio(Portfolio As JObject) As Object

        Try
            ServerService()
            _Client.DefaultRequestHeaders.Accept.Add(New Headers.MediaTypeWithQualityHeaderValue("application/json"))
            _Client.DefaultRequestHeaders.Authorization = GetAuthentificationHeader()

            Dim serializedInput As String = Newtonsoft.Json.JsonConvert.SerializeObject(Portfolio, Newtonsoft.Json.Formatting.Indented)
            ' No encoding or media type is given, so StringContent's defaults apply: UTF-8 and
            ' text/plain.
            Dim content As Net.Http.HttpContent = New StringContent(serializedInput)
            ' As with the upload, the response is returned whatever its status.
            Dim response As Net.Http.HttpResponseMessage = _Client.PutAsync(rootPortfolios, content).Result

            Return response
        Catch ex As Exception
            Log.Error("UpdatePortfolio", ex)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Delete the portfolio passed as argument
    ''' </summary>
    ''' <param name="myPortfolioName">Portfolio name server side</param>
    Public Shared Function DeletePortfolio(myPortfolioName As String) As Object
        Try
            ServerService()
            _Client.DefaultRequestHeaders.Accept.Add(New Headers.MediaTypeWithQualityHeaderValue("application/json"))
            _Client.DefaultRequestHeaders.Authorization = GetAuthentificationHeader()
            Dim myEncoded As String = Net.WebUtility.UrlEncode(myPortfolioName)

            ' The response is returned without a status check.
            Dim listResult As Net.Http.HttpResponseMessage = _Client.DeleteAsync(rootPortfolios & "?list=" & myEncoded).Result

            Return listResult
        Catch ex As Exception
            Log.Error("DeletePortfolio", ex)
        End Try
        Return Nothing
    End Function
    Public Shared Async Function GetResponseMessageAsync(response As System.Net.Http.HttpResponseMessage) As Task(Of Object)
        ' Only 200 OK yields a body. Any other status, such as 201 or 204, gives Nothing. A
        ' Nothing response throws here, and the exception faults the returned task.
        If response.StatusCode = Net.HttpStatusCode.OK Then
            Try
                Dim responseEnd As String = Await response.Content.ReadAsStringAsync()
                Return responseEnd
            Catch ex As Exception
                Log.Error("GetResponseMessageAsync", ex)
            End Try
        End If
        Return Nothing
    End Function

End Class
