' Loads report data from the server into a ClsQuickReport in two phases. LoadData first sends one
' or more "set" requests that register field ids and company codes, split into chunks so that no
' request goes past UserProfile.MaxUrlLength. It then sends an "export" request and passes the
' two-column result to LoadDataBlock. LoadDataBlock reads the rows in order, and company-code
' (20000) and year/report (11603) rows set the context for every later row. Each value is routed
' into SingleDataCollection, YearDataCollection or InterimDataCollection under a key made of the
' company code followed by the field id.
Option Strict Off
Option Explicit On

Imports System.Globalization
Imports Lantetix.Excel.Common.Business
Imports log4net

Module ModLoad
	''' <summary>
	''' Status codes that arrive in column 0 of server rows in place of a field id; LoadDataBlock
	''' compares each numeric code against them.
	''' </summary>
	Public Const EFCODE_STATUS_OK As Integer = 0 ' All RIGHT
	Public Const EFCODE_STATUS_NOTPERMITED As Integer = -9 'No Efcode Permit
	Public Const EFCODE_STATUS_UNKNOWN As Integer = -7 'Unknow EfCode
    Public Const EFCODE_STATUS_CHANGED As Integer = -12 'Changed EfCode
	Public Const EFFIELD_NOTPERMITED As Integer = -8 'No FIELD Code Permissiion

	''' <summary>
	''' Cached scale factor, zero until first read; CalculateAlpha clamps it to at least 1.
	''' </summary>
	Private _alpha As Double
    Private ReadOnly Log As ILog = LogManager.GetLogger("ModLoad")

    Public ReadOnly Property AlphaResolution As Double
        Get
            ' After the first computation _alpha is never below 1, so it is computed only on the
            ' first read and later changes to the form width are not picked up.
            If _alpha<1 Then CalculateAlpha()
            Return _alpha
        End Get
    End Property

    Private Sub CalculateAlpha()
        ' Ratio of the main form width to 647, floored at 1: a width of 1294 gives 2.0, and a
        ' width of 500 gives 0.77, which is raised to 1.
        _alpha = FormMain.Width / 647
        Dim alpha0 As Double = 1
		If _alpha < alpha0 Then
			_alpha = alpha0
		End If
	End Sub


	''' <summary>
	''' Builds the always-sent field list as ids joined by "_". It starts with "11603" so there is
	''' no leading separator, and LoadData appends "_" plus each further id to it. The same id can
	''' appear twice, for example 20002 in both the base set and master mode.
	''' </summary>
	Private Function GetMinFieldIds(ByRef TI As ClsQrOption) As String
		Dim strGetMinFieldIds, MinFieldIds As String

		strGetMinFieldIds = "" 'reset
		'ajout 11603, 11821 et QUOFYE
		MinFieldIds = "11603" 'Company Date
		MinFieldIds = MinFieldIds & "_20002" 'Ticker Company
		MinFieldIds = MinFieldIds & "_20017" 'Ticker Exchange
		MinFieldIds = MinFieldIds & "_20046" 'Ticker Exch code
		MinFieldIds = MinFieldIds & "_51601" 'EFF Date

		MinFieldIds = MinFieldIds & "_53002" 'Instrument code

        ' Master mode adds identification, geography and instrument fields on top of the base set.
        If TI.IsMasterMode Then
            Const FieldList As Integer = 11610
            'Basic identfification
            MinFieldIds = MinFieldIds & "_11600" 'EfCode
            MinFieldIds = MinFieldIds & "_11601" 'Company name
            MinFieldIds = MinFieldIds & "_11602" 'Title
            MinFieldIds = MinFieldIds & "_11605" 'Sub Title
            MinFieldIds = MinFieldIds & "_11606" 'Short Name
            MinFieldIds = MinFieldIds & "_11607" 'Custom Name
			' FieldList is the constant 11610, so this block always runs.
			If FieldList >= 11610 Then
				'Sector Classification
				MinFieldIds = MinFieldIds & "_11610" 'Country
				MinFieldIds = MinFieldIds & "_11611" 'Region
				MinFieldIds = MinFieldIds & "_11612" 'Continent
				MinFieldIds = MinFieldIds & "_11619" 'Sub Region
			End If
			'Instrument Identification
			MinFieldIds = MinFieldIds & "_20001" 'SEDOL
			MinFieldIds = MinFieldIds & "_20002" 'Ticker
			MinFieldIds = MinFieldIds & "_20003" 'ISIN
			MinFieldIds = MinFieldIds & "_20004" 'CUSIP
			MinFieldIds = MinFieldIds & "_20005" 'Instrument name
			MinFieldIds = MinFieldIds & "_20006" 'GSECNAME
			MinFieldIds = MinFieldIds & "_20007" 'Instrument name local
            MinFieldIds = MinFieldIds & "_20016" 'Trade currency
            MinFieldIds = MinFieldIds & "_20017" 'Exchange
            MinFieldIds = MinFieldIds & "_20018" 'Exchange Code
			MinFieldIds = MinFieldIds & "_20020" 'Quotetype
			MinFieldIds = MinFieldIds & "_20021" 'Last trading date


        End If

        If TI.RequestedFieldANA Then
            MinFieldIds = MinFieldIds & "_11600" 'EfCode
            MinFieldIds = MinFieldIds & "_11601" 'Company name
        End If
		If TI.RequestedFieldEFF Then
			MinFieldIds = MinFieldIds & "_51600" 'EfCode
			MinFieldIds = MinFieldIds & "_51601" 'Date
        End If
        If TI.RequestedFieldEFL Then
            MinFieldIds = MinFieldIds & "_61600" 'EfCode
            MinFieldIds = MinFieldIds & "_61601" 'Date
            MinFieldIds = MinFieldIds & "_61603" 'Date
        End If
        If TI.RequestedFieldMST Then
			MinFieldIds = MinFieldIds & "_11606" 'Short Name
			MinFieldIds = MinFieldIds & "_11601" 'Company name
		End If
		If TI.RequestedFieldJCF Then
			MinFieldIds = MinFieldIds & "_11701" 'Date
			MinFieldIds = MinFieldIds & "_11725" 'Comment
		End If
		If TI.RequestedFieldReutersEst Then
			MinFieldIds = MinFieldIds & "_11731" 'Date
			MinFieldIds = MinFieldIds & "_11755" 'Comment
		End If
		' Fiscal year end is added whatever options are set, after the option-dependent groups
		' above.
		MinFieldIds = MinFieldIds & "_11821" 'Fiscal Year End
		If TI.RequestedFieldQUOFYE Then
			MinFieldIds = MinFieldIds & "_11839" 'gestion global ou par instrument
			MinFieldIds = MinFieldIds & "_51601" 'strategie EXE
		End If

        If TI.RequestedFieldReuters Then
            MinFieldIds = MinFieldIds & "_11616" 'RNAME
            MinFieldIds = MinFieldIds & "_11615" 'Identcode
        End If
        If TI.RequestedFieldBNPP Then
			MinFieldIds = MinFieldIds & "_70018" '37B
			MinFieldIds = MinFieldIds & "_70009"
		End If
		If TI.RequestedFieldBNL Then
			MinFieldIds = MinFieldIds & "_70087" '37B
			MinFieldIds = MinFieldIds & "_70101" '39A
		End If
		If TI.RequestedFieldSG Then
			MinFieldIds = MinFieldIds & "_49019" 'RegionalBench
			MinFieldIds = MinFieldIds & "_49391" 'SecurityBench
		End If

		strGetMinFieldIds = MinFieldIds

		Return strGetMinFieldIds
	End Function

	''' <summary>
	''' Stores one field of one company under the key CurrEfCode &amp; CurrFieldId, so company "ABC"
	''' with field "20005" gives "ABC20005". On first sight, IsYearDep 0 stores a single value;
	''' otherwise the value is stored for CurrentYear, and nothing is stored while the year is -1.
	''' </summary>
	Private Sub AddFieldToYearDataCollection(ByRef myQR As ClsQuickReport, ByVal IsYearDep As Integer, ByVal CurrEfCode As String, ByVal CurrFieldId As String, ByRef CurrentValue As Object, ByVal CurrentYear As Integer)
		Dim myFieldData As ClsFieldData
		Dim idx As String

		idx = CurrEfCode & CurrFieldId
		If Not myQR.YearDataCollection.Contains(idx) Then 'not yet collected
			myFieldData = New ClsFieldData
			myFieldData.ClsFieldData_SetInfo(CurrEfCode, CurrFieldId)
			If IsYearDep = 0 Then
				myFieldData.ClsFieldData_SetValue(CurrentValue)
			Else
				If CurrentYear <> -1 Then
					myFieldData.ClsFieldData_SetYearValue(CurrentYear, CurrentValue)
				End If
			End If
			' Any error raised by Add is ignored, in which case the new entry is not kept.
			On Error Resume Next
			myQR.YearDataCollection.Add(myFieldData, idx) 'Add with Key
			On Error GoTo 0
		Else
			myFieldData = myQR.YearDataCollection.Item(idx)
			' Field 11603 is handled as year-dependent on repeat sightings even when it was added
			' with IsYearDep 0. Under Option Strict Off the string id is compared numerically.
			' LoadDataBlock adds 11603 with year -1, so a repeated company row stores nothing
			' here.
			If IsYearDep > 0 Or CurrFieldId = 11603 Then
				If CurrentYear <> -1 Then
					myFieldData.ClsFieldData_SetYearValue(CurrentYear, CurrentValue)
				End If
			Else
				' A non-year-dependent field seen twice with different values reports error 5687,
				' and the later value then overwrites the earlier one.
				If myFieldData.ClsFieldData_GetValue() <> CurrentValue Then
                    EfInternalError(5687, " FieldId : " & idx & " --Val1 : " & CurrentValue & " --Val2 : " & myFieldData.ClsFieldData_GetValue(), True)
				End If
				myFieldData.ClsFieldData_SetValue(CurrentValue)
			End If
		End If
	End Sub
    ''' <summary>
    ''' Interim counterpart of AddFieldToYearDataCollection, using the same company-plus-field key.
    ''' Year-dependent values, and 11603, are stored per report label through SetInterimValue, which
    ''' also receives the report. No error trap surrounds Add here, so a failing Add propagates to
    ''' the caller.
    ''' </summary>
    Private Sub AddFieldToInterimDataCollection(ByRef myQr As ClsQuickReport, ByVal yeardep As Integer, ByRef CurrEfCode As String, ByRef CurrFieldId As String, ByRef CurrentValue As Object, ByRef CurrentReport As String)
        Dim myfielddata As ClsFieldInterimData
        Dim idx As String

        idx = CurrEfCode & CurrFieldId

        If myQr.InterimDataCollection.Contains(idx) Then 'Already Collected
            myfielddata = myQr.InterimDataCollection.Item(idx)
            If (yeardep > 0) Or (CurrFieldId = 11603) Then
                myfielddata.clsFieldInterimData_SetInterimValue(myQr, CurrentReport, CurrentValue)
            Else
                ' Same consistency rule as the yearly case: conflicting repeat values report 5690,
                ' and the last value wins.
                If myfielddata.clsFieldInterimData_GetValue() <> CurrentValue Then
                    EfInternalError(5690, "non consistant Multiple entry", True)
                End If
                myfielddata.clsFieldInterimData_SetValue(CurrentValue)
            End If
        Else
            myfielddata = New ClsFieldInterimData
            myfielddata.clsFieldInterimData_SetInfo(CurrEfCode, CurrFieldId)
            If yeardep = 0 Then
                myfielddata.clsFieldInterimData_SetValue(CurrentValue)
            Else
                myfielddata.clsFieldInterimData_SetInterimValue(myQr, CurrentReport, CurrentValue)
            End If
            myQr.InterimDataCollection.Add(myfielddata, idx)
        End If

    End Sub
	''' <summary>
	''' Sends the chunked "set" requests, then repeats the "export" request until LoadDataBlock
	''' stops returning -10. Afterwards it prepares the interim report list. mySID is created when
	''' Nothing, and because it is passed ByRef the caller receives that instance.
	''' </summary>
	Public Sub LoadData(ByRef myQR As ClsQuickReport, ByRef mySID As ClsSID)

		Dim CurrFieldId As String = Nothing
		Dim myQResults As Object = Nothing
		Dim i, n As Integer
        Dim SidSite As String
		Dim LoadRequest As String
		Dim ListCpysStr As String
		Dim FieldListStr As String
		Dim FirstPass As Boolean
		Dim IsMaxUrlLength As Boolean
		Dim Status As Integer
        Dim exportCurrencyOption As String = ""
		Dim FileTitleString As String

        Try

            ' Cancellation is checked before any server traffic.
            If CancelPending Then
                Throw New ClsSydatixException(ClsSydatixException.ErrId.QueryCancelled)
            End If

			If IsNothing(mySID) Then
				mySID = New ClsSID 'Create a new SID
			End If

			' Every request below carries this SID, and an empty SID aborts the load.
			SidSite = mySID.GetSID()
			If SidSite = "" Then
				Throw New ClsSydatixException("4523 - Cannot retrieve SID from server !")
			End If

			If IsNothing(myQR.QrFieldListUnique) Then
				Throw New ClsSydatixException("4635 - No field set!")
			End If

			If myQR.QrFieldListUnique.Count = 0 Then
				Throw New ClsSydatixException("4638 - No field set!")
			End If

			' Fresh collections for each load, so data from an earlier run cannot mix with this
			' one.
			myQR.EfcodeReceivedList = New Collection
			myQR.CodeCompaniesChanged = New Collection
			myQR.YearDataCollection = New Collection
            myQR.InterimDataCollection = New Collection
            myQR.SingleDataCollection = New Collection

			'Add Option for load data only on WVB IDS
			If Not myQR.QrOptions Is Nothing Then
				If myQR.QrOptions.CompanyReference <> "" Then
					If myQR.QrCompanyListUnique.Count > 0 Then
						EfInternalError(5697, "QrCompanyListUnique shoulb be empty !", True)
					End If
					myQR.WVB_IDS_SetOneCpy(myQR.QrOptions.CompanyReference)
				End If
			End If

			FirstPass = True

            'Load data
			'------------------------------
			i = 1 'First Cpy position (dbg not zero)
			n = 0 'First index in requesting fields (Dbg not zero)
			FieldListStr = ""
