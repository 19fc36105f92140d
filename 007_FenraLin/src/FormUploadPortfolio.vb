' A dialog that takes a portfolio read from the spreadsheet selection (myJob.PortfolioFile, a JSON
' object with "header" and "rows") and uploads it to the Lantetix server as a named portfolio. On
' load, SetPortfolioArray walks the rows, and ParseLine maps each row's columns into instrument,
' position and "other" fields. GetValidInstrumentDatas then sorts the row into a position, cash or
' other line and uses CheckDatas to validate it. The validity flags are shared between these two
' methods and reset after every row. Existing portfolios are fetched into portfolioStructure and
' listed. ButtonOK_Click may replace or merge an existing portfolio, builds the request with
' GetFinalJSON and uploads it with retries.
Imports System.Linq
Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Net.Http
Imports System.Collections.Generic
Imports Lantetix.Excel.Common.Business
Imports Lantetix.Excel.Common.Net
Imports Lantetix.Excel.Common.Utils
Imports Newtonsoft.Json.Linq
Imports Lantetix.Excel.Common
Imports Lantetix.Excel.Common.View

''' <summary>
''' The caller must set myJob before the form loads, because Load reads myJob.PortfolioFile straight
''' away.
''' </summary>
Public Class FormUploadPortfolio


    Private Shared ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger("FormUploadPortfolio")

    ''' <summary>
    ''' Holds the number of row objects read from "rows", accepted or not. After the shortfall
    ''' warning in Load it takes the accepted count, so the success notice reports the lines
    ''' actually sent.
    ''' </summary>
    Dim numInstrument As Integer
    ''' <summary>
    ''' Each position entry holds volume and avg_price plus an "instrument" object with ticker,
    ''' market, isin, currency and instrument_type. Cash and other entries are flat objects.
    ''' </summary>
    Public PortfolioPositions As JArray
    Public PortfolioCashes As JArray
    Public PortfolioOthers As JArray
    Public portfolioJSON As JObject
    ''' <summary>
    ''' CheckDatas sets these three flags to False when a mandatory field fails.
    ''' GetValidInstrumentDatas reads each flag to decide whether to keep the line and then sets it
    ''' back to True, so one bad row does not reject the rows after it.
    ''' </summary>
    Public validInstrument As Boolean = True
    Public validCash As Boolean = True
    Public validOther As Boolean = True

    ''' <summary>
    ''' Shares two kinds of entries: the header keys "portfolio_name" and "portfolio_currency" from
    ''' the spreadsheet, and one entry per server portfolio (name to second column). SetListBox
    ''' skips the two header keys so only server portfolios are listed. Dictionary.Add throws on a
    ''' duplicate key.
    ''' </summary>
    Public portfolioStructure As Dictionary(Of String, String)
    ''' <summary>
    ''' Each entry is a JObject keyed "Instrument n°{row} - List of errors : " that maps field names
    ''' to messages. It is written to a JSON file only when the user picks Show errors.
    ''' </summary>
    Public ErrorDatas As JArray

    ''' <summary>
    ''' Lets the Activated handler do its first-show work once; it is set back to False only in the
    ''' constructor.
    ''' </summary>
    Public InitCompleted As Boolean

    ''' <summary>
    ''' Loaded once by FillCurrencyComboBox. DisplayCurrency iterates the same dictionary, skipping
    ''' "LOC" in the same way, so its running count lines up with the combo rows.
    ''' </summary>
    Private currencies As Dictionary(Of String, CurrencyItem)

    ''' <summary>
    ''' Set True when the list view loses focus, and False when the name box loses focus or is
    ''' modified.
    ''' </summary>
    Private IsListView1LastControl As Boolean

    Public myJob As ClsJob

    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()
        ' Reset so the first Activated event makes the form visible and repaints it.
        InitCompleted = False
        ' Starts with an empty name, so CheckEnableButtonStatus keeps OK disabled until a name is
        ' typed or a portfolio is selected.
        Me.Portfolio_name.Text = ""

    End Sub

    ''' <summary>
    ''' Activated fires on every activation. The flag is set before Me.Activate, so the activation
    ''' that call raises returns at the guard instead of recursing.
    ''' </summary>
    Private Sub FormPortfolio_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated

        If InitCompleted Then
            Return
        End If

        Me.Visible = True
        Me.Refresh()

        InitCompleted = True

        Me.Activate()

    End Sub

    ''' <summary>
    ''' The order matters. The combo must exist before DisplayCurrency is used, and the dictionary
    ''' must exist before SetPortfolioArray adds the header keys and the server list is appended.
    ''' Both the parse and the download run before the count is checked.
    ''' </summary>
    Private Sub FormPortfolio_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        FillCurrencyComboBox()

        portfolioStructure = New Dictionary(Of String, String)

        ' This is the number of accepted lines across positions, cash and others, and 0 when there
        ' was nothing to load. A message has already been shown in that case.
        Dim nbInstruments As Integer = SetPortfolioArray(myJob)
        ' True means the download failed; the function returns False on success.
        Dim errorDownload As Boolean = UploadPortfolioList()


        If nbInstruments <> 0 Then
            Select Case nbInstruments
                Case Is <> 0

                    Me.Text = "Upload Portfolio of " + nbInstruments.ToString() + " instruments"

                    ' The saved cursor is restored on both the failure path and the normal path
                    ' below.
                    Dim saveCursor As Cursor = Me.Cursor

                    Me.Cursor = Cursors.WaitCursor
                    Me.Refresh()


                    ' A failed download ends the dialog with Cancel before the list, the name or
                    ' the error report are touched.
                    If errorDownload Then
                        Me.Cursor = saveCursor

                        DialogResult = DialogResult.Cancel

                        Return
                    End If

                    SetListBox(CustomLists)

                    ' The header name is prefilled, and a list item whose text matches it exactly
                    ' is selected. Selecting it raises SelectedIndexChanged, which runs
                    ' CheckEnableButtonStatus.
                    If portfolioStructure.ContainsKey("portfolio_name") AndAlso portfolioStructure("portfolio_name") <> "" Then
                        Portfolio_name.Text = portfolioStructure("portfolio_name")

                        For i As Integer = 0 To CustomLists.Items.Count - 1

                            If CustomLists.Items(i).Text = Portfolio_name.Text Then
                                CustomLists.Items(i).Selected = True
                            End If

                        Next
                    End If

                    ' The header currency is shown in the combo; an unknown code leaves the blank
                    ' row selected.
                    If portfolioStructure.ContainsKey("portfolio_currency") AndAlso portfolioStructure("portfolio_currency") <> "" Then
                        DisplayCurrency(portfolioStructure("portfolio_currency"))
                    End If

                    ' applying AOT at process time
                    OnOpenWindows(Me, myJob, True)

                    Me.Cursor = saveCursor

                    ' Focus goes to the list, so a later selection change there copies the
                    ' selected name into the name box.
                    CustomLists.Select()

                    LblName.Visible = True
                    Portfolio_name.Visible = True


                    ' Button states are set once the list, name and currency have been filled.
                    CheckEnableButtonStatus()

                Case Else

                    Me.Close()

            End Select

            ' The warning appears only when fewer lines were accepted than rows were read.
            ' Example: 10 rows with 7 accepted gives "Only 7 instruments will be uploaded instead
            ' of 10" and names 3 failing rows. Chr(13)+Chr(10) starts a new line in the message.
            If numInstrument > nbInstruments Then

                Dim res = FormMain.InvoqueIfMessageBox(String.Format("Only {0} instruments will be uploaded instead of {1}.", nbInstruments, numInstrument) + String.Format("{0} Some of the mandatory fields are missing or not in the expected format for {1} of your instrument.", Chr(13) + Chr(10), numInstrument - nbInstruments) + String.Format("{0} Show errors.", Chr(13) + Chr(10)), Windows.MessageBoxButton.OK, "", Nothing, True)

                If res = MessageReport.ShowErrors Then

                    Try
                        Dim outputFileName As String = "uploadPortfolio_Errors"

                        ' The file goes in the app data folder under a fixed name; WriteAllText
                        ' with append False replaces any previous report.
                        myJob.Outputfile = AppFolder.getFolder(AppFolder.folderTags.appData) & "\" & outputFileName & ".json"
                        Dim dico As New Dictionary(Of String, Object)()
                        dico.Add("portfolio_name", Portfolio_name.Text)
                        dico.Add("Errors : ", ErrorDatas)

                        Dim portfolioErrors As JObject = JObject.FromObject(dico)
                        Dim JSONErrors = portfolioErrors.ToString()

                        My.Computer.FileSystem.WriteAllText(myJob.Outputfile, JSONErrors, False)

                        ' The report is opened only if the write actually produced the file.
                        If My.Computer.FileSystem.FileExists(myJob.Outputfile) Then

                            OpenUploadPortfolioErrorFile()

                        End If

                    Catch ex As Exception
                        ' Any failure while writing or opening the report is logged, and the
                        ' dialog stays open.
                        Log.Error("FormPortfolio_Load", ex)
                    End Try

                End If
                numInstrument = nbInstruments

            End If
        Else

            ' No portfolio to load
            ' Fermer la Form
            Me.Close()

        End If

    End Sub

    ''' <summary>
    ''' The guard makes the currency list load only once, even if this method is called again.
    ''' </summary>
    Private Sub FillCurrencyComboBox()

        If Not IsNothing(currencies) Then
            Return
        End If

        currencies = New Dictionary(Of String, CurrencyItem)

        currencies = ModServerTables.GetListCurrency()

        Dim dtCurrency As DataTable = New DataTable

        ' The columns are the flag bitmap, the currency code (the value member) and the currency
        ' name (the display member).
        dtCurrency.Columns.Add("flag_col", GetType(Bitmap))
        dtCurrency.Columns.Add("cuur_code_col")
        dtCurrency.Columns.Add("curr_name_col")

        ' The blank first row is combo index 0 and means no currency chosen. ButtonOK_Click
        ' rejects that index, and DisplayCurrency falls back to it.
        dtCurrency.Rows.Add(New Object(2) {})

        For Each cur In currencies

            ' "LOC" is left out here and must also be skipped in DisplayCurrency, or the computed
            ' indexes would shift by one.
            If Not cur.Key.EqualsIgnoreCase("LOC") Then
                dtCurrency.Rows.Add(cur.Value.flagIcon, cur.Key, cur.Value.Name)
            End If

        Next

        ' With the value member set to the code column, SelectedValue gives the code that
        ' ButtonOK_Click passes to CurrencyItem.getCurrencyItemBycode.
        cmbCurrency.DataSource = dtCurrency
        cmbCurrency.ValueMember = "cuur_code_col"
        cmbCurrency.DisplayMember = "curr_name_col"
        ' DropDownList stops free text, so the selection is always one of the table rows.
        cmbCurrency.DropDownStyle = ComboBoxStyle.DropDownList

    End Sub

    ''' <summary>
    ''' Returns True when the dialog should stop: an empty server list or any exception. It returns
    ''' False once the names are added.
    ''' </summary>
    Private Function UploadPortfolioList() As Boolean

        Try
            ' The fetch runs on a pool thread, but Wait blocks the calling UI thread until it
            ' ends. An exception inside the task comes out of Wait and is caught below.
            Dim myTask = Task.Factory.StartNew(Of Array)(Function() ClsLantetixPortfolios.GetPortfolios())

            myTask.Wait()

            ' retrieve the Portfolios
            Dim thePortfoliosList As Array = myTask.Result

            ' The result is a two-dimensional array. Column 0 holds the portfolio name used as the
            ' key, and column 1 holds the value shown in the list's second column.
            If thePortfoliosList.Length <> 0 Then

                For i As Integer = 0 To UBound(thePortfoliosList) - 1
                    portfolioStructure.Add(thePortfoliosList(i, 0), thePortfoliosList(i, 1))
                Next

            Else
                FormMain.InvoqueIfMessageBox("Unable to download the Portfolios from the Lantetix server", Windows.MessageBoxButton.OK, "", Nothing, False)


                Return True

            End If

            Return False

        Catch ex As Exception

            ' A logged exception also returns True, so Load cancels the dialog.
            Log.Error("UploadPortfolioListBox", ex)

            ' Exit from the dialog
            Return True

        End Try

    End Function

    Private Sub SetListBox(ByRef myListView As ListView)

        ' Clearing first means repeated calls do not duplicate rows.
        myListView.Items.Clear()

        Dim listItem As ListViewItem

        If portfolioStructure.Count <> 0 Then
            For Each listName In portfolioStructure
                If listName.Key <> "portfolio_name" AndAlso listName.Key <> "portfolio_currency" Then
                    ' The portfolio name serves as both key and text. DeleteOnePortfolio relies on
                    ' the key to remove the row with RemoveByKey.
                    listItem = myListView.Items.Add(listName.Key, listName.Key, "")
                    listItem.SubItems.Add(listName.Value)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Returns the total number of accepted lines across the three arrays. It returns 0, after a
    ''' message, when the object is empty, has no "rows" key, or its rows are missing or empty.
    ''' </summary>
    Private Function SetPortfolioArray(myJob As ClsJob) As Integer

        Dim PortfolioFile As JObject = myJob.PortfolioFile
        Dim PortfolioStruct As JArray

        'Initialisation des tableaux  de portfolio
        PortfolioPositions = New JArray()
        PortfolioCashes = New JArray()
        PortfolioOthers = New JArray()
        ErrorDatas = New JArray()

        If PortfolioFile.Count <> 0 Then
            If PortfolioFile.ContainsKey("header") Then

                ' The header is read as an array: the first element supplies portfolio_name and
                ' the last supplies portfolio_currency. With a single element, both are read from
                ' the same object.
                PortfolioStruct = PortfolioFile.GetValue("header")

                Dim PortfolioStructName As JToken = PortfolioStruct.First
                Dim PortfolioStructCurrency As JToken = PortfolioStruct.Last
                If Not IsNothing(PortfolioStructName) And Not IsNothing(PortfolioStructCurrency) Then

                    portfolioStructure.Add("portfolio_name", PortfolioStructName("portfolio_name").ToString())

                    portfolioStructure.Add("portfolio_currency", PortfolioStructCurrency("portfolio_currency").ToString())

                End If
            End If

            If PortfolioFile.ContainsKey("rows") Then

                ' Row numbers start at 1 and appear in the error keys. Only JObject children are
                ' counted; other tokens in "rows" are skipped by Children(Of JObject).
                Dim index As Integer = 0

                Dim PortfolioDatas As JArray = PortfolioFile.GetValue("rows")

                If Not IsNothing(PortfolioDatas) And PortfolioDatas.Count <> 0 Then

                    For Each listOne As JObject In PortfolioDatas.Children(Of JObject)()

                        index += 1
                        Dim Line As New Dictionary(Of String, Object)()

                        ' Values stay as JSON tokens, with the column header as the key; ParseLine
                        ' matches these keys case-insensitively.
                        For Each Datas As JProperty In listOne.Properties()

                            Line.Add(Datas.Name, Datas.Value)

                        Next

                        ' An empty row object still advances index, so it counts toward
                        ' numInstrument without producing a line.
                        If Line.Count <> 0 Then


                            ParseLine(Line, index)

                        End If

                    Next

                    numInstrument = index

                Else

                    FormMain.InvoqueIfMessageBox("No datas can be uploaded, as only the Header is selected or selected cells are empty", Windows.MessageBoxButton.OK, "https://helpcenter.example/excel-add-in/latest/", Nothing, False)

                    Return 0

                End If

                Return (PortfolioPositions.Count + PortfolioCashes.Count + PortfolioOthers.Count)

            Else

                FormMain.InvoqueIfMessageBox("No datas can be uploaded, as only the Header is selected or selected cells are empty", Windows.MessageBoxButton.OK, "https://helpcenter.example/excel-add-in/latest/", Nothing, False)

                Return 0

            End If
        Else
            FormMain.InvoqueIfMessageBox("No datas can be uploaded. The cells selected are empty.", Windows.MessageBoxButton.OK, "https://helpcenter.example/excel-add-in/latest/", Nothing, False)

            Return 0

        End If
    End Function

    ''' <summary>
    ''' Column headers are compared in upper case, so "Ticker" and "TICKER" match alike, and unknown
    ''' columns are ignored. When two columns map to the same field, the later column overwrites the
    ''' earlier one. For example, an "instrument" column placed after "ticker" replaces the ticker.
    ''' </summary>
    Private Sub ParseLine(Line As Dictionary(Of [String], Object), indexLine As Integer)

        Dim PositionOthers As New Dictionary(Of [String], Object)()
        Dim PositionCashs As New Dictionary(Of [String], Object)()
        Dim Instrument As New Dictionary(Of [String], Object)()

        For Each elem In Line

            Dim valueCase = UCase(elem.Key)
            Select Case valueCase

                Case UCase("ticker")

                    Instrument("ticker") = elem.Value

                ' A code in "market:ticker" form is split on the colon. For example, "100:ABC"
                ' gives market "100" and ticker "ABC". A value without a colon sets nothing, and
                ' parts after the second are dropped.
                Case UCase("Instrument code"), UCase("instrument")

                    If elem.Value <> "" Then
                        Dim splitvalue() As String = Split(elem.Value, ":")

                        If UBound(splitvalue) >= 1 Then
                            Instrument("ticker") = splitvalue(1)

                            Instrument("market") = splitvalue(0)
                        End If

                    End If

                Case UCase("isin")

                    Instrument("isin") = elem.Value

                Case UCase("currency")

                    Instrument("currency") = elem.Value

                Case UCase("market"), UCase("feedid")

                    Instrument("market") = elem.Value

                ' A non-numeric feed becomes market 0, so this column never leaves a text market.
                Case UCase("feed"), UCase("feednu")

                    If IsNumeric(elem.Value) Then
                        Instrument("market") = elem.Value
                    Else
                        Instrument("market") = 0

                    End If

                Case UCase("instrument_type"), UCase("instrument type")

                    Instrument("instrument_type") = elem.Value

                ' Non-numeric volume and average price are stored as 0 rather than kept as text.
                Case UCase("volume")

                    If IsNumeric(elem.Value) Then
                        PositionCashs("volume") = elem.Value
                    Else
                        PositionCashs("volume") = 0
                    End If


                Case "AVG_PRICE", UCase("Average price")

                    If IsNumeric(elem.Value) Then
                        PositionCashs("avg_price") = elem.Value
                    Else
                        PositionCashs("avg_price") = 0
                    End If


                Case UCase("description")

                    PositionOthers("description") = elem.Value

                Case UCase("value")

                    If IsNumeric(elem.Value) Then
                        PositionOthers("value") = elem.Value
                    Else
                        ' A non-numeric value becomes the string "0", which still counts as
                        ' non-empty when GetValidInstrumentDatas looks for filled cash or other
                        ' fields.
                        PositionOthers("value") = "0"
                    End If

                Case UCase("item_type"), UCase("item type")

                    ' Item type is stored under "type", which is the key that
                    ' GetValidInstrumentDatas and CheckDatas look for.
                    PositionOthers("type") = elem.Value

            End Select

        Next

        ' The nested instrument gives the position at least one key, so a position with only this
        ' key means the row had no volume or average price.
        PositionCashs("instrument") = Instrument

        Call GetValidInstrumentDatas(PositionCashs, PositionOthers, Instrument, indexLine)

    End Sub

    ''' <summary>
    ''' The row becomes a cash line when other fields exist without a type, and an other line when a
    ''' type is present. If the row also has position fields, it can yield a position as well.
    ''' Example: currency "EUR", description, value 1000 and no type or volume. The position is
    ''' cleared, the currency is copied in, and the fields move to Cash, are checked as "Cash" and
    ''' land in PortfolioCashes.
    ''' </summary>
    Private Sub GetValidInstrumentDatas(ByRef OnePosition As Dictionary(Of [String], Object), ByRef OneOther As Dictionary(Of [String], Object), ByRef Instrument As Dictionary(Of [String], Object), indexLine As Integer)
        Dim Cash As New Dictionary(Of [String], Object)()

        Dim CheckPositionDatas As Dictionary(Of [String], String)
        Dim CheckCashDatas As Dictionary(Of [String], String)
        Dim CheckOtherDatas As Dictionary(Of [String], String)

        Dim hasCash As Boolean
        Dim hasOther As Boolean

        If OneOther.Count <> 0 Then
            ' The position is dropped only when a currency exists and the position carries nothing
            ' but its instrument.
            If Instrument.ContainsKey("currency") Then
                OneOther.Add("currency", Instrument("currency"))
                If OnePosition.Count = 1 Then
                    OnePosition.Clear()
                End If
            End If

            ' With no type, or an empty one, the other fields are copied into Cash and OneOther is
            ' emptied, so the later other-line steps skip this row.
            If Not OneOther.ContainsKey("type") Or (OneOther.ContainsKey("type") AndAlso OneOther("type") = "") Then
                For Each one In OneOther
                    Cash.Add(one.Key, one.Value)
                Next
                OneOther.Clear()
            End If
        End If

        If OnePosition.Count <> 0 Then
            CheckPositionDatas = CheckDatas(OnePosition, "Position")

            ' Errors are recorded whether or not the line stays valid. Checks such as a short
            ' ISIN, currency or market add a message without clearing a flag, so the line is still
            ' uploaded.
            If CheckPositionDatas.Count <> 0 Then
                ErrorDatas.Add(JObject.FromObject(New Dictionary(Of [String], Object)() From {
                                {String.Format("Instrument n°{0} - List of errors : ", indexLine), CheckPositionDatas}
                            }))
            End If
        End If

        If Cash.Count <> 0 Then
            ' hasCash needs at least one non-empty value, so a row of blank cash cells is neither
            ' checked nor uploaded.
            For Each cashOne In Cash.Values
                If cashOne <> "" Then
                    hasCash = True
                End If
            Next
            If hasCash Then
                CheckCashDatas = CheckDatas(Cash, "Cash")

                If CheckCashDatas.Count <> 0 Then

                    ErrorDatas.Add(JObject.FromObject(New Dictionary(Of [String], Object)() From {
                                {String.Format("Instrument n°{0} - List of errors : ", indexLine), CheckCashDatas}
                            }))
                End If

            End If
        End If

        If OneOther.Count <> 0 Then
            For Each Line In OneOther.Values
                If Line <> "" Then
                    hasOther = True
                End If
            Next

            If hasOther Then
                CheckOtherDatas = CheckDatas(OneOther, "Other")

                If CheckOtherDatas.Count <> 0 Then

                    ErrorDatas.Add(JObject.FromObject(New Dictionary(Of [String], Object)() From {
                                {String.Format("Instrument n°{0} - List of errors : ", indexLine), CheckOtherDatas}
                            }))
                End If

            End If
        End If


        ' Each flag is reset right after use, so it only ever reflects the row just checked.
        If OnePosition.Count <> 0 AndAlso validInstrument Then
            PortfolioPositions.Add(JObject.FromObject(OnePosition))
        End If
        validInstrument = True


        If Cash.Count <> 0 Then
            If hasCash AndAlso validCash Then
                PortfolioCashes.Add(JObject.FromObject(Cash))
            End If
        End If
        validCash = True

        If OneOther.Count <> 0 Then
            If hasOther AndAlso validOther Then
                PortfolioOthers.Add(JObject.FromObject(OneOther))
            End If
        End If
        validOther = True

    End Sub

    ''' <summary>
    ''' Returns a map from field name to message, which is empty when nothing was found or Line is
    ''' empty. For "Position" the identity fields come from the nested "instrument" object.
    ''' Otherwise Line itself is checked, and avg_price and volume are always read from Line.
    ''' </summary>
    Private Function CheckDatas(ByRef Line As Dictionary(Of [String], Object), structureOfPortfolio As String) As Dictionary(Of [String], String)

        Dim PositionError As New Dictionary(Of [String], String)()
        Dim instrument As Dictionary(Of [String], Object)

        If structureOfPortfolio.EqualsIgnoreCase("Position") AndAlso Line.Count <> 0 Then
            instrument = Line("instrument")

        ElseIf Line.Count <> 0 Then
            instrument = Line

        End If

        If Not IsNothing(instrument) Then


            Try

                ' ticker
                If instrument.ContainsKey("ticker") AndAlso instrument("ticker") <> "" Then
                    ' This check only warns. For example, ticker "ABC" with market "XPAR" gets a
                    ' message, while market "100" passes both this check and the length check
                    ' below.
                    If Not instrument.ContainsKey("market") Or (instrument.ContainsKey("market") AndAlso Not IsNumeric(instrument("market"))) Then
                        PositionError("ticker") = String.Format("The {0} {1} could need the {2} number to be registred", UCase("ticker"), instrument("ticker"), UCase("feed"))
                    End If
                Else
                    ' A missing ticker is fatal only for positions; cash and other lines have no
                    ' ticker.
                    If structureOfPortfolio.EqualsIgnoreCase("Position") Then
                        validInstrument = False
                        PositionError("ticker") = String.Format("The {0} is mandatory to update an Instrument in a portfolio", UCase("ticker"))
                    End If
                End If

                ' isin
                If instrument.ContainsKey("isin") AndAlso instrument("isin") <> "" Then
                    ' Only ISINs shorter than 12 characters are reported, and the line is kept.
                    If instrument("isin").ToString().Length < 12 Then
                        PositionError("isin") = String.Format("The {0} {1} has to be 12 letters and digits long.", UCase("isin"), instrument("isin"))
                    End If
                End If

                ' currency
                If instrument.ContainsKey("currency") AndAlso instrument("currency") <> "" Then
                    If instrument("currency").ToString().Length < 3 Then
                        PositionError("currency") = String.Format("The {0} {1} is formed by 3 characters", UCase("currency"), instrument("currency"))
                    End If
                Else
                    ' A missing currency rejects cash and other lines but not positions.
                    If structureOfPortfolio.EqualsIgnoreCase("Cash") Then
                        validCash = False
                        PositionError("currency") = String.Format("The {0} is mandatory to update a Cash line in a portfolio", UCase("currency"))
                    ElseIf structureOfPortfolio.EqualsIgnoreCase("Other") Then
                        validOther = False
                        PositionError("currency") = String.Format("The {0} is mandatory to update this line in a portfolio", UCase("currency"))

                    End If
                End If

                ' feed
                If instrument.ContainsKey("feed") Then
                    If Not IsNumeric(instrument("feed")) Then
                        PositionError("feed") = String.Format("The {0} number {1} has to be a numeric value", UCase("feed"), instrument("feed"))
                    End If
                End If

                ' avg_price
                If Line.ContainsKey("avg_price") Then
                    If Not IsNumeric(Line("avg_price")) Then
                        validInstrument = False
                        PositionError("avg_price") = String.Format("The {0} {1} has to be a numeric value", "AVG_PRICE", Line("avg_price"))
                    End If
                End If

                ' volume
                If Line.ContainsKey("volume") Then
                    If Not IsNumeric(Line("volume")) Then
                        validInstrument = False
                        PositionError("volume") = String.Format("The {0} {1} has to be a numeric value", UCase("volume"), Line("volume"))
                    End If
                End If

                ' Market
                If instrument.ContainsKey("market") AndAlso instrument("market") <> "" Then
                    ' The market is reported when shorter than 3 characters. For example, "12" is
                    ' numeric but still gets this message.
                    If instrument("market").ToString().Length < 3 Then
                        PositionError("market") = String.Format("The {0} {1} is formed by at least 3 characters", UCase("market"), instrument("market"))
                    End If
                End If

                ' Description
                If (instrument.ContainsKey("description") AndAlso instrument("description") = "") Or Not instrument.ContainsKey("description") Then
                    If structureOfPortfolio.EqualsIgnoreCase("Cash") Then
                        validCash = False
                        PositionError("description") = String.Format("The {0} is mandatory to update a Cash line in a portfolio", UCase("description"))
                    ElseIf structureOfPortfolio.EqualsIgnoreCase("Other") Then
                        validOther = False
                        PositionError("description") = String.Format("The {0} is mandatory to update this line in a portfolio", UCase("description"))

                    End If
                End If

                ' Value
                If (instrument.ContainsKey("value") AndAlso instrument("value") = "") Or Not instrument.ContainsKey("value") Then
                    If structureOfPortfolio.EqualsIgnoreCase("Cash") Then
                        validCash = False
                        PositionError("value") = String.Format("The {0} is mandatory to update a Cash line in a portfolio", UCase("value"))
                    ElseIf structureOfPortfolio.EqualsIgnoreCase("Other") Then
                        validOther = False
                        PositionError("value") = String.Format("The {0} is mandatory to update this line in a portfolio", UCase("value"))

                    End If
                End If

                'Item_type
                If (instrument.ContainsKey("type") AndAlso instrument("type") = "") Or Not instrument.ContainsKey("type") Then
                    If structureOfPortfolio.EqualsIgnoreCase("Other") Then
                        validOther = False
                        PositionError("item_type") = String.Format("The {0} is mandatory to update this line in a portfolio", UCase("item_type"))

                    End If
                End If

            Catch ex As Exception
                Log.Error("CheckDatas", ex)
            End Try
        End If
        Return PositionError
    End Function

    Private Sub ButtonDelete_Click(sender As Object, e As EventArgs) Handles ButtonDelete.Click

        ' With nothing selected there is nothing to delete, and the button states are only
        ' refreshed.
        If CustomLists.SelectedItems.Count() = 0 Then

            CheckEnableButtonStatus()

            Return

        End If

        Dim myPortfolio As String = CustomLists.SelectedItems(0).Text

        Dim mr As MessageReport = FormMain.InvoqueIfMessageBox("Do you want to delete the Portfolio """ + myPortfolio + """?", Windows.MessageBoxButton.OKCancel, "", Nothing, False)

        ' The portfolio is deleted only after the user confirms with OK.
        If mr = MessageReport.Ok Then

            Dim response As HttpResponseMessage = DeleteOnePortfolio(myPortfolio)

        End If

        ' Runs after a successful delete has removed the row, so Delete is disabled when no
        ' selection remains.
        CheckEnableButtonStatus()

    End Sub

    ''' <summary>
    ''' On success the list item whose key matches the named portfolio is removed from the list.
    ''' </summary>
    Private Function DeleteOnePortfolio(myPortfolio As String) As HttpResponseMessage

        Dim response As HttpResponseMessage = ClsLantetixPortfolios.DeletePortfolio(myPortfolio)

        ' On failure, the server's reason phrase is shown and the list is left unchanged. The
        ' response is returned so ButtonOK_Click can stop.
        If response.IsSuccessStatusCode Then

            ' remove PG from the listview
            CustomLists.Items.RemoveByKey(myPortfolio)

        Else

            FormMain.InvoqueIfMessageBox(String.Format("Portfolio ""{0}"" can't be deleted due to {1}", myPortfolio, response.ReasonPhrase), Windows.MessageBoxButton.OK, "", Nothing, False)


        End If

        Return response

    End Function

    ''' <summary>
    ''' The name must be non-empty, pass ModPeerGroup.IsValidPgName, and come with a currency other
    ''' than the blank row. A case-insensitive match with a listed portfolio asks to replace or
    ''' merge; the existing portfolio is deleted before the new one is uploaded.
    ''' </summary>
    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOK.Click


        Dim portfolioName As String = Me.Portfolio_name.Text

        Dim showDialog As Boolean
        Dim isPortfolioMerge As Boolean = False
        ' Left untyped and late-bound; it stays Nothing unless the user chooses to merge.
        Dim previousPortfolio

        If portfolioName <> "" Then
            If Not ModPeerGroup.IsValidPgName(Me.Portfolio_name.Text) Then
                FormMain.InvoqueIfMessageBox("Invalid portfolio name. Some characters are not allowed.", Windows.MessageBoxButton.OK, "https://helpcenter.example/excel-add-in/latest/", Nothing, False)
                Return
            End If

            If cmbCurrency.SelectedIndex = 0 Then
                FormMain.InvoqueIfMessageBox("You need to choose one currency for your portfolio.", Windows.MessageBoxButton.OK, "https://helpcenter.example/excel-add-in/latest/", Nothing, False)
                Return
            End If

            For i As Integer = 0 To Me.CustomLists.Items.Count - 1

                If portfolioName.EqualsIgnoreCase(CustomLists.Items(i).Text) Then
                    FormReplacePG.fromPortfolioForm = True
                    FormReplacePG.myPG = portfolioName

                    ' FormReplacePG is used through its default instance, with its two fields set
                    ' just before it is shown. Cancel aborts without changes.
                    If FormReplacePG.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                        Return
                    End If

                    ' For a merge, the existing content must be fetched before the delete below
                    ' removes it from the server.
                    If FormReplacePG.isPortfolioMerge Then
                        previousPortfolio = ClsLantetixPortfolios.Get1Portfolio(myJob, portfolioName)
                        isPortfolioMerge = True
                    End If

                    Dim response As HttpResponseMessage = DeleteOnePortfolio(portfolioName)

                    ' DeleteOnePortfolio has already shown the failure message, so nothing is
                    ' uploaded.
                    If Not response.IsSuccessStatusCode Then
                        ' usless normally
                        Return
                    End If

                    Exit For

                End If

            Next
        Else
            FormMain.InvoqueIfMessageBox("Your portfolio's name can not be empty.", Windows.MessageBoxButton.OK, "https://helpcenter.example/excel-add-in/latest/", Nothing, False)
            Return
        End If

        ' An unknown code returns Nothing, which skips the upload and leaves the dialog open.
        Dim selectedCurrency As CurrencyItem = CurrencyItem.getCurrencyItemBycode(cmbCurrency.SelectedValue)

        showDialog = Not IsNothing(selectedCurrency)

        If showDialog Then

            ' The field arrays are passed in, and for a merge GetFinalJSON appends the existing
            ' server lines to them.
            Me.GetFinalJSON(PortfolioPositions, portfolioName, selectedCurrency.Code, previousPortfolio)

            Dim portfolioRet As HttpResponseMessage
            Dim NumRetry As Integer = 0

            ' Attempts are made at NumRetry 0, 1, 2 and 3, so at most 4 uploads with a 500 ms
            ' blocking pause after each failure. After the fourth failure NumRetry reaches 4 and
            ' the loop ends.
            Do

                portfolioRet = ClsLantetixPortfolios.UploadPortfolio(portfolioJSON)

                If portfolioRet.IsNotNothing AndAlso portfolioRet.IsSuccessStatusCode Then

                    Exit Do

                End If

                Sleep(500)
                NumRetry += 1

            Loop While NumRetry <= 3 'Max 3 retries

            Dim update As String = "uploaded"

            If portfolioRet.IsNotNothing AndAlso portfolioRet.IsSuccessStatusCode Then

                ' On success, an event is logged to the server and a 3-second notification is
                ' shown.
                SendLogToServer("EXCEL_UploadPortfolio", "Portfolio_Name :" & portfolioName, "")
                ShowNotifyMessage(String.Format("Portfolio ""{0}"" {1} with {2} instruments!", portfolioName, update, numInstrument), 3000)

            Else
                FormMain.InvoqueIfMessageBox(String.Format("Portfolio ""{0}"" can not be {1} due to {2}", portfolioName, update, If(portfolioRet.IsNotNothing, portfolioRet.ReasonPhrase, "no response")), Windows.MessageBoxButton.OK, "", Nothing, False)

                ' On failure, the job is marked cancelled after the message.
                myJob.OutputCancel("", False)

            End If

            ' avoid another click to OK resulting in a create too while the first is at work
            Me.Close()

        End If

    End Sub

    ''' <summary>
    ''' The built request looks like {"request_data":"Pass
    ''' through","md_save_user_list_request":{list, is_portfolio:true, currency, positions?, cash?,
    ''' other?}}. A section is added only when new or existing lines exist for it.
    ''' </summary>
    Private Sub GetFinalJSON(ByRef PortfolioPositions As JArray, listName As String, currencyCode As String, previousPortfolio As Object)

        portfolioJSON = New JObject

        Dim listInstrument As New Dictionary(Of [String], Object)()
        Dim listRequest As New Dictionary(Of [String], Object)()

        ' These stay Nothing unless a merge supplied the portfolio from md_get_user_list_response.
        Dim existingPositions, existingPositionsCashs, existingPositionsOthers As JArray
        If previousPortfolio IsNot Nothing Then
            existingPositions = previousPortfolio("md_get_user_list_response")("positions")
            existingPositionsCashs = previousPortfolio("md_get_user_list_response")("cash")
            existingPositionsOthers = previousPortfolio("md_get_user_list_response")("other")
        End If

        listInstrument.Add("request_data", "Pass through")

        listRequest.Add("list", listName)
        listRequest.Add("is_portfolio", True)
        listRequest.Add("currency", currencyCode)

        If (PortfolioPositions.Count <> 0) Or (existingPositions IsNot Nothing AndAlso existingPositions.Count <> 0) Then
            If existingPositions IsNot Nothing AndAlso existingPositions.Count <> 0 Then
                ' JArray.Merge defaults to concatenating arrays, so the new lines come first and
                ' the existing ones follow.
                PortfolioPositions.Merge(existingPositions)
            End If

            listRequest.Add("positions", PortfolioPositions)
        End If

        If (PortfolioCashes.Count <> 0) Or (existingPositionsCashs IsNot Nothing AndAlso existingPositionsCashs.Count <> 0) Then
            If existingPositionsCashs IsNot Nothing AndAlso existingPositionsCashs.Count <> 0 Then
                PortfolioCashes.Merge(existingPositionsCashs)
            End If
            listRequest.Add("cash", PortfolioCashes)
        End If


        If (PortfolioOthers.Count <> 0) Or (existingPositionsOthers IsNot Nothing AndAlso existingPositionsOthers.Count <> 0) Then
            If existingPositionsOthers IsNot Nothing AndAlso existingPositionsOthers.Count <> 0 Then
                PortfolioOthers.Merge(existingPositionsOthers)
            End If
            listRequest.Add("other", PortfolioOthers)
        End If


        listInstrument.Add("md_save_user_list_request", listRequest)

        ' FromObject serializes the nested dictionaries; the JArrays go in as JSON arrays.
        portfolioJSON = JObject.FromObject(listInstrument)

    End Sub

    ''' <summary>
    ''' Keeps the name box, list selection and buttons consistent. Clearing a selection raises
    ''' SelectedIndexChanged, and setting the name raises TextChanged, both of which call back into
    ''' this method with the new state.
    ''' </summary>
    Private Sub CheckEnableButtonStatus()

        If Me.Portfolio_name.Text <> "" Then
            Me.ButtonOK.Enabled = True

            ' Typing a name while a list item is selected deselects it, so OK targets the typed
            ' name.
            If Me.Portfolio_name.Focused AndAlso Me.CustomLists.SelectedItems.Count >= 1 Then
                Me.CustomLists.SelectedItems(0).Selected = False
            End If

        End If

        If Me.CustomLists.SelectedItems.Count >= 1 Then

            ' Only a selection made in the list copies the name, so a programmatic selection does
            ' not overwrite the box.
            If Me.CustomLists.Focused Then
                Me.Portfolio_name.Text = Me.CustomLists.SelectedItems(0).Text
            End If

            ' When no currency is shown, the selected portfolio is fetched from the server on the
            ' UI thread to read its currency.
            If cmbCurrency.Text.IsEmpty Then
                ' this listing so doesn't have the portfolios values
                Dim previousPortfolio = ClsLantetixPortfolios.Get1Portfolio(myJob, Me.CustomLists.SelectedItems(0).Text)
                Dim currencyPortfolio = previousPortfolio("md_get_user_list_response")("currency")
                DisplayCurrency(currencyPortfolio)
            End If

            Me.ButtonOK.Enabled = True
            Me.ButtonDelete.Enabled = True

        Else
            'fix bug screen freeze with the [Update] button
            Me.ButtonOK.Enabled = Me.Portfolio_name.Text <> ""
            Me.ButtonDelete.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Example: currencies in the order LOC, EUR, USD with currency "usd". LOC is skipped, EUR
    ''' raises index to 2, and USD matches, giving index 2, which is the USD row after the blank row
    ''' and EUR. An empty code leaves the selection as it is.
    ''' </summary>
    Private Sub DisplayCurrency(currency As String)
        If currency <> "" Then
            Dim index As Integer = 1

            ' index counts the blank row and the listed entries of currencies before the match.
            ' When none matches, index reaches the row count of the combo and falls back to 0, the
            ' blank row.
            For Each cur In currencies

                If cur.Key.EqualsIgnoreCase("LOC") Then
                    Continue For
                ElseIf Not cur.Key.EqualsIgnoreCase(currency) Then
                    index += 1
                Else
                    Exit For
                End If

            Next

            If index >= cmbCurrency.Items.Count Then
                index = 0
            End If

            cmbCurrency.SelectedIndex = index

        End If
    End Sub

    ''' <summary>
    ''' Each key press in the name box re-evaluates the buttons.
    ''' </summary>
    Private Sub Portfolio_name_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        CheckEnableButtonStatus()

    End Sub

    Private Sub Portfolio_name_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        CheckEnableButtonStatus()

    End Sub

    Private Sub Portfolio_name_ModifiedChanged(sender As System.Object, e As System.EventArgs)

        IsListView1LastControl = False

    End Sub

    Private Sub Portfolio_name_LostFocus(sender As System.Object, e As System.EventArgs)

        IsListView1LastControl = False

    End Sub

    Private Sub CustomLists_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CustomLists.SelectedIndexChanged

        CheckEnableButtonStatus()

    End Sub

    ''' <summary>
    ''' A double-click runs OK. The click has already copied the item's name into the box, so OK
    ''' then asks about replacing that portfolio.
    ''' </summary>
    Private Sub CustomLists_DoubleClick1(sender As System.Object, e As System.EventArgs) Handles CustomLists.DoubleClick

        ButtonOK.PerformClick()

    End Sub

    Private Sub CustomLists_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CustomLists.LostFocus

        IsListView1LastControl = True

    End Sub


    Private Sub FormPortfolio_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown


        ' Enter runs OK, and SuppressKeyPress keeps the key from reaching the focused control.
        If e.KeyData = Keys.Enter Then

            ButtonOK.PerformClick()
            e.SuppressKeyPress = True

            Return

        End If

        If e.KeyData = Keys.Escape Then

            ' Setting DialogResult on a modal dialog closes it with Cancel.
            DialogResult = DialogResult.Cancel

            Return

        End If

    End Sub

    Private Sub Portfolio_name_TextChanged(sender As System.Object, e As System.EventArgs) Handles Portfolio_name.TextChanged

        CheckEnableButtonStatus()

    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub
End Class
