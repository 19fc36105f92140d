' Caches a server-issued session id and holds the option set for a quick report request. ClsSID
' fetches the id once through GetDataFromServer and serves the cached value until ResetSID clears
' it. ClsQrOption reads options from a keyed option string in SetGeneralOption and writes most of
' them back in GetOptionString, which OutputWrite appends below a job header line in the output
' file. The Request methods set the year or interim dialog fields, widen the year limits and call
' initListReportsRequested, which rebuilds the report list and DlgINbReports from those fields.
' SaveOptions and RecoverLastOptions keep eight options in a JSON file in the cache folder.
Imports Lantetix.Excel.Common
Imports Lantetix.Excel.Common.Business
''' <summary>
''' Holds one session id per instance; an empty _SID means the id has not been fetched yet or was
''' reset, so the next GetSID call asks the server again.
''' </summary>
Public Class ClsSID
    Private _SID As String
    ''' <summary>
    ''' Clearing the cached id forces the next GetSID call to request a fresh one from the server.
    ''' </summary>
    Public Sub ResetSID()
        _SID = ""
    End Sub
    ''' <summary>
    ''' Every new instance is added to the _AllSID collection, which is created on first use, so
    ''' instances stay referenced there after construction.
    ''' </summary>
    Sub New()
        If IsNothing(_AllSID) Then
            _AllSID = New Collection
        End If
        _AllSID.Add(Me)
        _SID = ""
    End Sub
    ''' <summary>
    ''' Returns the cached id and fetches it only when _SID is empty. The server answer is read as a
    ''' two-dimensional array whose first cell holds either the id or an error marker.
    ''' </summary>
    Function GetSID() As String
        Dim tempAdr As String
        Dim AllSID As System.Array = Nothing

        Dim myRetour As Integer

        If _SID = "" Then
            tempAdr = UserProfile.RootUrl & "sembis?cmd=sid"

            ' A negative return code means the request itself failed; it is raised as SidFailed
            ' before the array is read.
            myRetour = GetDataFromServer(tempAdr, AllSID)
            If myRetour < 0 Then
                Throw (New ClsSydatixException(ClsSydatixException.ErrId.SidFailed))
            End If
            ' A first cell beginning with -1# is treated as a logged-off session and raised as
            ' LogOff; nothing is cached, so a later call asks the server again.
            If Left(AllSID(0, 0), 3) = "-1#" Then
                Throw (New ClsSydatixException(ClsSydatixException.ErrId.LogOff))
            Else
                ' The trimmed value is cached and returned by every later call until ResetSID.
                _SID = Trim(AllSID(0, 0))
            End If
        End If

        Return _SID
    End Function

End Class

''' <summary>
''' Mutable option set for one quick report; most fields are public and read or written directly by
''' callers, while the year and interim fields are also maintained by the Request methods below.
''' </summary>
Public Class ClsQrOption
    ''' <summary>
    ''' Name of the JSON file in the cache folder used by SaveOptions and RecoverLastOptions.
    ''' </summary>
    Private Const OptionsFileName As String = "QROptions.json"

    Public QRFormatOutput As Boolean
    Public QRGlobalScaleFactor As Double
    Public QRNAValue As String
    Public QRListActivated As Boolean
    Public QrFormatReport As Integer
    Public QRListPeerGroup As String
    Public QRListIndex As String
    Public QRListDefaultPG As String
    Public NoLimitCompSize As Boolean
    Public BackDays As Integer
    Public QRMergeEfCodeManagement As String
    Public AddTSComment As Boolean
    Public QRTranspose As Boolean

    Public InternationalPG As Boolean
    Public RegionalPG As Boolean
    Public DomesticPG As Boolean
    Public LastY_Pivot As String
    Public QrDisplay As Integer
    Public QrDisplayName As Integer

    ''' <summary>
    ''' Backing field for CurrencyToDisplay; the constructor writes USD here directly, bypassing the
    ''' setter's validation.
    ''' </summary>
    Private _CurrencyToDisplay As String
    Public DisplayCurrentData As Boolean
    Public DisplayForecastData As Boolean
    Public DisplayHistData As Boolean
    Public DisplayInterimData As Boolean

    Public RequestedFieldANA As Boolean
    Public RequestedFieldEFF As Boolean
    Public RequestedFieldEFL As Boolean
    Public RequestedFieldMST As Boolean
    Public RequestedFieldJCF As Boolean
    Public RequestedFieldReutersEst As Boolean
    Public RequestedFieldQUO As Boolean
    Public RequestedFieldQUOFYE As Boolean
    Public RequestedFieldReuters As Boolean
    Public RequestedFieldBNPP As Boolean
    Public RequestedFieldBNL As Boolean
    Public RequestedFieldSG As Boolean
    Public NeedCurrTable As Boolean
    Public LocalCurrency As String
    Public IsMasterMode As Boolean
    Public CompanyReference As String

    Public YearAscending As Boolean
    ''' <summary>
    ''' FromYear and ToYear act as a running minimum and maximum: they start at 3000 and 0, so the
    ''' first SetQueryYearLimits call sets both, and later calls can only widen the range.
    ''' </summary>
    Public FromYear As Integer
    Public ToYear As Integer
    Public BestYearPivot As Boolean
    Public NbYearHist As Integer
    Public QRBestYearPivot As Boolean
    Public EFromYear As Integer
    Public EToYear As Integer

    Public QuotesModel As String
    Public QuotesFreq As String
    Public QuotesPadding As Boolean
    Public QuotesSortAscending As Boolean
    Public QuotesLast As Boolean
    Public QuotesLastPeriod As String
    Public QuotesLastPeriodN As Integer
    Public QuotesFromD As String
    Public QuotesFromM As String
    Public QuotesFromY As String
    Public QuotesToD As String
    Public QuotesToM As String
    Public QuotesToY As String
    Public QuotesMinDate As Date
    Public QuotesMaxDate As Date
    Public QuotesGenChart As Boolean
    Public QuotesGenHeader As Boolean
    Public QuotesBase100 As Boolean
    Public QuotesMultiTable As Integer

    ''' <summary>
    ''' Rebuilt from scratch by initListReportsRequested; each item is a report period name stored
    ''' with itself as key, so a name can appear once only.
    ''' </summary>
    Public ListReportsRequested As Collection
    Public BestSourcePivot As String

    Public RefreshQRTS As String

    Public DlgInterimYn As String
    Public DlgIBestPivot As Boolean
    Public DlgIAsReported As Boolean
    Public DlgIstartPeriod As String
    Public DlgIEndPeriod As String
    Public DlgIOutputColumn As String
    Public DlgIFromYear As Integer
    Public DlgINbReports As Integer
    Public DlgIQuarterRequested As Boolean
    Public DlgIHalfYearRequested As Boolean
    Public DlgIOtherRequested As Boolean

    Public DlgYHistoricalYn As String
    Public DlgYHistoricalFrom As String
    Public DlgYHistoricalTo As String
    Public DlgYHistoricalLast As String
    Public DlgYGlobalLastYears As Boolean
    Private Shared ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger("ClsQrOption")


    Private IBestPivot As Boolean
    Public DlgINbAsReported As Integer
    ''' <summary>
    ''' Last period from which initListReportsRequested counted backwards; kept between calls.
    ''' </summary>
    Private EndReport As String
    ''' <summary>
    ''' Upper bound on how many periods the start/end range loop in initListReportsRequested may
    ''' add.
    ''' </summary>
    Private MaxNbReport As Integer


    ''' <summary>
    ''' Stores currency codes upper-cased; a code that IsValidCurrencyCode rejects is replaced by
    ''' LOCAL, so eur is kept as EUR when valid and an unknown code ends up as LOCAL.
    ''' </summary>
    Public Property CurrencyToDisplay() As String
        Get
            Return _CurrencyToDisplay
        End Get
        Set(ByVal ValeurPass As String)
            ValeurPass = UCase(ValeurPass)
            If IsValidCurrencyCode(ValeurPass) Then
                _CurrencyToDisplay = ValeurPass
            Else
                _CurrencyToDisplay = "LOCAL"
            End If
        End Set
    End Property
    ''' <summary>
    ''' Sets defaults; DlgIFromYear starts at 3000 so that the running minimum in AddInterim2query
    ''' is replaced by the first readable year.
    ''' </summary>
    Sub New()
        IsMasterMode = False
        CompanyReference = ""
        YearAscending = True
        LocalCurrency = ""
        BestYearPivot = True
        QRBestYearPivot = False
        QRListActivated = False
        QRListPeerGroup = ""
        QRListDefaultPG = ""
        QRListIndex = ""
        QRNAValue = "#NA"
        _CurrencyToDisplay = "USD"
        DlgIQuarterRequested = True
        DlgIHalfYearRequested = True
        DlgIOtherRequested = True
        DlgIFromYear = 3000
        DlgINbReports = 0
        FromYear = 3000
        ToYear = 0
        EFromYear = 0
        EToYear = 0
        DlgINbAsReported = 0
        DisplayCurrentData = True
        DisplayForecastData = True
        DisplayHistData = True
        DisplayInterimData = True
        BestSourcePivot = "ALL"
        QRMergeEfCodeManagement = "WARNING"
        AddTSComment = True
        QRFormatOutput = True
        QRTranspose = False
        RefreshQRTS = "N"
        QuotesModel = ""
        QuotesFreq = ""
        QuotesPadding = True
        QuotesSortAscending = False
        QuotesGenChart = False
        QuotesGenHeader = True
        QuotesBase100 = False
        QuotesLast = True
        QuotesLastPeriod = ""
        QuotesLastPeriodN = 1
        QuotesFromD = ""
        QuotesFromM = ""
        QuotesFromY = ""
        QuotesToD = ""
        QuotesToM = ""
        QuotesToY = ""
        BackDays = 10

        RequestedFieldANA = False
        RequestedFieldEFF = False
        RequestedFieldEFL = False
        RequestedFieldMST = False
        RequestedFieldJCF = False
        RequestedFieldReutersEst = False
        RequestedFieldQUO = False
        RequestedFieldQUOFYE = False
        RequestedFieldReuters = False
        RequestedFieldBNPP = False
        RequestedFieldBNL = False
        RequestedFieldSG = False
        NeedCurrTable = False
        QRGlobalScaleFactor = 1
        NoLimitCompSize = False
        ' This default of 1 lasts only until SetGeneralOption runs, which presets 100 before
        ' reading Format Report.
        QrFormatReport = 1

        'drag drop option
        QrDisplayName = 2
        LastY_Pivot = "HIS"
    End Sub

    ''' <summary>
    ''' The three scope setters keep InternationalPG, RegionalPG and DomesticPG mutually exclusive;
    ''' GetOptionString checks them in that order to pick which default peer-group key to write.
    ''' </summary>
    Sub setInternationalPG()
        Me.InternationalPG = True
        Me.RegionalPG = False
        Me.DomesticPG = False
    End Sub
    Sub setRegionalPG()
        Me.InternationalPG = False
        Me.RegionalPG = True
        Me.DomesticPG = False
    End Sub
    Sub setDomesticPG()
        Me.InternationalPG = False
        Me.RegionalPG = False
        Me.DomesticPG = True
    End Sub

    ''' <summary>
    ''' Parses a keyed option string into the fields. Several fields are reset to a default before
    ''' reading, so a missing or unusable value falls back to that default. The result is always
    ''' True, and InOptionString itself is never passed on, because only its local copy is handed to
    ''' the helpers.
    ''' </summary>
    Public Function SetGeneralOption(ByRef InOptionString As String) As Boolean


        Dim RtCode As Boolean
        RtCode = True
        Dim tmpString As String
        Dim myOptionString As String = InOptionString

        ' OUTPUT CURRENCY takes precedence; the plain Currency key, which is the one
        ' GetOptionString writes, is read only when the first is empty. Either value passes
        ' through the validating setter.
        tmpString = getCommentString(myOptionString, "OUTPUT CURRENCY", True)
        If tmpString = "" Then
            CurrencyToDisplay = getCommentString(myOptionString, "Currency", True)
        Else
            CurrencyToDisplay = tmpString
        End If

        Me.QRFormatOutput = GetCommentBoolean(myOptionString, "Format Output", False)
        ' Reset to 1, so an absent, non-numeric or unconvertible value leaves a factor of 1.
        ' Parsing with the invariant culture means 1.5 is read with a dot as decimal separator
        ' whatever the user's locale.
        QRGlobalScaleFactor = 1.0#
        Try
            tmpString = getCommentString(myOptionString, "Scale Factor", True)
            If tmpString <> "" Then
                If EfIsNumeric(tmpString) Then
                    QRGlobalScaleFactor = Convert.ToDouble(tmpString, Globalization.CultureInfo.InvariantCulture)
                End If
            End If
        Catch ex As Exception
            Log.Error("SetGeneralOption", ex)
        End Try
        Me.QRNAValue = getCommentString(myOptionString, "NA Value", True)


        ' NoLimitCompSize is only ever switched on here and never cleared, so a True from an
        ' earlier call survives an option string without CompSize; GetOptionString likewise writes
        ' CompSize only when it is True.
        If getCommentString(myOptionString, "CompSize", True) = "NOLIMIT" Then
            NoLimitCompSize = True
        End If

        ' Preset so that BackDays holds 10 before getCommentInterger gets the chance to replace
        ' it.
        BackDays = 10
        getCommentInterger(myOptionString, "BackDays", BackDays)

        ' Merge EfCode maps case-insensitively to DATA or DATAEFCODE; any other text, including an
        ' empty one, results in WARNING.
        tmpString = getCommentString(myOptionString, "Merge EfCode", True)
        If tmpString = "" Or Len(tmpString) > 0 Then
            QRMergeEfCodeManagement = "WARNING"

            If UCase(tmpString) = "DATA" Then
                QRMergeEfCodeManagement = "DATA"
            ElseIf UCase(tmpString) = "DATAEFCODE" Then
                QRMergeEfCodeManagement = "DATAEFCODE"

            End If

        End If
        AddTSComment = GetCommentBoolean(myOptionString, "TSComment", False)

        Me.QRTranspose = GetCommentBoolean(myOptionString, "Transpose", False)
        Me.QRListActivated = GetCommentBoolean(myOptionString, "List activated", False)

        ' Format Report falls back to 100 here, not to the constructor's 1.
        Me.QrFormatReport = 100
        getCommentInterger(myOptionString, "Format Report", QrFormatReport)

        ' Qr Display and Qr Display Name are not preset, so they start from whatever the fields
        ' held before this call.
        getCommentInterger(myOptionString, "Qr Display", QrDisplay)
        getCommentInterger(myOptionString, "Qr Display Name", QrDisplayName)

        Me.LastY_Pivot = getCommentString(myOptionString, "Last-Y Pivot", False)

        ' Peer-group keys are read only when the list is activated; otherwise QRListPeerGroup,
        ' QRListIndex, QRListDefaultPG and the scope flags are left as they were.
        If QRListActivated Then
            Me.QRListPeerGroup = getCommentString(myOptionString, "Peergroup", False)
            Me.QRListIndex = getCommentString(myOptionString, "Index", False)
            ' The default peer group is looked up as DefaultPGInt, then DefaultPGReg, then
            ' DefaultPGDom, and the first non-empty one sets the matching scope flag; if all are
            ' empty, QRListDefaultPG ends empty and the scope flags are untouched.
            tmpString = getCommentString(myOptionString, "DefaultPGInt", False) ' do i really need this information ?
            QRListDefaultPG = tmpString

            If tmpString <> "" Then
                setInternationalPG()
            Else
                tmpString = getCommentString(myOptionString, "DefaultPGReg", False) ' do i really need this information ?
                QRListDefaultPG = tmpString
                If tmpString <> "" Then
                    setRegionalPG()
                Else
                    tmpString = getCommentString(myOptionString, "DefaultPGDom", False) ' do i really need this information ?
                    QRListDefaultPG = tmpString
                    If tmpString <> "" Then
                        setDomesticPG()
                    Else

                    End If
                End If
            End If

        Else

        End If

        Return RtCode
    End Function

    ''' <summary>
    ''' Builds the option text that SetGeneralOption reads back: a title line followed by one
    ''' SetCommentString entry per option. The peer-group block writes at most one key, chosen in
    ''' the order Peergroup, Index, then the default key for the first set scope flag, so after a
    ''' round trip only the first of these survives.
    ''' </summary>
    Public Function GetOptionString() As String

        'With blueprint: this function could be
        'easily made generic. However, I will not
        'do it at that stage due to time limitation.

        'Reflection could be use to get the field
        'to store and their values instead of hard
        'coding them. With reflexion, it should be
        'possible to avoid some extra mapping tables
        'and the save/retrieve would be truly
        'generic.
        'Plus this solution would only store the
        'populated fields in the string. For instance
        'in the case of "scale factor", the value "1"
        'is stored, must be because an earlier
        'implementation that should have changed ...
        'this solution would not store "1"

        '###################################################################
        '[BEGIN]i am sure that the following code could be made generic
        Dim optionString As New Text.StringBuilder()
        ' append options to format
        optionString.Append("Lantetix Analytics Quick Report" & ControlChars.NewLine)
        'General
        optionString.Append(SetCommentString("Currency", _CurrencyToDisplay))
        optionString.Append(SetCommentString("Format Output", SetCommentBoolean(QRFormatOutput)))
        optionString.Append(SetCommentString("Scale Factor", QRGlobalScaleFactor))
        optionString.Append(SetCommentString("Format Report", QrFormatReport))
        optionString.Append(SetCommentString("Qr Display", QrDisplay))
        optionString.Append(SetCommentString("Qr Display Name", QrDisplayName))
        optionString.Append(SetCommentString("NA Value", QRNAValue))

        'peer group definition
        optionString.Append(SetCommentString("List activated", SetCommentBoolean(QRListActivated)))
        If Me.QRListActivated Then
            If Not String.IsNullOrWhiteSpace(QRListPeerGroup) Then
                optionString.Append(SetCommentString("Peergroup", QRListPeerGroup))
            ElseIf Not String.IsNullOrWhiteSpace(QRListIndex) Then
                optionString.Append(SetCommentString("Index", QRListIndex))
            ElseIf Me.InternationalPG Then
                optionString.Append(SetCommentString("DefaultPGInt", QRListDefaultPG))
            ElseIf RegionalPG Then
                optionString.Append(SetCommentString("DefaultPGReg", QRListDefaultPG))
            ElseIf DomesticPG Then
                optionString.Append(SetCommentString("DefaultPGDom", QRListDefaultPG))
            End If
        End If

        If NoLimitCompSize Then
            optionString.Append(SetCommentString("CompSize", "NOLIMIT"))
        End If

        optionString.Append(SetCommentString("BackDays", BackDays))

        optionString.Append(SetCommentString("Merge EfCode", QRMergeEfCodeManagement))
        optionString.Append(SetCommentString("TSComment", SetCommentBoolean(AddTSComment)))

        optionString.Append(SetCommentString("Transpose", SetCommentBoolean(QRTranspose)))

        optionString.Append(SetCommentString("Last-Y Pivot", LastY_Pivot))
        '[END]i am sure that the preceeding code could be made generic
        '###################################################################

        Return optionString.ToString
    End Function

    ''' <summary>
    ''' Returns the text used for not-available values: #NA by default, or whatever NA Value set.
    ''' </summary>
    Public Function GetDefaultValue() As String
        Return QRNAValue
    End Function

    ''' <summary>
    ''' Widens FromYear and ToYear to include CurrYear, shifted by nb. DisplayHistData is switched
    ''' on even when the year is then ignored, and years at or below 1900 or at or above 3000 leave
    ''' the limits unchanged.
    ''' </summary>
    Sub SetQueryYearLimits(ByVal CurrYear As Integer, Optional ByVal nb As Integer = 0)
        Me.DisplayHistData = True
        If CurrYear <= 1900 Or CurrYear >= 3000 Then
            Exit Sub
        End If
        ' With the pivot, FromYear is taken one year earlier: from the 3000 and 0 start, CurrYear
        ' 2020 with nb 0 gives FromYear 2019 and ToYear 2020, and a later call with 2015 lowers
        ' FromYear to 2014.
        If BestYearPivot Then
            If (CurrYear - 1) < FromYear Then
                FromYear = CurrYear - 1 - nb
            End If
            If CurrYear > ToYear Then ToYear = CurrYear
        Else
            ' Without the pivot both bounds use CurrYear minus nb: from the start values, 2015
            ' with nb 0 sets both to 2015, and a later 2018 only raises ToYear to 2018.
            If CurrYear < FromYear Then FromYear = CurrYear - nb
            If CurrYear > ToYear Then ToYear = CurrYear - nb
        End If

    End Sub
    ''' <summary>
    ''' Switches to an explicit year range without the pivot. NbYearHist counts both ends, so 2010
    ''' to 2014 gives 5, and the two years may come in either order because both pass through
    ''' SetQueryYearLimits. Bounds from an earlier request that lie outside this range are kept,
    ''' since the limits are only widened.
    ''' </summary>
    Sub RequestYearFromTo(ByVal StartYear As Integer, ByVal EndYear As Integer)
        'Do NOT activate the pivot if user ask only for range (CR 17/06/2006)
        'Same for History not activated... activate it (CR 28/03/2006)
        Me.DisplayHistData = True
        Me.BestYearPivot = False
        Me.DlgYGlobalLastYears = False
        Me.DlgYHistoricalLast = ""
        DlgYHistoricalFrom = StartYear
        DlgYHistoricalTo = EndYear
        NbYearHist = Math.Abs(StartYear - EndYear) + 1
        SetQueryYearLimits(StartYear)
        SetQueryYearLimits(EndYear)
    End Sub
    ''' <summary>
    ''' Requests the last myNbYears years with the pivot. For 5 years in current year Y,
    ''' SetQueryYearLimits receives Y-7, FromYear becomes Y-8 unless it is already lower, and
    ''' DlgYHistoricalTo becomes FromYear+4; both dialog fields are derived after the call so they
    ''' reflect the widened FromYear.
    ''' </summary>
    Sub RequestYearNb(ByVal myNbYears As Integer)
        Me.DisplayHistData = True
        BestYearPivot = True
        QRBestYearPivot = True
        DlgYGlobalLastYears = False
        NbYearHist = myNbYears
        SetQueryYearLimits(Date.Now.Year - NbYearHist - 2)
        DlgYHistoricalLast = NbYearHist
        DlgYHistoricalFrom = FromYear
        DlgYHistoricalTo = FromYear + NbYearHist - 1
    End Sub

    ''' <summary>
    ''' Sets an interim request by explicit start and end periods. The first four characters of
    ''' IstartPeriod must be a year or CInt throws; a start period beginning 2019 gives DlgIFromYear
    ''' 2018. The report list is then rebuilt, and the DlgIBestPivot value copied here decides
    ''' between its pivot branch and its start/end range branch.
    ''' </summary>
    Public Function RequestInterimNb(ByVal OutputFmt As String, ByVal IstartPeriod As String, ByVal IEndPeriod As String) As Boolean
        DisplayInterimData = True
        Me.DlgIOutputColumn = OutputFmt
        Me.DlgIstartPeriod = IstartPeriod
        Me.DlgIEndPeriod = IEndPeriod
        Me.DlgIBestPivot = IBestPivot
        Me.DlgIAsReported = False
        Me.DlgIFromYear = CInt(Mid(DlgIstartPeriod, 1, 4)) - 1 'Minus 1 because start period is after december of DlgFromYear
        Me.initListReportsRequested()
        Return True
    End Function
    ''' <summary>
    ''' Requests the last INbReport interim reports. Reports are converted to years at four per year
    ''' for quarters and two per year otherwise, truncated toward zero: 10 quarters gives 2.5
    ''' truncated to 2, so DlgIFromYear is the current year minus 4.
    ''' </summary>
    Sub RequestInterimLast(ByVal OutputFmt As String, ByVal INbReport As Integer)
        DisplayInterimData = True
        Me.DlgIOutputColumn = OutputFmt
        Me.DlgIBestPivot = True
        Me.DlgIAsReported = False
        Me.DlgINbReports = INbReport
        If OutputFmt <> "Half Years" Then
            Me.DlgIFromYear = Date.Now.Year - Fix(DlgINbReports / 4.0) - 2  'Minus 2 : 1 because pivot don't go to current year... and one more to avoid too much data (little more than maximum request)

        Else
            Me.DlgIFromYear = Date.Now.Year - Fix(DlgINbReports / 2.0) - 2  'idem pivot don't go to current year... and one more to avoid too much data (little more than maximum request)
        End If
        initListReportsRequested()
    End Sub
    ''' <summary>
    ''' As-reported requests always count two reports per year, so 6 reports give DlgIFromYear of
    ''' the current year minus 5. Setting DlgIAsReported makes initListReportsRequested build LAST-R
    ''' names instead of periods.
    ''' </summary>
    Sub RequestInterimAsReported(ByVal INbReport As Integer)
        DisplayInterimData = True
        Me.DlgIAsReported = True
        Me.DlgIBestPivot = True
        Me.DlgINbReports = INbReport
        Me.DlgIFromYear = Date.Now.Year - Fix(DlgINbReports / 2.0) - 2
        initListReportsRequested()
    End Sub
    ''' <summary>
    ''' Widens the interim request to cover one period: LAST-R-k counts as k+1 as-reported reports,
    ''' and any other period string is read by its leading four-digit year.
    ''' </summary>
    Sub AddInterim2query(ByVal sPeriod As String)
        Dim tmpYear As Integer
        DisplayInterimData = True
        If Left(sPeriod, 6) = "LAST-R" Then
            tmpYear = 0
            'Calculate in next line avoid Ne-1 when calculation is finaly 0
            On Error Resume Next
            ' Mid from position 8 skips LAST-R-, so LAST-R-3 gives 4. For a bare LAST-R the
            ' conversion fails, Resume Next skips the assignment and tmpYear stays 0.
            tmpYear = CInt(Mid(sPeriod, 8)) + 1
            On Error GoTo 0

            ' DlgINbAsReported only grows. The year expression divides as Double, so 4 reports
            ' give the current year minus 3, while odd counts produce a half that is rounded when
            ' stored in the Integer.
            If tmpYear >= DlgINbAsReported Then

                DlgINbAsReported = tmpYear

                'the following line is really NOT SURE but is totally incoherent with the fix/2+1
                'compute from year in the interface (optionquery.cls from browser module).
                tmpYear = Date.Now.Year - (DlgINbAsReported / 2 + 1)

                If tmpYear < DlgIFromYear Then
                    DlgIFromYear = tmpYear
                End If
            End If
        Else
            ' tmpYear keeps 3000 when the leading year cannot be read, and the failure is reported
            ' through EfInternalError before the comparison below.
            tmpYear = 3000
            On Error Resume Next
            tmpYear = CInt(Left(sPeriod, 4))
            If Err.Number Then EfInternalError(5710, "", True)
            On Error GoTo 0
            If tmpYear < DlgIFromYear Then DlgIFromYear = tmpYear
        End If
    End Sub
    ''' <summary>
    ''' Returns the one-letter report kind: R for as-reported with pivot, Q for quarters, otherwise
    ''' S. The S case also rewrites DlgIOutputColumn to Half Years, so an unrecognised column value
    ''' is normalised as a side effect.
    ''' </summary>
    Function GetReportCodif() As String
        Dim tmpReturn As String
        tmpReturn = ""
        If DlgIBestPivot And DlgIAsReported Then
            tmpReturn = "R"
        ElseIf DlgIOutputColumn = "Quarters" Then
            tmpReturn = "Q"
        Else
            If DlgIOutputColumn <> "Half Years" Then DlgIOutputColumn = "Half Years"
            tmpReturn = "S"
        End If
        Return tmpReturn

    End Function
    'Parameter pEndReportPeriod will be removed as soon as a better Interim pivot
    'algorithm is designed. Actually, period give the end of periode defined by
    'users, not the end of the annual report (which is a day after, or two days
    'after. This is why it is add to detect end of year.
    Sub initListReportsRequested(Optional ByVal EndReportPeriod As String = "")
        ' Discards the previous list first. With interim data off the list stays empty and
        ' DlgINbReports keeps its old value, because the count at the end is reached only by the
        ' other paths.
        Dim i As Integer
        Dim aName As String
        Dim tmpEndPeriod As String
        ListReportsRequested = New Collection()
        If Not DisplayInterimData Then Exit Sub
        ' As-reported names run LAST-R, LAST-R-1 up to LAST-R-(N-1): DlgINbReports 3 gives three
        ' names, and 0 or 1 gives only LAST-R.
        If DlgIAsReported Then
            aName = "LAST-R"
            If Not ListReportsRequested.Contains(aName) Then
                ListReportsRequested.Add(aName, aName)
            End If

            For i = 1 To DlgINbReports - 1
                aName = "LAST-R-" & i
                If Not ListReportsRequested.Contains(aName) Then
                    ListReportsRequested.Add(aName, aName)
                End If
            Next i
        Else
            'Since I add on purpose the E on output column (because the field is
            'excatly the same for Interim and annual, choose different output column
            'it interest to manage an interim version of outputcolumn
            If DlgIOutputColumn = "Quarters" Then
                tmpEndPeriod = "Q"
            Else
                tmpEndPeriod = "S"
            End If
            ' With the pivot, the end period defaults to GetLastPeriod for the chosen letter, and
            ' the N-1 earlier periods are added by stepping back with ReportAddPeriod. Adding an
            ' existing key to a Collection raises an error, so Resume Next silently drops
            ' duplicates.
            If DlgIBestPivot Then
                If EndReportPeriod = "" Then EndReportPeriod = GetLastPeriod(tmpEndPeriod)
                Me.EndReport = EndReportPeriod
                On Error Resume Next
                ListReportsRequested.Add(EndReport, EndReport)
                On Error GoTo 0
                For i = 1 To DlgINbReports - 1
                    aName = ReportAddPeriod(EndReport, -i)
                    On Error Resume Next
                    ListReportsRequested.Add(aName, aName)
                    On Error GoTo 0
                Next i
            Else
                'Pivot Not yet coded, please include when included in interface
                'Pour l'instant, on utilise la dernière période de EndPeriod
                'Et on passe enfait par toutes les fins de période
                EndReport = GetNearPeriod(GetEndPeriodDate(DlgIEndPeriod), tmpEndPeriod)
                ' Walks backwards from the period nearest the end date, stopping at the first
                ' period that ends before the start period or once MaxNbReport periods have been
                ' tried.
                i = 0
                Do
                    aName = ReportAddPeriod(EndReport, -i)
                    If GetEndPeriodDate(aName) < GetEndPeriodDate(DlgIstartPeriod) Or i >= MaxNbReport Then Exit Do
                    On Error Resume Next
                    ListReportsRequested.Add(aName, aName)
                    On Error GoTo 0
                    i = i + 1
                Loop
            End If
        End If
        ' The stored count reflects the names actually added after duplicates were dropped, not
        ' the number requested.
        Me.DlgINbReports = ListReportsRequested.Count

    End Sub

    ''' <summary>
    ''' Writes a job file: one delimiter-separated header line of key/value pairs for the job, then
    ''' the option text from GetOptionString. It returns False without writing when there is no
    ''' output file or setSeparator gives Nothing; errors while writing or triggering are logged and
    ''' also give False. The file is overwritten, and TriggerExcel runs only after the text is
    ''' written.
    ''' </summary>
    Public Function OutputWrite(ByRef myJob As ClsJob) As Boolean
        Dim nbRow As Integer
        Dim nbCOl As Integer
        Dim sOutString As String
        Dim csvDelimiter As String
        csvDelimiter = setSeparator(myJob.File, myJob.Sheet)
        If myJob.Outputfile = "" Or IsNothing(csvDelimiter) Then
            OutputWrite = False
        Else
            Try
                ' The list alternates keys and values; the optional flags below follow the same
                ' key, delimiter, value, delimiter pattern.
                sOutString = addElement(csvDelimiter, New List(Of String)({"type", "EQ", "path", myJob.Path, "file", myJob.File, "sheet", myJob.Sheet, "cell", myJob.Cell, "typeRequest", myJob.typeRequest}), False)
                If Me.QRFormatOutput Then
                    sOutString = sOutString & "formatoutput" & csvDelimiter & "yes" & csvDelimiter
                End If
                If myJob.newReport Then
                    sOutString = sOutString & "newReport" & csvDelimiter & "TRUE" & csvDelimiter
                End If

                sOutString = sOutString & ControlChars.NewLine

                sOutString = sOutString & GetOptionString() & vbNewLine

                My.Computer.FileSystem.WriteAllText(myJob.Outputfile, sOutString, False)
                TriggerExcel(myJob, "")

                Log.Info("CSV File generated [" & myJob.Outputfile & "] " & ControlChars.NewLine & vbTab & nbRow & "lines - " & nbCOl & "columns")
                Return True
            Catch ex As Exception
                Log.Error("OutputWrite", ex)
                OutputWrite = False
            End Try

        End If

    End Function

    ''' <summary>
    ''' Persists only eight options as a JSON object keyed by field name, overwriting the file in
    ''' the cache folder. Any failure is logged as a warning and not rethrown.
    ''' </summary>
    Public Sub SaveOptions()
        Try
            Dim options As New Dictionary(Of String, Object)()
            options("CurrencyToDisplay") = CurrencyToDisplay
            options("QRGlobalScaleFactor") = QRGlobalScaleFactor
            options("QRNAValue") = QRNAValue
            options("QrFormatReport") = QrFormatReport
            options("QrDisplayName") = QrDisplayName
            options("LastY_Pivot") = LastY_Pivot
            options("QRMergeEfCodeManagement") = QRMergeEfCodeManagement
            options("AddTSComment") = AddTSComment

            Dim jsonStringOptions As String = Newtonsoft.Json.JsonConvert.SerializeObject(options)
            Dim optionsFile = IO.Path.Combine(AppFolder.getFolder(AppFolder.folderTags.Cache), OptionsFileName)
            My.Computer.FileSystem.WriteAllText(optionsFile, jsonStringOptions, False)
        Catch ex As Exception
            Log.Warn("It was not possible to save options", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Restores the options written by SaveOptions; without the file nothing changes. Values come
    ''' back as the objects Json.NET deserialises and are converted implicitly to each field's type,
    ''' with CurrencyToDisplay going through its validating setter. A missing key or failed
    ''' conversion stops loading with a warning and leaves the options assigned before that point
    ''' applied.
    ''' </summary>
    Public Sub RecoverLastOptions()
        Try
            Dim optionsFile = IO.Path.Combine(AppFolder.getFolder(AppFolder.folderTags.Cache), OptionsFileName)
            If Not My.Computer.FileSystem.FileExists(optionsFile) Then
                Exit Sub
            End If

            Dim jsonStringOptions = My.Computer.FileSystem.ReadAllText(optionsFile)
            Dim options As Dictionary(Of String, Object) = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(jsonStringOptions)

            CurrencyToDisplay = options("CurrencyToDisplay")
            QRGlobalScaleFactor = options("QRGlobalScaleFactor")
            QRNAValue = options("QRNAValue")
            QrFormatReport = options("QrFormatReport")
            QrDisplayName = options("QrDisplayName")
            LastY_Pivot = options("LastY_Pivot")
            QRMergeEfCodeManagement = options("QRMergeEfCodeManagement")
            AddTSComment = options("AddTSComment")

        Catch ex As Exception
            Log.Warn("It was not possible to recover my saved options", ex)
        End Try
    End Sub
End Class