GetDataByChunck:
			IsMaxUrlLength = False
			ListCpysStr = ""
            ' Only the very first chunk is seeded with the minimum field set; later chunks start
            ' with an empty field list.
            If ((n = 0) And (FieldListStr = "")) Then
                FieldListStr = GetMinFieldIds(myQR.QrOptions) 'FULL DEFAULT LOAD (MIN FIELD SET)
            Else
                FieldListStr = ""
            End If
GetFieldId:
            ' Field loop: ids that fail IsValidField are skipped, and virtual fields are never
            ' sent. Every other id is appended until the string passes MaxUrlLength.
            If myQR.QrFieldListUnique.Count > n Then
                ' For formats 1-6 and 100, items may be ClsFieldInfo objects or plain values, and
                ' a non-numeric id is treated as not virtual without any exception.
                If myQR.QrOptions.QrFormatReport = 1 Or myQR.QrOptions.QrFormatReport = 2 Or myQR.QrOptions.QrFormatReport = 3 Or myQR.QrOptions.QrFormatReport = 4 Or myQR.QrOptions.QrFormatReport = 5 Or myQR.QrOptions.QrFormatReport = 6 Or myQR.QrOptions.QrFormatReport = 100 Then
                    If TypeOf myQR.QrFieldListUnique.Item(n + 1) Is ClsFieldInfo Then
                        CurrFieldId = myQR.QrFieldListUnique.Item(n + 1).InFieldIdStr()
                    Else
                        CurrFieldId = CStr(myQR.QrFieldListUnique.Item(n + 1))
                    End If
                    If Not IsValidField(CurrFieldId) Then
                        n = n + 1
                        GoTo GetFieldId
                    End If
                    Dim isVirtualField As Boolean = False
                    Try
                        Dim intCurrFieldId As Integer
                        If Int32.TryParse(CurrFieldId, intCurrFieldId) Then
                            isVirtualField = ModVirtualFields.isVirtualField(intCurrFieldId)
                        End If
                    Catch ex As Exception
                        Log.Warn("isVirtualField(" & CurrFieldId & ")", ex)
                    End Try
                    If Not isVirtualField Then 'Add Virtual Fields to query
                        ' The length is checked before appending, so a chunk can go past the limit
                        ' by one id. n is not advanced, so this field opens the next chunk.
                        If Len(FieldListStr) > ModInit.UserProfile.MaxUrlLength Then 'size limit reached
                            IsMaxUrlLength = True
                            GoTo ManageRequest
                        End If
                        FieldListStr = FieldListStr & "_" & CurrFieldId
                    End If
                Else
                    ' In other report formats each item is converted directly with CStr.
                    CurrFieldId = CStr(myQR.QrFieldListUnique.Item(n + 1))
                    If Not IsValidField(CurrFieldId) Then
                        n = n + 1
                        GoTo GetFieldId
                    End If
                    Dim isVirtualField As Boolean = False
                    Try
                        ' A non-numeric id makes CInt throw; the error is logged as a warning and
                        ' the field counts as not virtual.
                        isVirtualField = ModVirtualFields.isVirtualField(CInt(CurrFieldId))
                    Catch ex As Exception
                        Log.Warn("isVirtualField(" & CurrFieldId & ")", ex)
                    End Try
                    If Not isVirtualField Then 'Add Virtual Fields to query
                        If Len(FieldListStr) > ModInit.UserProfile.MaxUrlLength Then 'size limit reached
                            IsMaxUrlLength = True
                            GoTo ManageRequest
                        End If
                        FieldListStr = FieldListStr & "_" & CurrFieldId
                    End If
                End If
                n = n + 1
                GoTo GetFieldId
            End If
