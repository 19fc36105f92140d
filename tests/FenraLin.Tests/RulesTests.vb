Imports FenraLin

''' <summary>
''' FenraLin's own rules that need no window and no server.
''' </summary>
Public Class RulesTests

    ''' <summary>Fills the field dictionary from My.Resources.EfDictionary, line by line as LoadMem2 does
    ''' (LoadMem2 itself names a WPF type, so it cannot load here).</summary>
    Friend Shared Sub LoadDictionary()
        SyncLock GetType(ModDicoManagement)
            ' GetDicoInfo leaves no dictionary when LoadMem2 fails to load.
            If ModDicoManagement.EfDictionaryCol IsNot Nothing AndAlso ModDicoManagement.EfDictionaryCol.Count > 0 Then Return
            ModDicoManagement.EfMostPopularCol = New Collection
            ModDicoManagement.EfDictionaryCol = New Collection
            For Each line In FenraLin.My.Resources.Resources.EfDictionary.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).Skip(1)
                ModDicoManagement.Read1DicoLine(line)
            Next
        End SyncLock
    End Sub

    <Fact>
    Public Sub ListViewSortComparesByTheColumnType()
        Dim items = {"10", "9", "100"}.Select(Function(t) New ListViewItem({"x", t})).ToList()
        items.Sort(Function(a, b) New FenraLin.ClsListViewItemCompare(1, SortOrder.Ascending, "int").Compare(a, b))
        Assert.Equal({"9", "10", "100"}, items.Select(Function(i) i.SubItems(1).Text).ToArray())
        items.Sort(Function(a, b) New FenraLin.ClsListViewItemCompare(1, SortOrder.Descending, "string").Compare(a, b))
        Assert.Equal({"9", "100", "10"}, items.Select(Function(i) i.SubItems(1).Text).ToArray())
    End Sub

    ''' <summary>ConvertXmlToJOB cannot load here (it reads ModMain.CurrentWorkBookID and names a WPF
    ''' type), so its steps are taken one by one: the code lists, the date format, the options.</summary>
    <Fact>
    Public Sub JobFileCodeListsDateFormatAndOptions()
        Dim split = GetType(ClsXml).GetMethod("SplitCompanies", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Dim codes As New Collection
        split.Invoke(Nothing, {codes, "C1| C2" & vbTab & vbTab & "C3" & vbCrLf, ""})
        Assert.Equal({"C1", "C2", "C3"}, codes.Cast(Of String).ToArray())
        Dim names As New Collection
        split.Invoke(Nothing, {names, "Smith | Jones" & vbLf & "Acme", vbTab & vbLf & vbCr})
        Assert.Equal({"Smith | Jones", "Acme"}, names.Cast(Of String).ToArray())

        Dim job As New ClsJob(0, "QR")
        Assert.Equal("20230101", job.ConvertDate(#1/1/2023#))
        job.SetDateFmt(" xl1900 ")
        job.SetDateFmt("other")
        Assert.Equal(44927L, job.ConvertDate(#1/1/2023#))

        ' The numeric options (Scale Factor, Format Report) go through ModInit.EfIsNumeric, which
        ' reads ModMain.ciClone and so cannot load here: they keep their defaults.
        Dim qr As New ClsQuickReport
        qr.SetOption("Output Currency:<usd>" & vbCrLf & "Currency:<EUR>" & vbCrLf & "Merge EfCode:<dataefcode>" & vbCrLf &
                     "List activated:<Yes>" & vbCrLf & "DefaultPGReg:<C1001EF>")
        Assert.Equal({"USD", "DATAEFCODE", "C1001EF"}, {qr.QrOptions.CurrencyToDisplay, qr.QrOptions.QRMergeEfCodeManagement, qr.QrOptions.QRListDefaultPG})
        Assert.True(qr.QrOptions.RegionalPG)
        qr.SetOption(qr.QrOptions.GetOptionString())
        Assert.Equal({"USD", "C1001EF"}, {qr.QrOptions.CurrencyToDisplay, qr.QrOptions.QRListDefaultPG})
        Assert.True(qr.QrOptions.RegionalPG)
        qr.SetOption("")
        Assert.Equal({"LOCAL", "WARNING", "100"}, {qr.QrOptions.CurrencyToDisplay, qr.QrOptions.QRMergeEfCodeManagement, CStr(qr.QrOptions.QrFormatReport)})
        Assert.False(qr.QrOptions.QRListActivated)

        ' A time series that ends today also asks for the last intraday point.
        Dim ts As New ClsTimeSeries(job)
        ts.SetOption("Data Type:<QSA>" & vbCrLf & "End Period:<today>")
        Assert.True(ts.TSOptions.LastIntraday)
    End Sub

    ''' <summary>ModInit's period arithmetic, and the twins FormYearAndPeriod keeps of it.</summary>
    <Fact>
    Public Sub NearPeriodAndPeriodShifts()
        Dim may15 = #5/15/2023#
        Assert.Equal({"2023-Q2", "2023-S1", "2023-Y1", "2023-Q2"}, {"q", "S", "Y", "x"}.Select(Function(m) ModInit.GetNearPeriod(may15, m)).ToArray())
        Dim shifts = {("2023-Q4", 1, "2024-Q1"), ("2023-Q1", -1, "2022-Q4"), ("2024-Q2", -8, "2022-Q2"), ("2023-S2", 1, "2024-S1"), ("2023", 1, "2024-Y1")}
        ' The twins use nothing of the window, so it is not built.
        Dim twin = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(FormYearAndPeriod)), FormYearAndPeriod)
        Assert.Equal("2023-S1", twin.GetNearPeriod(may15, "S"))
        For Each s In shifts
            Assert.Equal(s.Item3, ModInit.ReportAddPeriod(s.Item1, s.Item2))
            Assert.Equal(s.Item3, twin.ReportAddPeriod(s.Item1, s.Item2))
        Next
        Assert.Equal("     ", ModInit.ReportAddPeriod("abcd", 1))
        Assert.Equal({"2022-S2", "2023-S1", "2023-S2", "2024-S1"}, twin.FromToInterim("2022-S2", "2024-S1", "Half Years").Cast(Of String).ToArray())
    End Sub

    <Fact>
    Public Sub PeriodEndDatesFollowThePeriods()
        ' Q3 2023 has 92 days, a year, its fourth quarter and its second half end on the same day.
        Assert.Equal(92, ModInit.GetEndPeriodDate("2023-Q3") - ModInit.GetEndPeriodDate("2023-Q2"))
        Assert.Equal(ModInit.GetEndPeriodDate("2023"), ModInit.GetEndPeriodDate("2023-Q4"))
        Assert.Equal(ModInit.GetEndPeriodDate("2023"), ModInit.GetEndPeriodDate("2023-S2"))
        Assert.True(ModInit.GetEndPeriodDate("2024-Q1") > ModInit.GetEndPeriodDate("2023"))
        Assert.Equal(0, ModInit.GetEndPeriodDate("1800-Q1"))
    End Sub

    <Fact>
    Public Sub ReportPeriodsFromServerAndUserCodes()
        Dim june As New ClsPeriodReport
        june.InitServerPeriod("2023junq")
        Assert.Equal({"2023", "6", "Q"}, {CStr(june.Year), CStr(june.MonthNum), june.Period_SQ})
        Assert.Equal("2023-Q2", june.GetUserPeriod())
        Assert.Equal("2023-S1", june.GetReportingPeriod("S"))
        Assert.True(june.isInPeriodStr("2023-Q2"))
        Assert.True(june.isInPeriodStr("2023"))
        Assert.False(june.isInPeriodStr("2023-Q3"))

        Dim bad As New ClsPeriodReport
        bad.InitServerPeriod("2023XXXQ")
        Assert.Equal(0, bad.Year)

        Dim half As New ClsPeriodReport
        half.InitUserPeriod("2023-S2")
        Dim year As New ClsPeriodReport
        year.InitServerPeriod("2023DECY")
        Assert.Equal(12, half.MonthNum)
        Assert.Equal(-1, half.compareReportTo(year))
        Assert.Equal(1, year.compareReportTo(june))

        ' An interim field's value and its period ("LAST-R-1") take the same offset, latest first.
        Dim qr As New ClsQuickReport With {.QrOptions = New ClsQrOption}
        Dim interim As New ClsFieldInterimData
        interim.clsFieldInterimData_SetInterimValue(qr, "2023marq", 1.5)
        interim.clsFieldInterimData_SetInterimValue(qr, "2023junq", 2.5)
        Dim report As ClsPeriodReport = Nothing
        Assert.Equal(1.5, interim.GetInterimValueI(1, report))
        Assert.Equal("2023-Q1", interim.GetInterimPeriodI(1, report, qr))
    End Sub

    <Fact>
    Public Sub PeriodInfoResolvesTheCellPeriod()
        Dim qr As New ClsQuickReport With {.QrOptions = New ClsQrOption}
        Dim interim As New ClsPeriodInfo(qr, "2023-q2", "CURRENCY:<usd>")
        Assert.Equal({"2023-Q2", "0"}, {interim.OutPeriodCode, CStr(interim.PeriodStatus)})
        Assert.Equal("USD", interim.FieldCurrency)
        Assert.Equal(-1, New ClsPeriodInfo(qr, "1800", "").PeriodStatus)
        Dim ts As New ClsPeriodInfo(qr, "Time Series", "CYS-1Y")
        Assert.Equal(FormatDateTime(DateSerial(Now.Year - 1, 1, 1), DateFormat.ShortDate), ts.OutPeriodCode)

        ' Advisors see six years back from last year, no more.
        Try
            UserProfile.IsAdvisor = True
            Assert.Equal(-2, New ClsPeriodInfo(qr, CStr(Now.Year - 8), "").PeriodStatus)
            Assert.Equal(0, New ClsPeriodInfo(qr, CStr(Now.Year - 7), "").PeriodStatus)
        Finally
            UserProfile.IsAdvisor = False
        End Try
    End Sub

    <Fact>
    Public Sub FieldIdsAreReadAgainstTheDictionary()
        ' Fields of scale 0: for the others Read1DicoLine stops at the scale column here, on
        ' ModInit.EfIsNumeric (it reads ModMain.ciClone).
        LoadDictionary()
        Dim qr As New ClsQuickReport With {.QrOptions = New ClsQrOption With {.DisplayForecastData = False}}
        Dim margin As New ClsFieldInfo(qr, "", "10030")
        Assert.Equal({"Net Margin", "Net Margin (%)", "1"}, {margin.FieldName, margin.DisplayName, CStr(margin.Status)})
        Assert.False(qr.QrOptions.DisplayForecastData)
        Dim estimate As New ClsFieldInfo(qr, "", "11701")
        Assert.True(qr.QrOptions.DisplayForecastData)
        Dim dated As New ClsFieldInfo(qr, "", "11601/CYS")
        Assert.Equal({11601, ClsFieldInfo.FieldInfoFieldIdPlusFrequency}, {dated.FieldId, dated.Status})
        Assert.Equal("#NA Invalid TS Field", New ClsFieldInfo(qr, "", "10030/CYS#2").FieldName)
        Assert.Equal("#NA Invalid FieldId", New ClsFieldInfo(qr, "", "55555").FieldName)
        Assert.Equal("#NA Invalid FieldId", New ClsFieldInfo(qr, "", "99999999999").FieldName)
        Dim again As New ClsFieldInfo(qr, "", " 10030 ")
        Assert.Equal({"10030", "11701", "11601"}, qr.QrFieldListUnique.Cast(Of ClsFieldInfo).Select(Function(f) CStr(f.FieldId)).ToArray())
        Assert.Equal(7, qr.QrFieldListAll.Count)
    End Sub

    <Fact>
    Public Sub CurrencySourcesAndRates()
        ' A field's conversion source, split by year dependence for quotes, gives the fields that
        ' hold the conversion date and the currency.
        Dim keys = {("ANA", 1, CObj(2023), "ANA", 11600), ("QUO", 0, CObj(2023), "QUO0", 11821), ("QUO", 1, CObj(2023), "QUO1", 11839),
                    ("QUO", 1, CObj("2023-Q2"), "QUO2", 11839), ("QUO", 4, CObj(2023), "QUO4", 11839)}
        For Each k In keys
            Dim key = ModCurrency.GetKeyForCurrency(New ClsDicoItem With {.CurrencyConvSource = k.Item1, .IsYearDependent = k.Item2}, k.Item3)
            Assert.Equal(k.Item4, key)
            Assert.Equal(k.Item5, ModCurrency.GetReferenceCurrency(LCase(key)).FidCurrency)
        Next

        ' Rates are per USD; a missing day takes the next, then the previous one.
        ModCurrency.AddCurrency("EUR", "19990104", 1.1)
        ModCurrency.AddCurrency("GBP", "19990105", 1.25)
        Assert.Equal(1.25 / 1.1, ModCurrency.CurrencyConverter("GBP", "EUR", "19990104"), 9)
        Assert.Equal(1.1, ModCurrency.CurrencyConverter("EUR", "USD", "19990105"), 9)
        Assert.Equal(0.0, ModCurrency.CurrencyConverter("GBP", "EUR", "19990110"))
        Assert.Equal(0.51129188119621853, ModCurrency.ConvertToEUR("dem"))
        Assert.Equal({"LOCAL", "LOCINF", "REF"}, {"loc", "Ref", "reference"}.Select(Function(c) ModCurrency.transformLocalCurrencies(c)).ToArray())
    End Sub

    ''' <summary>A portal answer's table is read whole, as ModCookieWebClientOld.ParseResponse reads it (which
    ''' cannot load here: ModMain): a last row narrower than the first, and the rows after a table nested in a cell.</summary>
    <Fact>
    Public Sub PortalAnswerTablesKeepEveryRow()
        Dim table As Array = New ClsHtmlParser("", "<table><tr><td>a</td><td>b</td></tr><tr><td>c</td></tr></table>").GetSimpleHtml()
        Assert.Equal({"a", "b", "c", Nothing}, table.Cast(Of Object)().ToArray())
        table = New ClsHtmlParser("", "<table><tr><td><table><tr><td>x</td></tr></table></td></tr><tr><td>c</td></tr></table>").GetSimpleHtml()
        Assert.Equal("c", table(UBound(table), 0))
    End Sub

    <Fact>
    Public Sub KeywordSearchByIdNameAndAlias()
        LoadDictionary()
        ModKeywordSearch.ReadAliasXML()
        ModKeywordSearch.ReadPoidsXML()
        Dim ids = Function(k As String) ModKeywordSearch.KeywordSearch(k).Select(Function(f) f.FieldId).ToArray()
        Assert.Equal({"10001"}, ids("10001"))
        Assert.Equal({"10001", "11710"}, ids("net sal"))
        ' "Sales" is an alias of REVENUE, and so is "Turnover"; a plural loses its final S.
        Assert.Equal({"10001", "11710"}, ids("turnovers"))
        Assert.Equal({"10020", "11712"}, ids("profit per share"))
        Assert.Empty(ids("  "))
        Assert.Equal(0.0, ModKeywordSearch.FindKeywords({"-"}, "-"))

        ' A company search sends its match level with a "." in any culture.
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Try
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("fr-FR")
            Assert.Equal("&match=0.6000&mode=nogues", New ClsSearchEfCode().GetEndParameter("", 0.6, False))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

End Class
