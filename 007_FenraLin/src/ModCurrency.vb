' Converts financial field values between currencies for quick reports and returns the multiplier
' to apply to them. GetRate is the main entry: it picks a reference-currency row by the field's
' conversion source, finds a conversion date through GetFYE, reads the company's currency code and
' converts it with CurrencyConverter, which uses rates stored earlier by AddCurrency in a
' module-level collection. A second path, GetCurrencyConvertion, loads daily quote series on
' demand into MapCurrency and pads the gaps so every calendar day has a rate. Both stores treat
' USD as rate 1 and GBX as one hundredth of GBP. The thirteen codes in isEURZone take fixed euro
' multipliers instead of a market rate.
Imports Lantetix.Excel.Common
Imports log4net

Module ModCurrency

    ''' <summary>
    ''' Cache for GetCurrencyConvertion, mapping currency code to quote date to closing value.
    ''' FillCurrencyRate and FillPadding fill it, and ResetCur never clears it. USD is never stored
    ''' here, because HasValue and ConvertCurrency treat it as 1.
    ''' </summary>
    Private MapCurrency As Dictionary(Of String, Dictionary(Of Date, Double)) = New Dictionary(Of String, Dictionary(Of Date, Double))

    ''' <summary>
    ''' Rates added by AddCurrency, keyed by the upper-cased currency code followed by the
    ''' eight-digit yyyyMMdd date text. It stays Nothing until the first AddCurrency call, and
    ''' ResetCur sets it back to Nothing.
    ''' </summary>
    Dim CurrConvToUSDTable As Collection
    ''' <summary>
    ''' Latest date seen by AddCurrency. It is declared without a type, so it holds an Object and
    ''' the comparison in AddCurrency is late-bound.
    ''' </summary>
    Dim LastCurDate
    Private ReadOnly Log As ILog = LogManager.GetLogger("ModCurrency")

    ''' <summary>
    ''' One row of the lookup table used by GetRate and GetCurrencyFromSource. FidCurrency is the
    ''' field holding the company's currency code, and FidFYE is the field GetFYE reads for the
    ''' conversion date. IsForecast sends GetRate through the call with isJCF set. FidFYE values -1
    ''' and -2 are markers that GetRate handles itself instead of calling GetFYE.
    ''' </summary>
    Public Structure ReferenceCurrency
        Public DataSourceCode As String
        Public FidFYE As Integer
        Public FidCurrency As Integer
        Public IsForecast As Boolean
        Public Sub New(ByVal myCur As String, ByVal myId1 As Integer, ByVal myId2 As Integer, ByVal myIsForecast As Boolean)
            DataSourceCode = myCur
            FidFYE = myId1
            FidCurrency = myId2
            IsForecast = myIsForecast
        End Sub
    End Structure

    '/*Original order is INL, WVBLTM, FACLTM, WVBNETDEBTLT, FACNETDEBTLT, INF, ANA, REU, ReS, Fac,MST */
    Dim ReferenceCurrencyTable() As ReferenceCurrency = { _
       New ReferenceCurrency("ANA", 11601, 11600, False), _
       New ReferenceCurrency("INF", 51601, 51600, False), _
       New ReferenceCurrency("INL", 61601, 61600, False), _
       New ReferenceCurrency("WVBLTM", 64601, 64600, False), _
       New ReferenceCurrency("FACLTM", 65601, 65600, False), _
       New ReferenceCurrency("WVBNETDEBTLT", 64603, 64604, False), _
       New ReferenceCurrency("FACNETDEBTLT", 65603, 65604, False), _
       New ReferenceCurrency("MST", 11601, 11606, False), _
       New ReferenceCurrency("FAC", 11725, 11701, True), _
       New ReferenceCurrency("RES", 11755, 11731, True), _
       New ReferenceCurrency("REU", 11616, 11615, False), _
       New ReferenceCurrency("BNP", 70101, 70018, False), _
       New ReferenceCurrency("BNL", 70009, 70087, False), _
       New ReferenceCurrency("SG", 49391, 49019, False), _
       New ReferenceCurrency("QUO0", -1, 11821, False), _
       New ReferenceCurrency("QUO1", 51601, 11839, False), _
       New ReferenceCurrency("QUO2", 11616, 11839, False), _
       New ReferenceCurrency("QUO4", -2, 11839, False)}

    ''' <summary>
    ''' Searches ReferenceCurrencyTable linearly after upper-casing the input, and the first match
    ''' wins. With no match it returns a default structure whose DataSourceCode is Nothing, which
    ''' callers test with IsNothing to raise error 3421.
    ''' </summary>
    Public Function GetReferenceCurrency(ByVal DataSourceCode As String) As ReferenceCurrency
        DataSourceCode = UCase(DataSourceCode)
        For i = 0 To UBound(ReferenceCurrencyTable)
            If ReferenceCurrencyTable(i).DataSourceCode = DataSourceCode Then Return ReferenceCurrencyTable(i)
        Next
        Dim tmpEmpty As ReferenceCurrency
        Return tmpEmpty
    End Function

    ''' <summary>
    ''' Stores one rate for a currency and a date given as yyyyMMdd text. The date is parsed only to
    ''' advance LastCurDate. If parsing fails, the error is logged and the rate is still stored
    ''' under its raw key.
    ''' </summary>
    Public Sub AddCurrency(ByVal theCurr As String, ByVal theDate As String, ByVal theValue As Double)
        Try
            Dim theYear = CInt(Mid(theDate, 1, 4))
            Dim theMonth = CInt(Mid(theDate, 5, 2))
            Dim theDay = CInt(Mid(theDate, 7, 2))
            Dim aDate As Object = DateSerial(theYear, theMonth, theDay)
            If aDate > LastCurDate Then LastCurDate = aDate
        Catch ex As Exception
            Log.Error("AddCurrency", ex)
        End Try
        If CurrConvToUSDTable Is Nothing Then CurrConvToUSDTable = New Collection
        ' A repeated code and date keeps the first value, because Collection.Add would throw on a
        ' duplicate key.
        If Not CurrConvToUSDTable.Contains(UCase(theCurr) & theDate) Then CurrConvToUSDTable.Add(theValue, UCase(theCurr) & theDate)
    End Sub

    Public Sub ResetCur()
        ' Clears only the AddCurrency store, and only when ActiveJob is at most 1. MapCurrency
        ' keeps its quotes across resets.
        If ModMain.ActiveJob <= 1 Then
            CurrConvToUSDTable = Nothing
            LastCurDate = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Returns the stored rate for the exact code and date key. It returns 0 when the key is
    ''' missing or reading fails, and extractValue treats that 0 as not found. It expects
    ''' AddCurrency to have created the table first. For GBX the GBP rate of the same date is read
    ''' and scaled by 0.01, so 1.3 gives 0.013.
    ''' </summary>
    Public Function extractValueDate(ByVal curr As String, ByVal theDate As String) As Double
        If CurrConvToUSDTable.Contains(curr & theDate) Then
            Try
                If curr = "GBX" Then
                    extractValueDate = CurrConvToUSDTable("GBP" & theDate) * 0.01
                Else
                    extractValueDate = CurrConvToUSDTable(curr & theDate)
                End If
                Return extractValueDate
            Catch ex As Exception
                Log.Error("extractValueDate", ex)
                extractValueDate = 0
            End Try
        End If
    End Function

    ''' <summary>
    ''' Tries the exact date, then the next day, then the previous day, and stops at the first
    ''' nonzero rate. USD returns 1 without any lookup. If all three tries miss, the result is 0,
    ''' and an empty next or previous date string simply finds no key.
    ''' </summary>
    Public Function extractValue(ByVal curr As String, ByVal theDate As String, ByVal TheNextDate As String, ByVal ThePrevDate As String) As Double

        If UCase(curr) = "USD" Then
            extractValue = 1
            Exit Function
        End If
        extractValue = extractValueDate(curr, theDate)
        If extractValue = 0 Then extractValue = extractValueDate(curr, TheNextDate)
        If extractValue = 0 Then extractValue = extractValueDate(curr, ThePrevDate)

    End Function
    ''' <summary>
    ''' Returns the ratio of Curr1's stored rate to Curr2's, each found with a one-day tolerance
    ''' either side of theDate. For example, rates of 1.25 and 0.8 give 1.5625. It returns 0 for a
    ''' date shorter than eight characters, for a code not exactly three characters long or for a
    ''' missing rate. It returns 1 when both codes are equal.
    ''' </summary>
    Public Function CurrencyConverter(ByVal Curr1 As String, ByVal Curr2 As String, ByVal theDate As String) As Double
        Dim NextDate As String = ""
        Dim PrevDate As String = ""
        Dim V1 As Double
        Dim V2 As Double
        CurrencyConverter = 0

        If Len(theDate) < 8 Then
            Exit Function
        End If

        If Len(Curr1) <> 3 Or Len(Curr2) <> 3 Or Len(theDate) = 0 Then Exit Function

        If Curr1 = Curr2 Then
            CurrencyConverter = 1
            Exit Function
        End If

        Dim TempYear As Integer
        Dim TempMonth As Integer
        Dim TempDay As Integer

        Try
            TempYear = CInt(Left(theDate, 4))
            TempMonth = CInt(Mid(theDate, 5, 2))
            ' DateSerial rolls the added day over month and year ends, so day 31 of a 31-day month
            ' becomes day 1 of the next month. A non-numeric date leaves NextDate empty and only
            ' logs a warning.
            TempDay = CInt(Mid(theDate, 7, 2)) + 1
            NextDate = DateSerial(TempYear, TempMonth, TempDay).ToString("yyyyMMdd")
        Catch ex As Exception
            Log.Warn("CurrencyConverter", ex)
        End Try

        Try
            TempYear = CInt(Left(theDate, 4))
            TempMonth = CInt(Mid(theDate, 5, 2))
            ' Likewise, day 1 minus one gives day 0, which DateSerial turns into the last day of
            ' the previous month.
            TempDay = CInt(Mid(theDate, 7, 2)) - 1
            PrevDate = DateSerial(TempYear, TempMonth, TempDay).ToString("yyyyMMdd")
        Catch ex As Exception
            Log.Warn("CurrencyConverter", ex)
        End Try

        V1 = extractValue(Curr1, theDate, NextDate, PrevDate)
        ' A zero rate on either side returns 0, which also keeps V1 / V2 from dividing by zero.
        If V1 = 0 Then Exit Function
        V2 = extractValue(Curr2, theDate, NextDate, PrevDate)
        If V2 = 0 Then Exit Function

        CurrencyConverter = V1 / V2

    End Function

    ''' <summary>
    ''' Matches exactly and case-sensitively against thirteen codes, the same set ConvertToEUR has
    ''' multipliers for.
    ''' </summary>
    Public Function isEURZone(ByVal mCur As String) As Boolean
        isEURZone = False

        If mCur = "ATS" Or mCur = "BEF" Or mCur = "DEM" Or mCur = "ESP" Or mCur = "EUR" Or mCur = "FIM" Or mCur = "FRF" Or mCur = "IEP" Or mCur = "ITL" Or mCur = "LUF" Or mCur = "NLG" Or mCur = "PTE" Or mCur = "GRD" Then isEURZone = True
    End Function
    ''' <summary>
    ''' Upper-cases the code, then returns its fixed multiplier. EUR gives 1 and any unlisted code
    ''' gives 0. Callers in this module check isEURZone first, so they never reach the 0 case.
    ''' </summary>
    Public Function ConvertToEUR(ByVal mCur As String) As Double

        Dim currency = UCase(mCur)
        Select Case currency
            Case "ATS" : Return 7.2672834167859702E-02
            Case "BEF" : Return 2.4789352477323938E-02
            Case "DEM" : Return 0.51129188119621853
            Case "ESP" : Return 6.0101210438378228E-03
            Case "EUR" : Return 1
            Case "FIM" : Return 0.16818792646151104
            Case "FRF" : Return 0.15244901723741041
            Case "IEP" : Return 1.2697380784291816
            Case "ITL" : Return 5.1645689908948637E-04
            Case "LUF" : Return 2.4789352477323938E-02
            Case "NLG" : Return 0.45378021609013887
            Case "PTE" : Return 4.98797897068066E-03
            Case "GRD" : Return 2.9347028613352899E-03
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Used only for the LOCAL result currency. A euro-zone source code yields its euro multiplier,
    ''' and any other code yields 1, meaning no conversion.
    ''' </summary>
    Private Function EuroCheck(ByVal ResCurr As String, ByVal SourceCur As String) As Double
        If isEURZone(SourceCur) And ResCurr = "LOCAL" Then
            Return ConvertToEUR(SourceCur)
        Else
            Return 1
        End If
    End Function

    ''' <summary>
    ''' Reads the currency code stored in field CurrFieldId for company EfCode and turns it into a
    ''' multiplier. Year-independent fields (IsYearDependent 0 or 4) come from SingleDataCollection.
    ''' Other fields come from YearDataCollection for an Integer or Date period, with a Date reduced
    ''' to its year, and from InterimDataCollection for any other period. Any exception is logged
    ''' and gives 0.
    ''' </summary>
    Public Function GetRateFromSource(ByVal myQR As ClsQuickReport, ByVal EfCode As String, ByVal CurrFieldId As Integer, ByVal PeriodCode As Object, ByVal ResCurr As String, ByVal FYE As Object, Optional isJCF As Boolean = False, Optional ByVal fId As String = "", Optional isLTMField As Boolean = False) As Double

        Dim SingleFieldValue As ClsFieldData = Nothing
        Dim InterimFieldValue As ClsFieldInterimData = Nothing
        Dim myDate As String
        Dim Curr As String
        Dim tmpValue As Object = Nothing
        Dim DicoItem As ClsDicoItem = Nothing
        GetRateFromSource = 0

        Try
            DicoItem = GetDicoInfo(CurrFieldId)
            If DicoItem.IsYearDependent = 0 Or DicoItem.IsYearDependent = 4 Then
                Try
                    tmpValue = myQR.SingleDataCollection(EfCode & CurrFieldId)
                    ' For LTM fields a GBX code is read as GBP at this point, so the 0.01 pence
                    ' factor below never applies to them.
                    If isLTMField And CStr(tmpValue).Equals("GBX") Then
                        tmpValue = "GBP"
                    End If
                Catch ex As Exception
                    Log.Error("GetRateFromSource", ex)
                End Try

            Else
                If TypeOf PeriodCode Is Integer Then
                    ' A company without this year field gives 0 without logging.
                    If Not myQR.YearDataCollection.Contains(EfCode & CurrFieldId) Then
                        GetRateFromSource = 0
                        Exit Function
                    End If
                    SingleFieldValue = myQR.YearDataCollection(EfCode & CurrFieldId)
                    tmpValue = SingleFieldValue.ClsFieldData_GetYearValue(PeriodCode)
                ElseIf TypeOf PeriodCode Is Date Then
                    PeriodCode = Year(CDate(PeriodCode))
                    If Not myQR.YearDataCollection.Contains(EfCode & CurrFieldId) Then
                        GetRateFromSource = 0
                        Exit Function
                    End If
                    SingleFieldValue = myQR.YearDataCollection(EfCode & CurrFieldId)
                    tmpValue = SingleFieldValue.ClsFieldData_GetYearValue(PeriodCode)
                Else
                    InterimFieldValue = myQR.InterimDataCollection(EfCode & CurrFieldId)
                    tmpValue = InterimFieldValue.GetInterimValueP(CStr(PeriodCode), DicoItem, myQR)
                End If
            End If
            myDate = tmpValue

            ' #NA marks an unavailable code, so internal error 2121 is raised and the rate is 0.
            If myDate = "#NA" Then
                EfInternalError(2121, "", True)
                GetRateFromSource = 0
                Exit Function
            End If

            Curr = myDate
            ' Conversion always uses the GBP rate. The pence factor is applied afterwards, based
            ' on the original code kept in myDate.
            If Curr = "GBX" Then Curr = "GBP"

            If ResCurr <> "LOCAL" Then
                ' FYE supplies the yyyyMMdd conversion date for CurrencyConverter.
                GetRateFromSource = CurrencyConverter(Curr, ResCurr, CStr(FYE))
            Else
                GetRateFromSource = EuroCheck(ResCurr, myDate)
            End If

            ' When isJCF is set, the 0.01 pence factor applies only to the listed field ids;
            ' otherwise it applies to every GBX value. For example, a GBP-to-USD rate of 1.25
            ' becomes 0.0125 for a GBX figure.
            If isJCF Then
                If UCase(myDate) = "GBX" Then
                    If fId = "11702" Or fId = "11706" Or fId = "11719" Or fId = "11254" Or fId = "11255" Or fId = "11256" Or fId = "11732" Or fId = "11736" Or
                            fId = "11749" Or fId = "11973" Or fId = "11974" Or fId = "11975" Or fId = "11976" Or fId = "11280" Or fId = "11281" Or fId = "11282" Then
                        GetRateFromSource = GetRateFromSource * 0.01
                    End If
                End If
            Else
                If myDate = "GBX" Then GetRateFromSource = GetRateFromSource * 0.01
            End If

        Catch ex As Exception
            Log.Error("GetRateFromSource", ex)
            GetRateFromSource = 0
        End Try


    End Function

    ''' <summary>
    ''' Returns the field's conversion source unchanged, except that QUO is split by how the field
    ''' depends on periods. Dependency 0 gives QUO0, 1 gives QUO1 for a numeric period and QUO2
    ''' otherwise, and 4 gives QUO4. QUO with any other dependency stays QUO, which has no table
    ''' row, so GetReferenceCurrency returns the empty entry.
    ''' </summary>
    Public Function GetKeyForCurrency(ByVal DicoItem As ClsDicoItem, ByVal PeriodCode As Object) As String
        GetKeyForCurrency = DicoItem.CurrencyConvSource
        If DicoItem.CurrencyConvSource = "QUO" Then
            If DicoItem.IsYearDependent = 0 Then
                GetKeyForCurrency = "QUO0"
            ElseIf DicoItem.IsYearDependent = 1 Then
                If IsNumeric(PeriodCode) Then GetKeyForCurrency = "QUO1" Else GetKeyForCurrency = "QUO2"
            ElseIf DicoItem.IsYearDependent = 4 Then
                GetKeyForCurrency = "QUO4"
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the multiplier for one field value of one company in the requested result currency.
    ''' Non-scalable fields, fields without a conversion source and an empty ResCurr get 1, and
    ''' errors give 0. PeriodCode is ByRef and may be rewritten here or inside GetFYE, so the caller
    ''' sees the changed value.
    ''' </summary>
    Public Function GetRate(ByRef myQr As ClsQuickReport, ByRef DicoItem As ClsDicoItem, ByVal ResCurr As String, ByRef PeriodCode As Object, ByVal EfCode As String) As Double

        If Not DicoItem.IsScalableField Or DicoItem.CurrencyConvSource = "" Or ResCurr = "" Then Return 1

        GetRate = 0
        Dim SourceCurr As String

        If TypeOf PeriodCode Is String Then
            ' A string period is an interim code and must be exactly seven characters; otherwise
            ' error 4678 is raised and the rate is 0.
            If Len(PeriodCode) <> 7 Then
                EfInternalError(4678, "", True)
                Exit Function
            End If
        End If

        ' Work Around: to avoid conversion from EUR before Year 1999
        If ResCurr = "EUR" Then
            ' For EUR results, a euro-zone source currency takes its fixed multiplier directly and
            ' skips the dated market lookup below.
            SourceCurr = GetCurrencyFromSource(myQr, EfCode, DicoItem, PeriodCode)
            If isEURZone(SourceCurr) Then
                Return ConvertToEUR(SourceCurr)
            End If
        End If

        Dim CurrencyKey = GetKeyForCurrency(DicoItem, PeriodCode)
        Dim refCur = GetReferenceCurrency(CurrencyKey)


        ' An unknown key arrives here as the default structure with DataSourceCode Nothing.
        If IsNothing(refCur.DataSourceCode) Then
            EfInternalError(3421, "Dictionary Error : Unknown currency source", True) : GetRate = 0 : Exit Function
        End If
        Dim myFYE As String = ""
        If refCur.FidFYE <> -1 And refCur.FidFYE <> -2 Then
            ' Patch for Local Currency of the reference
            If CurrencyKey.Equals("INL") Or CurrencyKey.Equals("WVBLTM") Or CurrencyKey.Equals("FACLTM") Or
                    CurrencyKey.Equals("WVBNETDEBTLT") Or CurrencyKey.Equals("FACNETDEBTLT") Then
                ' For these sources a Date period is cut to its year first, so GetFYE looks the
                ' year up in the fiscal-year-end field instead of formatting the date itself.
                If TypeOf PeriodCode Is Date Then PeriodCode = Year(CDate(PeriodCode))
            End If
            myFYE = GetFYE(myQr, PeriodCode, EfCode, CInt(refCur.FidFYE))
            ' Error 3534 is raised, but the rate is still computed with the returned value.
            If IsNothing(myFYE) Then EfInternalError(3534, "", True)
        End If
        If refCur.IsForecast Then
            GetRate = GetRateFromSource(myQr, EfCode, refCur.FidCurrency, PeriodCode, ResCurr, myFYE, True, DicoItem.FieldId)
        Else
            ' Marker -1 (QUO0) converts at the current server date. Marker -2 (QUO4) uses the
            ' period itself as the conversion date and then reads the code with PeriodCode set to
            ' -1.
            If refCur.FidFYE = -1 Then
                myFYE = GetLastDateIso()
            ElseIf refCur.FidFYE = -2 Then
                myFYE = PeriodCode
                PeriodCode = -1
            End If
            GetRate = GetRateFromSource(myQr, EfCode, refCur.FidCurrency, PeriodCode, ResCurr, myFYE)
        End If

    End Function

    ''' <summary>
    ''' Returns the conversion date as yyyyMMdd text and falls back to the current server date in
    ''' most unclear cases. A Date period is formatted directly without reading any field. An
    ''' Integer -1 period is first replaced by the current date string. Because PeriodCode is ByRef,
    ''' that string is passed back to the caller and is then handled here as an interim period.
    ''' </summary>
    Public Function GetFYE(ByVal myQR As ClsQuickReport, ByRef PeriodCode As Object, ByVal EfCode As String, ByVal FYEFieldId As Integer) As String

        Dim SingleFieldValue As ClsFieldData = Nothing
        Dim InterimFieldValue As ClsFieldInterimData = Nothing
        Dim tmpValue As Object

        Dim tmpDicoValue As ClsDicoItem = Nothing

        GetFYE = 0

        If TypeOf PeriodCode Is Integer Then
            If PeriodCode = -1 Then PeriodCode = GetLastDateIso()
        End If

        If TypeOf PeriodCode Is Date Then
            GetFYE = Format(PeriodCode, "yyyyMMdd")
            Exit Function
        End If

        Try 'Try Catch block extended to endfunction because of NA error returned by COM server from 161227-01

            tmpDicoValue = GetDicoInfo(FYEFieldId)
            If tmpDicoValue Is Nothing Then
                Log.Info("GetFYE (2356)")
            End If

            ' Field id 0 means there is no fiscal-year-end field, so the current date is used.
            If FYEFieldId = 0 Then
                GetFYE = GetLastDateIso()
                Exit Function
            End If

            Dim tmpDate As Date

            If TypeOf PeriodCode Is Integer Then
                ' Year-independent FYE fields hold a single date for the company in
                ' SingleDataCollection.
                If tmpDicoValue.IsYearDependent = 0 Then
                    tmpDate = CDate(myQR.SingleDataCollection(EfCode & FYEFieldId))
                    If IsNothing(tmpDate) Then
                        GetFYE = GetLastDateIso()
                        Exit Function
                    Else
                        GetFYE = Format(tmpDate, "yyyyMMdd")
                        Exit Function
                    End If
                Else
                    SingleFieldValue = myQR.YearDataCollection(EfCode & FYEFieldId)

                    If tmpDicoValue.IsYearDependent = 0 Then
                        GetFYE = GetLastDateIso()
                        Exit Function
                    Else
                        tmpValue = SingleFieldValue.ClsFieldData_GetYearValue(PeriodCode)
                        ' A stored date later than now is replaced by the current date, and a past
                        ' date is used as is. An empty value also gives the current date. Any
                        ' other non-date value raises error 3214 and returns the report's default
                        ' value.
                        If tmpDicoValue.FieldType = "D" And TypeOf tmpValue Is Date Then
                            If tmpValue > Date.Now Then
                                'Rules engine does not like Date bigger than instrument's expiry
                                GetFYE = GetLastDateIso()
                                Exit Function
                            Else
                                GetFYE = Format(tmpValue, "yyyyMMdd")
                                Exit Function
                            End If
                        Else
                            If tmpValue = "" Then
                                GetFYE = GetLastDateIso()
                                Exit Function
                            Else
                                EfInternalError(3214, "", False)
                                GetFYE = myQR.QrOptions.GetDefaultValue
                                Exit Function
                            End If
                        End If
                    End If
                End If
            ElseIf TypeOf PeriodCode Is String Then
                InterimFieldValue = myQR.InterimDataCollection(EfCode & FYEFieldId)
                tmpValue = InterimFieldValue.GetInterimValueP(CStr(PeriodCode), tmpDicoValue, myQR)
                If tmpDicoValue.FieldType = "D" And TypeOf tmpValue Is Date Then
                    If tmpValue > Date.Today Then
                        'Rules engine does not like Date bigger than instrument's expiry
                        GetFYE = GetLastDateIso()
                        Exit Function
                    Else
                        GetFYE = Format(tmpValue, "yyyyMMdd")
                        Exit Function
                    End If
                Else
                    ' For a non-date interim value the current date is used. The exception is when
                    ' the period compares at or above the current year and the value equals the
                    ' report default; then that value is formatted instead.
                    If PeriodCode >= GetLastDateYear() And tmpValue = myQR.QrOptions.GetDefaultValue Then
                        GetFYE = Format(tmpValue, "yyyyMMdd")
                        Exit Function
                    Else
                        GetFYE = GetLastDateIso()
                        Exit Function
                    End If
                End If
            Else
                ' Any period type other than Integer, String or Date, such as Long or Double,
                ' raises error 3215 and returns the default value.
                EfInternalError(3215, "", False)
                GetFYE = myQR.QrOptions.GetDefaultValue
                Exit Function
            End If
        Catch ex As Exception
            ' Any exception in the lookups falls back to the current date.
            Log.Error("GetFYE", ex)
            GetFYE = GetLastDateIso()
        End Try
    End Function

    ''' <summary>
    ''' Returns the current date of the server clock held in UserProfile, as yyyyMMdd text. It
    ''' serves as the fallback conversion date throughout the module.
    ''' </summary>
    Public Function GetLastDateIso() As String
        Return UserProfile.SydatixServerSysTime.ToString("yyyyMMdd")
    End Function

    Public Function GetLastDateYear() As Integer
        Return UserProfile.SydatixServerSysTime.Year
    End Function

    ''' <summary>
    ''' Returns the company's currency code for the field's conversion source, with GBX reported as
    ''' GBP. With the default period -1, FAC, RES and ANA sources read the year collection at -1,
    ''' and other sources read the single-value collection. With another integer period, FAC and RES
    ''' still read -1 while the rest read that year. String periods read the interim value, and
    ''' other types read the single value or return the report default if it is absent.
    ''' </summary>
    Public Function GetCurrencyFromSource(ByRef myQR As ClsQuickReport, ByVal EfCode As String, ByRef DicoEntry As ClsDicoItem, Optional ByVal PeriodCode As Object = -1) As String
        Try
            GetCurrencyFromSource = ""
            Dim CurrFieldId As Integer = 0
            Dim CurrencyKey As String
            Dim tmpCurrencyItem As ClsDicoItem
            Dim SingleFieldValue As ClsFieldData = Nothing
            Dim InterimFieldValue As ClsFieldInterimData = Nothing

            CurrencyKey = GetKeyForCurrency(DicoEntry, PeriodCode)
            Dim refCur = GetReferenceCurrency(CurrencyKey)
            If IsNothing(refCur.DataSourceCode) Then
                EfInternalError(3421, "Unknown currency source", True)
                Return 0
            End If

            tmpCurrencyItem = GetDicoInfo(refCur.FidCurrency)

            If TypeOf PeriodCode Is Integer Then
                If PeriodCode = -1 Then
                    If DicoEntry.CurrencyConvSource = "FAC" Or DicoEntry.CurrencyConvSource = "RES" Or DicoEntry.CurrencyConvSource = "ANA" Then
                        SingleFieldValue = myQR.YearDataCollection(EfCode & refCur.FidCurrency)
                        GetCurrencyFromSource = SingleFieldValue.ClsFieldData_GetYearValue(-1)
                    Else
                        GetCurrencyFromSource = myQR.SingleDataCollection(EfCode & refCur.FidCurrency)
                    End If
                Else
                    SingleFieldValue = myQR.YearDataCollection(EfCode & refCur.FidCurrency)
                    If DicoEntry.CurrencyConvSource = "FAC" Or DicoEntry.CurrencyConvSource = "RES" Then
                        GetCurrencyFromSource = SingleFieldValue.ClsFieldData_GetYearValue(-1)
                    Else
                        GetCurrencyFromSource = SingleFieldValue.ClsFieldData_GetYearValue(PeriodCode)
                    End If
                End If
            ElseIf TypeOf PeriodCode Is String Then
                InterimFieldValue = myQR.InterimDataCollection(EfCode & refCur.FidCurrency)
                GetCurrencyFromSource = InterimFieldValue.GetInterimValueP(CStr(PeriodCode), tmpCurrencyItem, myQR)
            Else
                If Not myQR.SingleDataCollection.Contains(EfCode & refCur.FidCurrency) Then
                    Return myQR.QrOptions.GetDefaultValue
                Else
                    GetCurrencyFromSource = myQR.SingleDataCollection(EfCode & refCur.FidCurrency)
                End If
            End If
            If UCase(GetCurrencyFromSource) = "GBX" Then GetCurrencyFromSource = "GBP"
        Catch ex As Exception
            Log.Error("GetCurrencyFromSource", ex)
            GetCurrencyFromSource = myQR.QrOptions.GetDefaultValue
        End Try
    End Function

    ''' <summary>
    ''' Returns the factor that turns an amount in currencyFrom into currencyTo on dateQuotation,
    ''' loading any missing quote series first. GBX is handled as GBP with a factor of 100: GBX to
    ''' GBP gives 0.01, GBP to GBX gives 100 and GBX to GBX gives 1. Invalid codes throw from
    ''' HasValue, and a series lacking the date throws from FillCurrencyRate.
    ''' </summary>
    Public Function GetCurrencyConvertion(ByVal currencyFrom As String, ByVal currencyTo As String, ByVal dateQuotation As DateTime) As Double
        Dim ccyf As String = currencyFrom
        Dim ccyt As String = currencyTo
        ' ccyf keeps the original source code and ccyt becomes the code actually looked up, so the
        ' later checks can still tell GBX apart from GBP.
        If "GBX".Equals(ccyf) Then
            currencyFrom = "GBP"
            If currencyFrom = currencyTo Then 'GBX -> GBP
                Return 0.01
            End If
        End If
        If "GBX".Equals(currencyTo) Then
            ccyt = "GBP"
            If ccyf = currencyTo Then 'GBX -> GBX
                Return 1
            End If
            If ccyf = "GBP" Then 'GBP -> GBX
                Return 100
            End If
        End If
        If currencyFrom = currencyTo Then
            Return 1
        End If
        If Not HasValue(currencyFrom, dateQuotation) Then 'Charge the rate of the currency from the ServerDB
            FillCurrencyRate(currencyFrom, dateQuotation)
        End If
        If Not HasValue(ccyt, dateQuotation) Then 'Charge the rate of the currency from the ServerDB
            FillCurrencyRate(ccyt, dateQuotation)
        End If

        Dim cr = ConvertCurrency(currencyFrom, ccyt, dateQuotation)
        ' For example, a GBP-to-USD factor of 1.25 gives 0.0125 for GBX to USD, and USD to GBX
        ' multiplies the USD-to-GBP factor by 100.
        If "GBX".Equals(ccyf) Then cr = cr / 100 'GBX -> Non GBP
        If "GBX".Equals(currencyTo) Then cr = cr * 100 'Non GBP ->  GBX
        Return cr
    End Function

    ''' <summary>
    ''' Throws ArgumentException for any code rejected by IsValidCurrencyCode. USD is always
    ''' available. Other codes need an entry for the exact DateTime, so a value carrying a time of
    ''' day finds nothing.
    ''' </summary>
    Private Function HasValue(ByVal currencyCode As String, ByVal dateQuotation As DateTime) As Boolean
        If Not ModServerTables.IsValidCurrencyCode(currencyCode) Then
            Log.ErrorFormat("Currency: {0} is not a valid currency code", currencyCode)
            Throw New ArgumentException("Illegal conversion of currency")
        End If
        If "USD".Equals(currencyCode) Then
            Return True
        Else
            Return MapCurrency.ContainsKey(currencyCode) AndAlso MapCurrency(currencyCode).ContainsKey(dateQuotation)
        End If
    End Function

    ''' <summary>
    ''' Both rates share one base in which USD is 1, so dividing them gives the cross rate; for
    ''' example, 1.25 over 0.8 gives 1.5625. Callers must have checked HasValue first, otherwise the
    ''' dictionary lookup throws KeyNotFoundException.
    ''' </summary>
    Private Function ConvertCurrency(ByVal currencyFrom As String, ByVal currencyTo As String, ByVal dateQuotation As DateTime) As Double
        Dim rateFrom As Double = If("USD".Equals(currencyFrom), 1, MapCurrency(currencyFrom)(dateQuotation))
        Dim rateTo As Double = If("USD".Equals(currencyTo), 1, MapCurrency(currencyTo)(dateQuotation))
        Return rateFrom / rateTo
    End Function

    ''' <summary>
    ''' Loads daily closes for one currency from the server into MapCurrency and fills the calendar
    ''' gaps. A start date later than ten years before now is moved back to ten years before now, so
    ''' one fetch covers that span and later dates hit the cache. It throws if the loaded data still
    ''' has no value on startDate.
    ''' </summary>
    Private Sub FillCurrencyRate(ByVal currencyCode As String, ByVal startDate As DateTime)
        'Get the series from the ServerDB
        Dim tsCurrency = New ClsTimeSeries(Nothing)
        tsCurrency.TSOptions = New ClsTSOPtion
        tsCurrency.TSOptions.Frequency = FrequencyEnum.Daily
        tsCurrency.TSOptions.QuotesLastPeriod = "Y"
        tsCurrency.TSOptions.QuotesLastPeriodN = 10
        tsCurrency.TSOptions.TsDisplay = 3
        tsCurrency.TSOptions.QuotesModel = "QSA"
        tsCurrency.TSOptions.QuotesGenHeader = True
        tsCurrency.TSOptions.QuotesMaxDate = "Yesterday"
        tsCurrency.TSOptions.QuotesMinDate = startDate
        tsCurrency.SetEfCode(New Collection From {currencyCode})
        If Date.Compare(startDate, DateTime.Now.AddYears(-10)) > 0 Then
            tsCurrency.TSOptions.QuotesMinDate = DateTime.Now.AddYears(-10)
        End If
        tsCurrency.GetData()

        ' Only the first returned series is used, and its Prices must not be empty because the
        ' loop starts from Prices(0). Entries are keyed by the code the series reports.
        Dim momentum As TSQuotes = tsCurrency.ColOneTS(1)
        If Not MapCurrency.ContainsKey(momentum.Code) Then
            MapCurrency(momentum.Code) = New Dictionary(Of DateTime, Double)()
        End If
        Dim dateBeforeQuote As DateTime = momentum.Prices(0).Date
        For Each price As PriceParis In momentum.Prices
            MapCurrency(momentum.Code)(price.Date) = price.Close
            ' The current close is stored before padding, and the padding copies the previous
            ' quote forward over the days in between. For example, closes on a Friday and the next
            ' Monday leave Saturday and Sunday with Friday's close. On the first price the range
            ' is empty, so nothing is padded.
            FillPadding(momentum.Code, dateBeforeQuote, price.Date.AddDays(-1))
            dateBeforeQuote = price.Date
        Next
        If Not HasValue(currencyCode, startDate) Then
            Throw New Exception(String.Format("There is no quotation of {0} at {1:d}", currencyCode, startDate))
        End If
    End Sub

    'Assure the use of the last value of a price in case of missing data 
    Private Sub FillPadding(ByVal code As String, ByVal previousDate As Date, ByVal dtQuote As Date)
        ' Copies the value at previousDate into each following day, up to and including dtQuote,
        ' and does nothing if dtQuote is not after previousDate. previousDate must already have a
        ' value in MapCurrency(code).
        While previousDate < dtQuote
            Dim padDate As Date = previousDate.AddDays(1)
            MapCurrency(code)(padDate) = MapCurrency(code)(previousDate)
            previousDate = padDate
        End While
    End Sub

    ''' <summary>
    ''' Builds a throwaway quick report that requests only field 11821, the currency field QUO0 also
    ''' reads, for the given codes. It loads the report and returns its single-value collection,
    ''' which this module reads elsewhere with keys made of the code followed by the field id. Any
    ''' failure is logged and rethrown wrapped.
    ''' </summary>
    Public Function GetMarketCurrencyFromServer(ByVal codeItems As Collection) As Collection
        Try
            Dim myQr = New ClsQuickReport
            myQr.QrOptions = New ClsQrOption
            myQr.QrFieldListUnique = New Collection From {"11821"}
            myQr.QrCompanyListUnique = codeItems
            LoadData(myQr, myQr.mySID)
            Return myQr.SingleDataCollection
        Catch ex As Exception
            Log.Error("GetMarketCurrencyFromServer", ex)
            Throw New Exception("Could not recover the currency", ex)
        End Try

    End Function

    ''' <summary>
    ''' The mapping runs both ways: LOC becomes LOCAL and LOCAL becomes LOC, while REF becomes
    ''' LOCINF, and LOCINF and REFERENCE become REF. Any other input is returned upper-cased.
    ''' </summary>
    Public Function transformLocalCurrencies(ByRef selectedCurrency As String) As String
        'We transform the local currency input by the user into the one that the server (rules engine) understands.
        'The server expect for local currency "LOCAL" and for reference currency "LOCINF".

        Select Case selectedCurrency.ToUpper
            ' Select Case compares the upper-cased input, so "loc" and "Local" match too. The
            ' ByRef argument itself is never changed, and a Nothing argument throws on ToUpper.
            Case "LOC"
                Return "LOCAL"
            Case "REF"
                Return "LOCINF"
            Case "LOCAL"
                Return "LOC"
            Case "LOCINF" 'Excel 365 service currency Reference
                Return "REF"
            Case "REFERENCE"
                Return "REF"
            Case Else
                Return selectedCurrency.ToUpper
        End Select

    End Function

End Module