GetCompany:
			' Company loop: a chunk that hit the limit during the field loop goes out with no
			' companies. When companies run out, whatever has been gathered is sent.
			If IsMaxUrlLength Or (i > myQR.QrCompanyListUnique.Count) Then
				GoTo ManageRequest
			End If
			' In list mode the request names a peer group or index instead of listing companies.
			If myQR.QrOptions.QRListActivated Then
				GoTo ManageRequest
			End If
			If myQR.QrCompanyListUnique.Count >= 1 Then
				If ListCpysStr <> "" Then
					ListCpysStr = ListCpysStr & "_" & myQR.QrCompanyListUnique.Item(i)
				Else
					ListCpysStr = myQR.QrCompanyListUnique.Item(i)
				End If
				' i is advanced before the length check, so the company that pushes the request
				' over the limit is still sent in this chunk.
				i = i + 1 '
				If Len(ListCpysStr) + Len(FieldListStr) > ModInit.UserProfile.MaxUrlLength Then
					IsMaxUrlLength = True
					GoTo ManageRequest
				End If
            End If
            GoTo GetCompany

ManageRequest:
            ' Requete de remplissage
            LoadRequest = ModInit.UserProfile.RootUrl & "sembis?cmd=set&sid=" & SidSite
            ' clean=true is sent only on the first chunk, so later chunks add to what the server
            ' already holds.
            If FirstPass Then
                LoadRequest = LoadRequest & "&clean=true"
                FirstPass = False
            End If
            If FieldListStr <> "" Then
                LoadRequest = LoadRequest & "&f=" & FieldListStr
            End If
            ' List mode priority: explicit peer group, then index (URL-encoded), then default peer
            ' group. The default group's dpg1, dpg3 or dpg4 flag comes from the International,
            ' Regional and Domestic options, checked in that order.
            If (myQR.QrOptions.QRListActivated) Then
                If myQR.QrOptions.QRListPeerGroup <> "" Then
                    LoadRequest = LoadRequest & "&pg=" & myQR.QrOptions.QRListPeerGroup
                ElseIf myQR.QrOptions.QRListIndex <> "" Then
                    LoadRequest = LoadRequest & "&idx=" & ModCommon.EncodeURL(myQR.QrOptions.QRListIndex, True)

                ElseIf myQR.QrOptions.QRListDefaultPG <> "" Then
                    LoadRequest = LoadRequest & "&c=" & myQR.QrOptions.QRListDefaultPG
                    If myQR.QrOptions.InternationalPG Then
                        LoadRequest = LoadRequest & "&dpg1=" & myQR.QrOptions.QRListDefaultPG
                    ElseIf myQR.QrOptions.RegionalPG Then
                        LoadRequest = LoadRequest & "&dpg3=" & myQR.QrOptions.QRListDefaultPG
                    ElseIf myQR.QrOptions.DomesticPG Then
                        LoadRequest = LoadRequest & "&dpg4=" & myQR.QrOptions.QRListDefaultPG
                    Else
                        EfInternalError(3413, "unknown Peergroup mode !", True)
                    End If
                Else
                    EfInternalError(3412, "unknown ListActivated mode !", True)
                End If
            Else
                If ListCpysStr <> "" Then
                    LoadRequest = LoadRequest & "&c=" & ListCpysStr
                End If
            End If

            ' Requete de remplissage : gestion des archives par defaut
            Status = GetDataFromServer(LoadRequest, myQResults)
            ' A negative status ends the load with the message from GetQueryError.
            If Status < 0 Then 'Missing SID or Time Out
                Throw New ClsSydatixException(GetQueryError(Status))
            End If

            ' Loops while the last chunk was cut short. IsMaxUrlLength is reset at
            ' GetDataByChunck, so the chunk that completes without hitting the limit is the last
            ' one.
            If IsMaxUrlLength Then 'begin by a poor operator
                GoTo GetDataByChunck
            End If

			myQR.DataInfo = New ClsDataInfo

			' FromYear 3000 together with ToYear 0 means no range was set. The default then covers
			' the current year and the three before it.
			If ((myQR.QrOptions.FromYear = 3000) And (myQR.QrOptions.ToYear = 0)) Then
				myQR.QrOptions.FromYear = Today.Year - 3
				myQR.QrOptions.ToYear = Today.Year
			End If

			FileTitleString = ""
            ' Requete d'export
            If ModInit.UserProfile.IsPremium Or ModInit.UserProfile.IsAnalyst Then
                FileTitleString = "&from=" & myQR.QrOptions.FromYear - 5
            Else
                If myQR.QrOptions.FromYear < Now.Year - 6 Then
                    myQR.QrOptions.FromYear = Now.Year - 6
                End If
                FileTitleString = "&from=" & myQR.QrOptions.FromYear - 1
            End If

            ' efrom is sent only when EFromYear is still 0. It is stored as FY0 - 1, so later
            ' loads with the same options skip this parameter.
            If myQR.QrOptions.EFromYear = 0 Then
                myQR.QrOptions.EFromYear = UserProfile.GetFY0() - 1
                FileTitleString = FileTitleString & "&efrom=" & CStr(myQR.QrOptions.EFromYear)
            End If
            Dim LoadReq As String = ""
            ' The upper year bound is omitted in best-year pivot mode and in master mode.
            If Not myQR.QrOptions.QRBestYearPivot And Not myQR.QrOptions.IsMasterMode Then LoadReq = "&to=" & myQR.QrOptions.ToYear

			' An interim start year is sent only when interim data is shown and a year below 3000
			' is set.
			If ((myQR.QrOptions.DisplayInterimData = True) And (myQR.QrOptions.DlgIFromYear < 3000)) Then
				FileTitleString = FileTitleString & "&ifrom=" & CStr(myQR.QrOptions.DlgIFromYear)
			End If

            ' LOCAL requests curtable=yes; any other setting passes the currency code itself.
            If myQR.QrOptions.CurrencyToDisplay <> "LOCAL" Then
                exportCurrencyOption = "&curtable=" & myQR.QrOptions.CurrencyToDisplay
            Else
                exportCurrencyOption = "&curtable=yes"
            End If
            ' Export request: SID, year bounds, currency table, a company range taken from
            ' WebNbCompanies, and backdays.
            LoadRequest = ModInit.UserProfile.RootUrl & "sembis?cmd=export&sid=" & SidSite & FileTitleString & LoadReq & exportCurrencyOption & "&range=" & ModInit.UserProfile.WebNbCompanies

			LoadRequest = LoadRequest & "&backdays=" & CStr(myQR.QrOptions.BackDays)
GetDataBlock:
            ' When LoadDataBlock returns -10, the same export request is sent again and parsed
            ' from its first row. The collections are not cleared in between, so rows stored
            ' before the -10 remain.
            Status = GetDataFromServer(LoadRequest, myQResults)
            If Status < 0 Then 'Missing SID or Time Out
                Throw New ClsSydatixException(GetQueryError(Status))
            End If

            Dim loadDataResult As Integer = LoadDataBlock(myQR, myQResults)

            If loadDataResult = -10 Then GoTo GetDataBlock

        Catch ex As ClsSydatixException
            ' Known errors are logged and reported as 4214 with the last status and request, then
            ' passed on.
            Log.Error("LoadData", ex)
            EfInternalError(4214, "GetDataFromServer() error n°" & CStr(Status) & " Request : " & LoadRequest, True)
            Throw ex
        Catch ex As Exception
            ' Any other exception is logged and wrapped in a ClsSydatixException carrying its
            ' message.
            Log.Error("LoadData", ex)
            Throw New ClsSydatixException("LoadData() " & ex.Message)
        End Try

		' After a successful load with interim display, the latest interim report seen sets the
		' requested report list. "Q" selects quarterly periods, and any other output column
		' selects "S".
		If myQR.QrOptions.DisplayInterimData And myQR.DataInfo.HasInterimMaxReport.Year > 1900 Then
			FileTitleString = "S"
			If myQR.QrOptions.DlgIOutputColumn = "Quarters" Then FileTitleString = "Q"
			myQR.QrOptions.initListReportsRequested(myQR.DataInfo.HasInterimMaxReport.GetReportingPeriod(FileTitleString))
		End If

	End Sub
    ''' <summary>
    ''' DataRange is a two-column array: column 0 holds a field id or status code, and column 1
    ''' holds the value. Returns 0 (Nothing as Integer) once every row is read, or -10 as soon as a
    ''' -10 code row appears.
    ''' </summary>
    Private Function LoadDataBlock(ByVal myQR As ClsQuickReport, ByRef DataRange As Object) As Integer

		Dim CurrentYear As Integer
		Dim CurrEfCode As String
		Dim islastrow As Integer
		Dim k As Integer
		Dim EfCode As Object
		Dim CurrentReport As String
		Dim Value As Object
        Dim IsFieldOnQR As Boolean
		Dim DefaultFieldTag As Integer
        DefaultFieldTag = 0

		If CancelPending Then
			Throw New ClsSydatixException(ClsSydatixException.ErrId.QueryCancelled)
		End If

        Try
            ' islastrow is the highest row index, and a second-dimension upper bound of 1 means
            ' exactly columns 0 and 1.
            islastrow = UBound(DataRange, 1)
            If UBound(DataRange, 2) <> 1 Then
                EfInternalError(5711, "Server return should be a two columns array !", True)
                Throw New ClsSydatixException("5711 - Server return should be a two columns array !")
            End If

			'Return for Alpha if no Data returned by the server
			'-----------------------------------------------------------------------
			If islastrow = 0 Or DataRange(0, 1) = "NO DATA" Then 'Null array
				Throw New ClsSydatixException(False, "No Data : Empty List or Peer Group !")
			End If

            Try
                DefaultFieldTag = CInt(DataRange(islastrow - 1, 0))
            Catch ex As Exception
                Log.Error("LoadDataBlock", ex)
                EfInternalError(2392, ex.Message & vbNewLine & ex.StackTrace, True)
            End Try

				' Parser context: year -1 and an empty report mean no year or report yet, and an
				' empty company code means no company block has started.
				CurrentYear = -1
				CurrEfCode = ""
				CurrentReport = ""

                For k = 0 To islastrow
                    ' Window messages are processed on every row, so the UI keeps responding
                    ' during long results.
                    System.Windows.Forms.Application.DoEvents()
                    EfCode = Trim(CStr(DataRange(k, 0)))
                    Value = Trim(CStr(DataRange(k, 1)))
                    ' Value is always a String at this point, so every "@" in a value becomes "a".
                    If TypeOf Value Is String Then Value = Value.ToString.Replace("@", "a")

                    ' Non-numeric codes are stored as single values keyed by the current company
                    ' plus the code text. Rows before any company are dropped, and a duplicate key
                    ' throws and is logged, so the first value is kept.
                    If Not IsNumeric(EfCode) Then
                        If CurrEfCode = "" Then Continue For 'Bullshit value
                        Try
                            myQR.SingleDataCollection.Add(Value, CStr(CurrEfCode & EfCode))
                        Catch ex As Exception
                            Log.Error("LoadDataBlock", ex)
                        End Try
                    Else
                        Try

                            ' If conversion fails, error 2391 is reported and EfCode stays a
                            ' string for the comparisons below.
                            EfCode = CInt(EfCode)

                        Catch ex As Exception
                            Log.Error("LoadDataBlock", ex)
                            EfInternalError(2391, "", False)
                        End Try

                        If EfCode = -10 Then
                            Return -10
                        ElseIf EfCode = -11 Then
                            ' Currency rows hold characters 1-3, then 8 characters starting at
                            ' position 4, then everything from position 13 (character 12 is
                            ' skipped), passed to AddCurrency in that order.
                            Call AddCurrency(Left(CStr(Value), 3), Mid(CStr(Value), 4, 8), EfConvertFromStringToVariant(Mid(CStr(Value), 13)))
                        ElseIf EfCode = EFFIELD_NOTPERMITED Then
                            Dim i As Integer
                            Dim myQrFieldInfo As ClsFieldInfo
                            Dim Listfields As Integer
                            Listfields = myQR.QrFieldListAll.Count
                            For i = 1 To Listfields
                                myQrFieldInfo = myQR.QrFieldListAll.Item(i)
                                If Value = myQrFieldInfo.FieldId Then
                                    myQrFieldInfo.Status = -2
                                End If
                            Next
                        Else
                            Dim _Dico_Name As String = ""

							' The first 7 characters of the value are taken as the company code
							' and, when valid, recorded in EfcodeReceivedList with the status as
							' item. For changed codes, the last 7 characters are also stored in
							' CodeCompaniesChanged under the first 7. A duplicate key throws and
							' is only logged.
							If EfCode = EFCODE_STATUS_NOTPERMITED Or EfCode = EFCODE_STATUS_UNKNOWN Or EfCode = EFCODE_STATUS_CHANGED Then
								'No Permission to view this EfCode
                                Try
                                    _Dico_Name = Left(CStr(Value), 7)
                                    If ModCommon.EfIsValidEfCode(_Dico_Name) Then
                                        myQR.EfcodeReceivedList.Add(EfCode, _Dico_Name)
                                        If EfCode = EFCODE_STATUS_CHANGED Then
                                            myQR.CodeCompaniesChanged.Add(Right(CStr(Value), 7), _Dico_Name)
                                        End If
                                    End If
                                Catch ex As Exception
                                    Log.Error("LoadDataBlock", ex)
                                End Try
                            Else
                                ' Any other code is a field id looked up in the dictionary, and
                                ' fields unknown to the dictionary are skipped.
                                Dim myDicoItem2 As ClsDicoItem = ModDicoManagement.GetDicoInfo(EfCode)
                                If IsNothing(myDicoItem2) Then
                                    Continue For
                                End If

                                ' Conversion follows the dictionary field type: D and T become
                                ' dates, T1 becomes a time, and S stays text. 11603 is excluded
                                ' from these conversions because it carries a year or report
                                ' label.
                                If myDicoItem2.FieldType = "D" And EfCode <> 11603 Then 'special case
                                    Value = FromServeDateToDate(Value)
                                ElseIf myDicoItem2.FieldType = "T" And EfCode <> 11603 Then 'special case
                                    Value = FromServeDateToDate(Value)
                                ElseIf myDicoItem2.FieldType = "T1" And EfCode <> 11603 Then
                                    Value = FromServeTimeToTime(Value)
                                ElseIf myDicoItem2.FieldType = "S" Then
                                    Value = Value
                                Else
                                    ' Numeric text is parsed with the invariant culture and
                                    ' multiplied only for scalable fields: "1.5" with a
                                    ' ScaleFactor of 1000 gives 1500. Non-scalable numbers stay as
                                    ' the trimmed string.
                                    If ModInit.EfIsNumeric(Value) Then
                                        Dim NumValue As Object = Nothing
                                        Try
                                            NumValue = Convert.ToDouble(Value, CultureInfo.InvariantCulture)
                                        Catch ex As Exception
                                            Log.Error("LoadDataBlock", ex)
                                        End Try
                                        If myDicoItem2.IsScalableField Then
                                            Try
                                                Value = NumValue * myDicoItem2.ScaleFactor
                                            Catch ex As Exception
                                                Log.Error("LoadDataBlock", ex)
                                                Value = "CASTING ERROR !"
                                            End Try
                                        End If
                                    End If
                                End If

                                ' A 20000 row opens a new company block: its value becomes the
                                ' current company, and year and report are reset. The company is
                                ' recorded in EfcodeReceivedList with item 0.
                                If EfCode = 20000 Then 'Special Ef Code for Unknown companies
                                    CurrEfCode = Value
                                    CurrentYear = -1
                                    CurrentReport = ""
                                    Try
                                        ' If the company was already received, Add throws an
                                        ' ordinary exception, which is only logged. The limit
                                        ' check and the list-mode entry are then skipped for that
                                        ' row.
                                        myQR.EfcodeReceivedList.Add(CInt(0), CurrEfCode)
                                        Try
                                            ' Passing the limit throws inside this inner Try; the
                                            ' Catch below logs it and passes it on to the caller.
                                            ' The company that passed the limit is
                                            ' already in EfcodeReceivedList, but none of its rows
                                            ' are stored. The count also includes entries added
                                            ' for not-permitted, unknown and changed codes.
                                            If myQR.EfcodeReceivedList.Count > ModInit.UserProfile.MaxCompaniesInPG(myQR.QrOptions.NoLimitCompSize) Then
                                                Throw New ClsSydatixException(ClsSydatixException.ErrId.NbCompaniesExceeded)
                                            End If
                                        Catch ex As Exception
                                            Log.Error("LoadDataBlock", ex)
                                            Throw
                                        End Try

                                        'Selection of the default display Pgrp
                                        If myQR.QrOptions.QRListActivated Then
                                            If CurrEfCode = myQR.QrOptions.QRListDefaultPG Then
                                                myQR.QrCompanyListAll.Add(CurrEfCode, Before:=1)
                                            Else
                                                myQR.QrCompanyListAll.Add(CurrEfCode)
                                            End If
                                        End If

                                    Catch ex As ClsSydatixException
                                        Throw
                                    Catch ex As Exception
                                        Log.Error("LoadDataBlock", ex)
                                    End Try
                                    ' Marks the company as "Current" in the yearly collection with
                                    ' year -1.
                                    AddFieldToYearDataCollection(myQR, 0, CurrEfCode, 11603, "Current", CurrentYear)
                                ElseIf EfCode = 11603 Then
                                    ' Numeric values set the year and clear the report, so "2019"
                                    ' gives year 2019. Text of 8 or more characters becomes the
                                    ' interim report label with year -1. Shorter text leaves the
                                    ' context unchanged.
                                    If IsNumeric(CStr(Value)) Then
                                        CurrentYear = CInt(Value)
                                        CurrentReport = ""
                                    Else
                                        If Len(Value) < 8 Then
                                            'No interim report
                                        Else
                                            CurrentYear = -1
                                            CurrentReport = CStr(Value)
                                        End If
                                    End If
                                ElseIf EfCode = 12203 Then
                                    'Customized Data Unique Collection
                                    If Not myQR.SingleDataCollection.Contains(CStr(CurrEfCode & EfCode)) Then myQR.SingleDataCollection.Add(Value, CStr(CurrEfCode & EfCode))
                                Else
                                    ' Requested fields, or every field in master mode, tell
                                    ' DataInfo which interim report or source year supplied them.
                                    IsFieldOnQR = False
                                    If myQR.QrFieldListUnique.Contains(CStr(EfCode)) Then IsFieldOnQR = True
                                    If myQR.QrOptions.IsMasterMode Then IsFieldOnQR = True
                                    If IsFieldOnQR = True Then
                                        If (myDicoItem2.IsYearDependent = 1) And (CurrentReport <> "") Then
                                            myQR.DataInfo.SetInterimReport(CurrentReport, CurrEfCode)
                                        Else
                                            myQR.DataInfo.SetSourceYear(myQR, CurrentYear, CurrEfCode, myDicoItem2.SourceProvider, myDicoItem2.IsYearDependent)
                                        End If
                                    End If 'Le data a été demandée
                                End If

                                ' Every dictionary-known row after a company has started reaches
                                ' this storage step, including the 20000 and 11603 rows
                                ' themselves.
                                If CurrEfCode = "" Then GoTo ALpha_LoopNext 'Bullshit value
                                ' With no report, year-independent fields keep their first value
                                ' in SingleDataCollection and others go to the yearly collection.
                                ' Under a report label, values go to the interim collection.
                                If CurrentReport = "" Then
                                    If myDicoItem2.IsYearDependent = 0 Then
                                        If Not myQR.SingleDataCollection.Contains(CStr(CurrEfCode & EfCode)) Then
                                            myQR.SingleDataCollection.Add(Value, CurrEfCode & EfCode)
                                        End If
                                    Else
                                        AddFieldToYearDataCollection(myQR, myDicoItem2.IsYearDependent, CStr(CurrEfCode), CStr(EfCode), Value, CurrentYear)
                                    End If
                                Else '!generate Interim Data
                                    AddFieldToInterimDataCollection(myQR, myDicoItem2.IsYearDependent, CurrEfCode, EfCode, Value, CurrentReport)
                                End If
ALpha_LoopNext:
                            End If
                        End If
                    End If
                Next k
            ' Nothing converts to 0 for an Integer return, which the caller treats as complete.
            Return Nothing

        Catch ex As ClsSydatixException
            ' Known errors pass through unchanged; any other error is reported as 42485 and
            ' wrapped.
            Log.Error("LoadDataBlock", ex)
            Throw ex
        Catch ex As Exception
            Log.Error("LoadDataBlock", ex)
            EfInternalError(42485, "LoadDataBlock() error : " & ex.Message & vbNewLine & ex.StackTrace, True)
            Throw New ClsSydatixException("LoadDataBlock() " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When no EXCEL process remains, it waits briefly, updates the add-in load registry entry, and
    ''' closes the application if auto-close is set.
    ''' </summary>
    Public Sub ExcelStopEvent(ByVal sender As Object, ByVal e As EventArgs)
        If ProcessInfo.GetProcessCount("EXCEL") = 0 Then
            Sleep(500)
            UpdateLoadAddInKeyRegistry()
            If RegEfFull.GetAutoClose() Then
                Log.Info("ExcelStopEvent -> Request Excel Close")
                CloseApp()
            End If
        End If
    End Sub
End Module
