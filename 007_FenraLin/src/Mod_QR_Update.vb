' Turns one quick-report cell into a display value, working from a company code plus a field and a
' period drawn from two QR_STRUCT descriptors. Set1Field_Bis is the entry point. It resolves the
' code, field, period and refresh, then calls SetFieldHeader to fill the period's YPeriodMode,
' YYearSelected, YYearOffset and OutPeriodCode, and runs CheckFactSetHistory, which may set
' PeriodStatus. It then reads the single, year or interim data collection, keyed by company code
' concatenated with a field id, and applies a currency rate and scale factor. Time-series text
' goes through GetTSField, and currency-code text goes through StringPostConversion. Problems come
' back as "#NA …" or "#Err Rate" strings, "" or the report default value rather than as
' exceptions.
Imports System.Globalization
Imports Lantetix.Excel.Common
Module Mod_QR_Update
    ''' <summary>
    ''' Shared by every function here; errors caught in this module are logged through it and not
    ''' rethrown.
    ''' </summary>
    Private ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger("Mod_QR_Update")

    ''' <summary>
    ''' Performs the following changes to currency fields:
    ''' 1. Replace GBX by GBP
    ''' 2. Outside master mode, with local currency display, show EURO zone currencies as EUR
    ''' </summary>
    Public Function StringPostConversion(ByRef myQR As ClsQuickReport, ByRef DicoEntry As ClsDicoItem, ByRef Data As Object) As Object
        ' Pass-through by default: any field outside the list below, or any value that matches
        ' neither rule, is returned exactly as received.
        Dim FormattedData As Object = Data

        ' Only this fixed set of field ids is treated as holding a currency code; every other
        ' field skips both rewrites.
        If DicoEntry.FieldId = 11600 Or DicoEntry.FieldId = 11606 Or DicoEntry.FieldId = 11615 Or DicoEntry.FieldId = 11701 Or DicoEntry.FieldId = 51600 Or
                    DicoEntry.FieldId = 61600 Or DicoEntry.FieldId = 20022 Or DicoEntry.FieldId = 11821 Or DicoEntry.FieldId = 70018 Or DicoEntry.FieldId = 70087 Or DicoEntry.FieldId = 11839 Or
                DicoEntry.FieldId = 11731 Then
            ' UCase makes the match case-insensitive, so "gbx" also becomes "GBP".
            If UCase(Data) = "GBX" Then FormattedData = "GBP"

            If myQR.QrOptions.IsMasterMode = False Then
                ' The EUR test reads the original Data, not FormattedData, so it does not depend
                ' on the GBX step; in master mode, or when a specific display currency is chosen,
                ' the code is left as is.
                If ModCurrency.isEURZone(Data) And myQR.QrOptions.CurrencyToDisplay = "LOCAL" Then
                    FormattedData = "EUR"
                End If
            End If
        End If

        Return FormattedData
    End Function

    ''' <summary>
    ''' Returns a two-element string array: element 0 is the code for the code column and element 1
    ''' is the label. The label is first chosen by QrDisplayName (1 or any unknown value gives the
    ''' code, 2 the name, 3 "name (code)"), then the company's status in EfcodeReceivedList may
    ''' overwrite one or both elements.
    ''' </summary>
    Public Function GetCompanyNameAndEfCode(myQR As ClsQuickReport, EfCode As String) As Array

        Dim output As Array = Array.CreateInstance(GetType(String), 2)
        Dim outputEfCode As String = ""
        Dim outputCompanyName As String = ""

        Try
            outputEfCode = EfCode

            ' The name is stored in SingleDataCollection under the code followed by "20002". If it
            ' is absent the name stays "", so display mode 2 gives an empty label and mode 3 gives
            ' " (code)".
            If myQR.SingleDataCollection.Contains(EfCode & "20002") = True Then
                outputCompanyName = myQR.SingleDataCollection(EfCode & "20002")
                outputCompanyName = outputCompanyName.Replace("@", "a")
            End If

        Catch ex As Exception
            ' A failed name lookup is only logged; the output is still built from whatever was set
            ' before the failure.
            Log.Error("GetCompanyNameAndEfCode", ex)
        End Try

        output(0) = outputEfCode
        If myQR.QrOptions.QrDisplayName = 1 Then
            output(1) = outputEfCode
        ElseIf myQR.QrOptions.QrDisplayName = 2 Then
            output(1) = outputCompanyName
        ElseIf myQR.QrOptions.QrDisplayName = 3 Then
            ' Example: name "ABC" with code "X1" gives "ABC (X1)".
            output(1) = outputCompanyName & " (" & outputEfCode & ")"
        Else
            output(1) = outputEfCode
        End If

        'Manage Code Change
        Dim statusValue As Integer = -1

        Try
            ' A code missing from the list, or a lookup that throws, overwrites only the label;
            ' element 0 keeps the code. Only status -7 also clears element 0.
            If myQR.EfcodeReceivedList.Contains(EfCode) Then
                statusValue = myQR.EfcodeReceivedList(EfCode)
            Else
                output(1) = "Unknown Company Code"
            End If
        Catch e As Exception
            output(1) = "Unknown Company Code"
        End Try

        ' Any code containing "#ERROR" is forced to status -7, whatever the list holds.
        If EfCode.Contains("#ERROR") Then statusValue = -7

        If statusValue = -7 Then
            output(0) = ""
            output(1) = "Unknown Company Code"
        ElseIf statusValue = -9 Then
            output(0) = EfCode
            output(1) = "Company not in your profile"
        ElseIf statusValue = -12 Then
            Dim oldCode As String = myQR.CodeCompaniesChanged(EfCode)
            ' Both modes show the old code in the label, but only "DATAEFCODE" also puts the old
            ' code in element 0. Any other setting leaves the output from the display-mode step.
            Select Case myQR.QrOptions.QRMergeEfCodeManagement
                Case "WARNING"
                    output(0) = EfCode
                    output(1) = "Company Code has changed (" & oldCode & ")"
                Case "DATAEFCODE"
                    output(0) = oldCode
                    output(1) = "Company Code has changed (" & oldCode & ")"
            End Select
            EfCode = oldCode
        End If

        Return output
    End Function

    ''' <summary>
    ''' Optimized Version of Set1Field
    ''' </summary>
    Public Function Set1Field_Bis(ByRef myQR As ClsQuickReport, ByRef QrStruct1 As ModMain.QR_STRUCT, ByRef QrStruct2 As ModMain.QR_STRUCT, ByRef outputTSComment As Object, ByRef i As Integer, ByRef j As Integer) As Object

        ' Computes one cell. The i and j arguments index outputTSComment, where a time-series
        ' comment is written when AddTSComment is on. The result is a number, a string, "" for a
        ' field/period mismatch, the report default value, or a "#NA …"/"#Err Rate" marker.
        Dim myField As ClsFieldInfo
        Dim myPeriod As ClsPeriodInfo = Nothing
        Dim myRefresh As String
        Dim EfCode As String
        Dim DefaultValue As Object
        Dim myData As ClsFieldData
        Dim FieldData As Object
        Dim rate As Double
        Dim FieldInterimData As ClsFieldInterimData
        Dim FieldDateFromat As String


        ' Each attribute comes from QrStruct1 when set, otherwise from QrStruct2. For the code,
        ' EfCode is preferred unless it is blank, then NativeCode is used. Example:
        ' QrStruct1.EfCode = "" and NativeCode = "N1" gives "N1".
        If Not IsNothing(QrStruct1.EfCode) Or Not IsNothing(QrStruct1.NativeCode) Then
            EfCode = If(Not String.IsNullOrWhiteSpace(QrStruct1.EfCode), QrStruct1.EfCode, QrStruct1.NativeCode)
        Else
            EfCode = If(Not String.IsNullOrWhiteSpace(QrStruct2.EfCode), QrStruct2.EfCode, QrStruct2.NativeCode)
        End If
        If Not IsNothing(QrStruct1.myField) Then
            myField = QrStruct1.myField
        Else
            myField = QrStruct2.myField
        End If
        If Not IsNothing(QrStruct1.myPeriod) Then
            myPeriod = QrStruct1.myPeriod
        Else
            myPeriod = QrStruct2.myPeriod
        End If
        If Not IsNothing(QrStruct1.Refresh) Then
            myRefresh = QrStruct1.Refresh
        Else
            myRefresh = QrStruct2.Refresh
        End If

        ' This override applies even when QrStruct1 carries its own period and refresh.
        If myQR.QrOptions.QrFormatReport = 3 Then
            'For financial arbitrage reports
            'The Period used for header must be the last mapped period
            myPeriod = QrStruct2.myPeriod
            myRefresh = QrStruct2.Refresh
        End If

        'Improvement for comparisons if the refresh is blank but not the period
        Try
            ' A blank refresh takes the period code when that code contains "/". LTM fields and
            ' IsYearDependent 4 are excluded.
            If String.IsNullOrEmpty(myRefresh) And myPeriod.InPeriodCode.Contains("/") And Not ISLTM(myField.FieldId) Then
                If IsNotNothing(myField.DicoEntry) And Not myField.DicoEntry.IsYearDependent = 4 Then
                    myRefresh = myPeriod.InPeriodCode
                End If

            End If
        Catch ex As Exception
            ' A failure here is logged and processing continues with the refresh as it was.
            Log.Error("Error in : " & myField.FieldId & " - " & myPeriod.PeriodCode, ex)
        End Try
        ' A refresh containing "/" is treated as a time-series request, and the field is rebuilt
        ' from that string unless the field id string holds "#". With no refresh, a period code
        ' holding "/" but no "#" is used instead. The rebuilt field is what SetFieldHeader and
        ' every later step see.
        If Not String.IsNullOrEmpty(myRefresh) Then
            If myRefresh.Contains("/") And Not myField.InFieldIdStr.Contains("#") Then myField = New ClsFieldInfo(myQR, "", myRefresh)
        Else
            If myPeriod.PeriodCode.Contains("/") And Not myPeriod.PeriodCode.Contains("#") Then
                myField = New ClsFieldInfo(myQR, "", myPeriod.PeriodCode)
            End If
        End If

        ' Must run before the history check and the year branch: it writes YPeriodMode,
        ' YYearSelected, YYearOffset and OutPeriodCode into myPeriod, and those steps read them.
        SetFieldHeader(myQR, myField, myPeriod)

        'ff°510
        Dim CurrencyIn As String
        Try
            ' The company's own currency is taken from the key suffix "12203" when present. A
            ' missing key or a throwing lookup falls back to the period's FieldCurrency. It is the
            ' rate source whenever FieldCurrency is "LOCAL".
            If myQR.SingleDataCollection.Contains(EfCode & "12203") Then CurrencyIn = myQR.SingleDataCollection(EfCode & "12203") Else CurrencyIn = myPeriod.FieldCurrency
        Catch
            CurrencyIn = myPeriod.FieldCurrency
        End Try

        ' The function's return variable is preset to the default value, so any path that reaches
        ' the end without a Return yields it. One example is an interim value that is not a
        ' Double.
        Try

            'Detect any wrong period or field issue
            Set1Field_Bis = myQR.QrOptions.GetDefaultValue

            ' A throwing check means the field's dictionary data could not be read, so the cell
            ' reports an invalid field.
            Try

                CheckFactSetHistory(myPeriod, myField)

            Catch ex As Exception
                Log.Error("CheckFactSetHistory", ex)
                Return "#NA Invalid FieldId"
            End Try


            ' Period problems are reported before field problems. -2 means no permission, and any
            ' other non-zero status means an invalid period. Field status -8 means no permission;
            ' 0 also raises internal error 4578 before falling through; every other value of 0 or
            ' below is invalid.
            If myPeriod.PeriodStatus = -2 Then Return "#NA Period NoPerm"
            If myPeriod.PeriodStatus <> 0 Then Return "#NA Invalid Period"
            If myField.Status <= 0 Then
                If myField.Status = -8 Then Return "#NA Field NoPerm"
                If myField.Status = 0 Then ModCommon.EfInternalError(4578, "", True)
                Return "#NA Invalid FieldId"
            End If

            'FOR OLD LINKED REPORTS ONLY -> HISTORICAL AND CURRENT DATA VIRTUAL FIELDS
            'Now handle the Historical Data
            If myField.Status = 2 Then 'If Status = 2 then this is Historical Data. A Timeseries is considered as historical

                'Check for Enhanced Data Source Control
                'This verification has been made to increase log processing
                If myQR.QrOptions.QrFormatReport = 2 Then
                    'OneView Global Data Fetching
                    If Not IsNothing(QrStruct2.FieldID) And Not IsNothing(QrStruct1.Refresh) Then
                        ' In format 2, historical data is only fetched when this cell's refresh
                        ' names QrStruct2's field id; otherwise the cell is blank.
                        If Not QrStruct1.Refresh.Contains(QrStruct2.FieldID) Then Return ""
                    End If
                End If

                ' The time series is converted to the display currency, or to the company's own
                ' currency when the display is "LOCAL".
                Dim TSCurrency As String = myQR.QrOptions.CurrencyToDisplay
                If TSCurrency.Equals("LOCAL") Then TSCurrency = CurrencyIn

                ' GetTSField returns Nothing when there is no usable series, a String (default
                ' value or error), or a two-element array of value and comment. Nothing falls
                ' through to the ordinary lookups below.
                FieldData = GetTSField(myQR, EfCode, myField, TSCurrency, myPeriod, ISLTM(myField.FieldId))

                If Not IsNothing(FieldData) Then
                    If TypeOf FieldData Is String Then
                        Return FieldData
                    Else
                        If myQR.QrOptions.AddTSComment Then outputTSComment(i, j) = FieldData(1)
                        Return FieldData(0)
                    End If
                End If
            End If

            ' If the field's dictionary period table shares no kind (forecast year, historical
            ' year, current, interim) with the period's table, the cell is blank. Year-dependence
            ' 5, 6 and 7 and LTM fields are exempt because they are served without that match.
            ' Field 11603 with a CURRENT period yields the literal text "Current".
            If noPeriodMatch(myField.DicoEntry.GetPeriodTable, myPeriod.myPeriodTable) And Not (myField.DicoEntry.IsYearDependent = 5 Or myField.DicoEntry.IsYearDependent = 6 Or myField.DicoEntry.IsYearDependent = 7 Or ISLTM(myField.FieldId)) Then
                Return ""
            ElseIf myField.DicoEntry.FieldId = 11603 And UCase(Trim(myPeriod.PeriodCode)) = "CURRENT" Then
                Return "Current"
            Else
                'The period is handled
                'Now this is the fields - Static Data First
                If myField.DicoEntry.IsYearDependent = 0 Then

                    ' Year-dependence 0 means one value per company: virtual fields are computed
                    ' for the current year, and all others are read from SingleDataCollection.
                    If isVirtualField(myField.DicoEntry.FieldId) Then
                        'The field is handled
                        'The period is handled - Now the security check and the extraction of the data
                        Return GetVirtualFieldValue(myQR, myField.DicoEntry, Date.Today.Year, EfCode)
                    End If

                    If Not myQR.SingleDataCollection.Contains(EfCode & CStr(myField.DicoEntry.FieldId)) Then Return myQR.QrOptions.GetDefaultValue 'The field is not in any data collection

                    FieldData = myQR.SingleDataCollection(EfCode & CStr(myField.DicoEntry.FieldId))

                    ' Both Nothing and an empty string produce a blank cell here, unlike the year
                    ' branch, which returns the default value.
                    If IsNothing(FieldData) Then Return ""

                    If CStr(FieldData) = "" Then Return ""

                    ' Any type other than "S" or "T" is treated as numeric and converted. The rate
                    ' is dated today because static values carry no year.
                    If myField.DicoEntry.FieldType <> "S" And myField.DicoEntry.FieldType <> "T" Then
                        'Then apply currency if necessary

                        If myPeriod.FieldCurrency <> "LOCAL" Then
                            ' Converts toward the period's currency when one is set, otherwise
                            ' from the company's currency. A rate of 0 is taken as no rate
                            ' available.
                            rate = GetRate(myQR, myField.DicoEntry, myPeriod.FieldCurrency, Date.Today, EfCode)
                            If rate = 0 Then Return "#Err Rate"
                        Else
                            rate = GetRate(myQR, myField.DicoEntry, CurrencyIn, Date.Today, EfCode)
                            If rate = 0 Then Return "#Err Rate"
                        End If

                        ' Example: stored "1500.5", rate 0.9, scale factor 0.001 gives 1.35045.
                        ' Non-numeric text is returned unconverted.
                        If IsNumeric(FieldData) Then Return Convert.ToDouble(FieldData, CultureInfo.InvariantCulture) * rate * myPeriod.getFieldScaleFactor(myQR, myField.DicoEntry)

                        Return FieldData

                    Else
                        ' Text-typed fields get the GBX/EUR code rewrite instead of a rate.
                        FieldData = StringPostConversion(myQR, myField.DicoEntry, FieldData)
                        Return FieldData
                    End If

                    'Now handle the variables between companies
                ElseIf ISLTM(myField.FieldId) And (myPeriod.PeriodCode.Contains("/") Or myPeriod.UpdateMode.Contains("/")) Then

                    ' LTM fields over a "/" period are read as a time series, with the upper-cased
                    ' FieldCurrency as the target currency. If nothing comes back, control
                    ' continues to the checks below.
                    FieldDateFromat = UCase(myPeriod.FieldCurrency)
                    FieldData = GetTSField(myQR, EfCode, myField, FieldDateFromat, myPeriod, True)

                    If Not IsNothing(FieldData) Then
                        If TypeOf FieldData Is String Then
                            Return FieldData
                        Else
                            If myQR.QrOptions.AddTSComment Then outputTSComment(i, j) = FieldData(1)
                            Return FieldData(0)
                        End If
                    End If
                End If
                ' Year-dependence 5, 6 and 7 values are read raw under the field's InFieldIdStr,
                ' not its numeric id, and get no rate or scale factor.
                If myField.DicoEntry.IsYearDependent = 5 Or myField.DicoEntry.IsYearDependent = 6 Or myField.DicoEntry.IsYearDependent = 7 Then
                    'OneView Fetching on Global Data
                    If myQR.QrOptions.QrFormatReport = 2 Then
                        ' Under format 2 the value is used only when there is no refresh or the
                        ' refresh names QrStruct2's field id; otherwise FieldData is Nothing and
                        ' the cell is blank.
                        If IsNothing(QrStruct1.Refresh) OrElse QrStruct1.Refresh.Contains(QrStruct2.FieldID) Then
                            If Not myQR.SingleDataCollection.Contains(EfCode & myField.InFieldIdStr) Then Return myQR.QrOptions.GetDefaultValue 'The field is not in any data collection
                            FieldData = myQR.SingleDataCollection(EfCode & myField.InFieldIdStr)
                        Else
                            FieldData = Nothing
                        End If
                    Else
                        If Not myQR.SingleDataCollection.Contains(EfCode & myField.InFieldIdStr) Then Return myQR.QrOptions.GetDefaultValue 'The field is not in any data collection
                        FieldData = myQR.SingleDataCollection(EfCode & myField.InFieldIdStr)
                    End If

                    If IsNothing(FieldData) Then Return ""
                    If CStr(FieldData) = "" Then Return ""
                    If TypeOf FieldData Is String Then
                        Dim MyDouble As Double

                        ' Numeric text is returned as a Double parsed with the invariant culture,
                        ' so "12.5" gives 12.5. Text that does not parse is returned unchanged.
                        If Double.TryParse(FieldData, Globalization.NumberStyles.Any, CultureInfo.InvariantCulture, MyDouble) Then Return MyDouble

                    End If


                    Return FieldData


                End If
            End If


            ' Year periods resolve one calendar year from the mode SetFieldHeader chose. Modes 10
            ' and 11 use YYearSelected, falling back to PeriodCode read as a year when it is 0.
            ' Mode 12 is relative.
            If myPeriod.myPeriodTable.HistYear Or myPeriod.myPeriodTable.ForecastYear Then
                Dim UpdateYear As Integer

                If myPeriod.YPeriodMode = 10 Or myPeriod.YPeriodMode = 11 Then

                    UpdateYear = myPeriod.YYearSelected
                    If myPeriod.YYearSelected = 0 Then UpdateYear = CInt(myPeriod.PeriodCode)
                ElseIf myPeriod.YPeriodMode = 12 Then 'Case of LAST-Y
                    'In order to manage Case of the FY columns 
                    If Len(myPeriod.OutPeriodCode) = 3 And UCase(Left(myPeriod.OutPeriodCode, 2)) = "FY" Then
                        ' Columns coded FY plus one character add the offset to the year already
                        ' selected.
                        UpdateYear = myPeriod.YYearSelected + myPeriod.YYearOffset
                    ElseIf myPeriod.UpdateMode.Contains("LAST-Y") Then
                        ' LAST-Y counts from the current year after June and from the previous
                        ' year until then. Example: in month 3 of year Y with offset -1, the year
                        ' is Y-2.
                        UpdateYear = (If(Now.Month > 6, Now.Year, Now.Year - 1)) + myPeriod.YYearOffset
                    ElseIf Len(myPeriod.PeriodCode) = 4 Then
                        ' A four-character period code is taken as the year itself.
                        UpdateYear = CInt(myPeriod.PeriodCode)
                    Else
                        ' Otherwise the company's best year, as chosen under the LastY pivot, is
                        ' shifted by the offset.
                        UpdateYear = myQR.DataInfo.GetSourceBestYear(myQR.QrOptions.LastY_Pivot, EfCode) + myPeriod.YYearOffset
                    End If
                Else
                    ' Any other mode raises internal error 3467, after which UpdateYear is still
                    ' 0.
                    EfInternalError(3467, "", True)
                End If

                'The period is handled - Now the security check and the extraction of the data
                'Firstly for the virtual field cases
                If isVirtualField(myField.DicoEntry.FieldId) Then Return GetVirtualFieldValue(myQR, myField.DicoEntry, UpdateYear, EfCode)

                ' Year data is keyed like the static data, but each entry holds values per year,
                ' and UpdateYear selects one of them.
                If Not myQR.YearDataCollection.Contains(EfCode & CStr(myField.DicoEntry.FieldId)) Then Return myQR.QrOptions.GetDefaultValue ' The field is not in any data collection

                myData = myQR.YearDataCollection(EfCode & CStr(myField.DicoEntry.FieldId)) ' The field is in a data collection we use it

                FieldData = myData.ClsFieldData_GetYearValue(UpdateYear)

                ' A year with no value gives the default value rather than "".
                If CStr(FieldData) = "" Then Return myQR.QrOptions.GetDefaultValue
                ' Strings and "S" fields get the code rewrite, "D" and "T" fields are returned
                ' raw, and everything else is converted at the rate for UpdateYear.
                If TypeName(FieldData) = "String" Or myField.DicoEntry.FieldType = "S" Then
                    Return StringPostConversion(myQR, myField.DicoEntry, FieldData)
                ElseIf myField.DicoEntry.FieldType = "D" Or myField.DicoEntry.FieldType = "T" Then
                    Return FieldData
                Else
                    'Then apply currency if necessary
                    If myPeriod.FieldCurrency <> "LOCAL" Then
                        rate = GetRate(myQR, myField.DicoEntry, myPeriod.FieldCurrency, UpdateYear, EfCode)
                        If rate = 0 Then Return "#Err Rate"
                    Else
                        rate = GetRate(myQR, myField.DicoEntry, CurrencyIn, UpdateYear, EfCode)
                        If rate = 0 Then Return "#Err Rate"
                    End If

                    ' Text values are parsed with the invariant culture; text that neither parses
                    ' nor is numeric falls through to "".
                    If TypeOf FieldData Is String Then
                        Dim ParsedValue As Double
                        If Double.TryParse(FieldData, NumberStyles.Any, CultureInfo.InvariantCulture, ParsedValue) Then
                            Return ParsedValue * rate * myPeriod.getFieldScaleFactor(myQR, myField.DicoEntry)
                        End If
                    ElseIf IsNumeric(FieldData) Then
                        Return FieldData * rate * myPeriod.getFieldScaleFactor(myQR, myField.DicoEntry)
                    End If

                    Return ""
                End If


            ElseIf myPeriod.myPeriodTable.HistInterim Then
                If myField.DicoEntry.InterimFlag = 0 Then DefaultValue = myQR.QrOptions.GetDefaultValue

                ' Interim data comes from its own collection, using the same code-plus-field-id
                ' key.
                If Not myQR.InterimDataCollection.Contains(EfCode & CStr(myField.DicoEntry.FieldId)) Then Return myQR.QrOptions.GetDefaultValue ' The field is not in any data collection

                FieldInterimData = myQR.InterimDataCollection(EfCode & CStr(myField.DicoEntry.FieldId)) ' The field is in a data collection we use it
                ' Named interim periods are read by OutPeriodCode, which also dates the rate.
                ' Codes starting "LAST-R" are read by position in the branch below.
                If Left(myPeriod.OutPeriodCode, 6) <> "LAST-R" Then


                    FieldData = FieldInterimData.GetInterimValueP(myPeriod.OutPeriodCode, myField.DicoEntry, myQR)
                    ' Only Double results are converted; any other value goes through the code
                    ' rewrite.
                    If TypeName(FieldData) = "Double" Then

                        'Then apply currency if necessary
                        If myPeriod.FieldCurrency <> "LOCAL" Then
                            rate = GetRate(myQR, myField.DicoEntry, myPeriod.FieldCurrency, myPeriod.OutPeriodCode, EfCode)
                            If rate = 0 Then Return "#Err Rate"
                        Else
                            rate = GetRate(myQR, myField.DicoEntry, CurrencyIn, myPeriod.OutPeriodCode, EfCode)
                            If rate = 0 Then Return "#Err Rate"
                        End If

                        Return FieldData * rate * myPeriod.getFieldScaleFactor(myQR, myField.DicoEntry)

                    Else
                        Return StringPostConversion(myQR, myField.DicoEntry, FieldData)
                    End If

                Else
                    Dim PosInPerCode As String
                    Dim PosInPerCode_Nb As Integer
                    Dim LastSubNodePeriodObj As ClsPeriodReport = Nothing
                    Dim LastSubNodePeriod As String

                    ' Mid from position 8 skips the six characters of "LAST-R" and the one after
                    ' them, so "LAST-R-2" gives "2". A non-numeric remainder becomes position 0.
                    PosInPerCode = Mid(myPeriod.OutPeriodCode, 8)

                    Try
                        PosInPerCode_Nb = CInt(PosInPerCode)
                    Catch e As Exception
                        PosInPerCode_Nb = 0
                    End Try
                    ' The same LastSubNodePeriodObj variable is then passed to GetInterimPeriodI
                    ' to get the period string that dates the rate.
                    FieldData = FieldInterimData.GetInterimValueI(PosInPerCode_Nb, LastSubNodePeriodObj)

                    If TypeName(FieldData) = "Double" Then
                        LastSubNodePeriod = ""
                        LastSubNodePeriod = FieldInterimData.GetInterimPeriodI(PosInPerCode_Nb, LastSubNodePeriodObj, myQR)

                        ' With no period string, the Double goes through StringPostConversion
                        ' without rate or scale factor.
                        If LastSubNodePeriod <> "" Then
                            'Then apply currency if necessary
                            If myPeriod.FieldCurrency <> "LOCAL" Then
                                rate = GetRate(myQR, myField.DicoEntry, myPeriod.FieldCurrency, LastSubNodePeriod, EfCode)
                                If rate = 0 Then Return "#Err Rate"
                            Else
                                rate = GetRate(myQR, myField.DicoEntry, CurrencyIn, LastSubNodePeriod, EfCode)
                                If rate = 0 Then Return "#Err Rate"
                            End If

                            Return FieldData * rate * myPeriod.getFieldScaleFactor(myQR, myField.DicoEntry)

                        End If

                        FieldData = StringPostConversion(myQR, myField.DicoEntry, FieldData)
                        Return FieldData
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any unexpected error is logged, and the cell falls back to the default value.
            Log.Error("Set1Field_Bis", ex)
            Return myQR.QrOptions.GetDefaultValue
        End Try
    End Function
    ''' <summary>
    ''' True when the two tables share no flagged kind; And binds tighter than Or, so each line is
    ''' one pair. Example: a field table with only HistYear against a period table with only Current
    ''' gives True.
    ''' </summary>
    Private Function noPeriodMatch(MyPeriodTable1 As PeriodTable, ByRef MyPeriodTable2 As PeriodTable) As Boolean
        Return Not (MyPeriodTable1.ForecastYear And MyPeriodTable2.ForecastYear Or
                MyPeriodTable1.HistYear And MyPeriodTable2.HistYear Or
                MyPeriodTable1.Current And MyPeriodTable2.Current Or
                MyPeriodTable1.HistInterim And MyPeriodTable2.HistInterim)
    End Function

    ''' <summary>
    ''' Fills the period's year fields from its codes and the field. Modes 10 and 11 make
    ''' Set1Field_Bis use YYearSelected, and mode 12 makes it compute the year from YYearOffset.
    ''' Exceptions are swallowed, so the period may be left partly updated.
    ''' </summary>
    Public Sub SetFieldHeader(ByRef myQR As ClsQuickReport, ByRef FieldInfo As ClsFieldInfo, ByRef myPeriod As ClsPeriodInfo)
        Try

            ' Fields with a negative status are left alone; Set1Field_Bis rejects them afterwards.
            If FieldInfo.Status < 0 Then Exit Sub

            ' FY codes are relative to the user profile's FY0: if GetFY0 returns Y, "FY-" gives
            ' Y-1 and "FY2" gives Y+2. Any other three-character FY code keeps the old
            ' YYearSelected but still switches to mode 10.
            If Len(myPeriod.PeriodCode) = 3 And UCase(Left(myPeriod.PeriodCode, 2)) = "FY" Then

                If UCase(myPeriod.PeriodCode) = "FY-" Then
                    myPeriod.YYearSelected = ModInit.UserProfile.GetFY0 - 1
                ElseIf UCase(myPeriod.PeriodCode) = "FY0" Then
                    myPeriod.YYearSelected = ModInit.UserProfile.GetFY0
                ElseIf UCase(myPeriod.PeriodCode) = "FY1" Then
                    myPeriod.YYearSelected = ModInit.UserProfile.GetFY0 + 1
                ElseIf UCase(myPeriod.PeriodCode) = "FY2" Then
                    myPeriod.YYearSelected = ModInit.UserProfile.GetFY0 + 2
                ElseIf UCase(myPeriod.PeriodCode) = "FY3" Then
                    myPeriod.YYearSelected = ModInit.UserProfile.GetFY0 + 3
                End If


                myPeriod.OutPeriodCode = myPeriod.PeriodCode
                myPeriod.YPeriodMode = 10

            ElseIf Len(myPeriod.PeriodCode) = 4 And myPeriod.UpdateMode.Contains("FY") Then

                ' The same offsets are read from UpdateMode for a four-character period code.
                ' "FY-" is tested first, so an update mode holding several FY tokens takes the
                ' first match in this order.
                If UCase(myPeriod.UpdateMode).Contains("FY-") Then
                    myPeriod.YYearSelected = ModInit.UserProfile.GetFY0 - 1
                ElseIf UCase(myPeriod.UpdateMode).Contains("FY0") Then
                    myPeriod.YYearSelected = ModInit.UserProfile.GetFY0
                ElseIf UCase(myPeriod.UpdateMode).Contains("FY1") Then
                    myPeriod.YYearSelected = ModInit.UserProfile.GetFY0 + 1
                ElseIf UCase(myPeriod.UpdateMode).Contains("FY2") Then
                    myPeriod.YYearSelected = ModInit.UserProfile.GetFY0 + 2
                ElseIf UCase(myPeriod.UpdateMode).Contains("FY3") Then
                    myPeriod.YYearSelected = ModInit.UserProfile.GetFY0 + 3
                End If

                myPeriod.OutPeriodCode = myPeriod.PeriodCode
                myPeriod.YPeriodMode = 10

            ElseIf FieldInfo.DicoEntry.IsYearDependent = 4 And (FieldInfo.DicoEntry.CurrencyConvSource = "FAC" Or FieldInfo.DicoEntry.CurrencyConvSource = "QUO") Then
                'Corrections for Ratio/Padded fields
                Dim myTimeSeriesUser As String = ""
                ' For these ratio fields, the series string is picked in priority order:
                ' InPeriodCode with "/", then UpdateMode with "/", then UpdateMode, then
                ' PeriodCode.
                If Not String.IsNullOrEmpty(myPeriod.UpdateMode) Then
                    myTimeSeriesUser = myPeriod.UpdateMode
                Else
                    myTimeSeriesUser = myPeriod.PeriodCode
                End If

                If myPeriod.InPeriodCode.Contains("/") Then
                    myTimeSeriesUser = myPeriod.InPeriodCode

                ElseIf myPeriod.UpdateMode.Contains("/") Then
                    myTimeSeriesUser = myPeriod.UpdateMode
                End If

                ' An FY0–FY3 token in the field name picks the estimate year from TSEstimates,
                ' using the part after the first "/". A string without "/" makes Split(...)(1)
                ' throw, which the outer handler swallows.
                If InStr(UCase(FieldInfo.FieldName), "FY0") > 0 Then
                    myPeriod.YYearSelected = ModSettings.TSEstimates(Split(myTimeSeriesUser, "/")(1), 0)
                ElseIf InStr(UCase(FieldInfo.FieldName), "FY1") > 0 Then
                    myPeriod.YYearSelected = ModSettings.TSEstimates(Split(myTimeSeriesUser, "/")(1), 1)
                ElseIf InStr(UCase(FieldInfo.FieldName), "FY2") > 0 Then
                    myPeriod.YYearSelected = ModSettings.TSEstimates(Split(myTimeSeriesUser, "/")(1), 2)
                ElseIf InStr(UCase(FieldInfo.FieldName), "FY3") > 0 Then
                    myPeriod.YYearSelected = ModSettings.TSEstimates(Split(myTimeSeriesUser, "/")(1), 3)
                Else
                    ' Without an FY token the year stays relative: mode 12 with the LAST-Y offset
                    ' of the series string.
                    myPeriod.YPeriodMode = 12
                    myPeriod.YYearOffset = OffsetFromPeriod(myTimeSeriesUser)
                    Exit Sub
                End If


                myPeriod.OutPeriodCode = myTimeSeriesUser
                myPeriod.YPeriodMode = 10


            ElseIf FieldInfo.DicoEntry.IsYearDependent = 5 Then
                ' Year-dependence 5 only sets OutPeriodCode, to the FY year converted to text or
                ' to "NTM"; the mode is untouched.
                If myPeriod.UpdateMode.Contains("FY0") Then
                    myPeriod.OutPeriodCode = ModInit.UserProfile.GetFY0
                ElseIf myPeriod.UpdateMode.Contains("FY1") Then
                    myPeriod.OutPeriodCode = ModInit.UserProfile.GetFY0 + 1
                ElseIf myPeriod.UpdateMode.Contains("FY2") Then
                    myPeriod.OutPeriodCode = ModInit.UserProfile.GetFY0 + 2
                ElseIf myPeriod.UpdateMode.Contains("NTM") Then
                    myPeriod.OutPeriodCode = "NTM"

                End If
            ElseIf myPeriod.myPeriodTable.HistYear Or myPeriod.myPeriodTable.ForecastYear Then

                ' Dynamic periods follow the report-wide best year. Example: best year B with
                ' update mode "LAST-Y-1" gives B-1.
                If myPeriod.IsDymanicPeriod Then

                    myPeriod.YPeriodMode = 11
                    myPeriod.YYearOffset = OffsetFromPeriod(myPeriod.UpdateMode)

                    myPeriod.YYearSelected = myQR.DataInfo.GetGlobalBestYear + myPeriod.YYearOffset
                    myPeriod.OutPeriodCode = CStr(myPeriod.YYearSelected)

                ElseIf IsNumeric(myPeriod.UpdateMode) Then


                    ' A numeric update mode is a fixed year; failing that, a numeric InPeriodCode
                    ' is; otherwise the period stays relative, with the offset read from
                    ' InPeriodCode.
                    myPeriod.YPeriodMode = 10
                    myPeriod.YYearOffset = 0
                    myPeriod.YYearSelected = CInt(myPeriod.UpdateMode)
                    myPeriod.OutPeriodCode = myPeriod.UpdateMode

                ElseIf IsNumeric(myPeriod.InPeriodCode) Then

                    myPeriod.YPeriodMode = 10
                    myPeriod.YYearOffset = 0
                    myPeriod.YYearSelected = CInt(myPeriod.InPeriodCode)
                    myPeriod.OutPeriodCode = CStr(myPeriod.YYearSelected)

                Else

                    myPeriod.YPeriodMode = 12
                    myPeriod.YYearOffset = OffsetFromPeriod(myPeriod.InPeriodCode)

                End If

            ElseIf myPeriod.myPeriodTable.HistInterim Then
                If myPeriod.IsDymanicPeriod Then
                    'Do Nothing
                ElseIf IsNumeric(myPeriod.UpdateMode) Then
                    ' A purely numeric update mode contains no "LAST-Y", so the offset is 0 and
                    ' the selected year equals the global best year.
                    myPeriod.YPeriodMode = 10
                    myPeriod.YYearOffset = OffsetFromPeriod(myPeriod.UpdateMode)
                    myPeriod.YYearSelected = myQR.DataInfo.GetGlobalBestYear - myPeriod.YYearOffset
                    myPeriod.OutPeriodCode = CStr(myPeriod.YYearSelected)
                Else
                    myPeriod.YPeriodMode = 12
                    myPeriod.YYearOffset = OffsetFromPeriod(myPeriod.UpdateMode)

                End If

            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Finds "LAST-Y" case-insensitively and parses whatever follows it as the offset. "LAST-Y-2"
    ''' gives -2, while "LAST-Y", a string without the token, or a remainder that does not parse all
    ''' give 0.
    ''' </summary>
    Public Function OffsetFromPeriod(UpdateMode As String) As Integer
        Try
            UpdateMode = UCase(UpdateMode)
            Dim LastY As Integer = InStr(UpdateMode, "LAST-Y")

            If LastY = 0 Then Return 0
            ' InStr is 1-based, so adding 6 skips exactly the six characters of "LAST-Y".
            Dim strOffset As String = Trim(Mid(UpdateMode, LastY + 6))
            If strOffset = "" Then Return 0

            Return CInt(strOffset)
        Catch
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' For dictionary entries whose source provider name contains the provider tested below, sets
    ''' PeriodStatus to -2 when the selected year is more than six years before the current year.
    ''' Set1Field_Bis reports that status as "#NA Period NoPerm".
    ''' </summary>
    Private Sub CheckFactSetHistory(ByRef myPeriodInfo As ClsPeriodInfo, myFieldInfo As ClsFieldInfo)

        If IsNothing(myFieldInfo.DicoEntry) Then
            Exit Sub
        End If

        ' The match is on the upper-cased provider name, so the letter case of the stored value
        ' does not matter.
        If Not UCase(myFieldInfo.DicoEntry.SourceProvider).Contains("FACTSET") Then
            Exit Sub
        End If

        ' Example: in year Y, a selected year of Y-7 is marked and Y-6 passes.
        Dim CurrentYear As Integer = Now.Year

        'Manage if ratio or TS
        If myPeriodInfo.UpdateMode.Contains("#") Or myPeriodInfo.UpdateMode.Contains("/") Or myPeriodInfo.PeriodCode.Contains("Time Series") Then Exit Sub

        'Get the selected year of the period
        Dim selectedYear As Integer = myPeriodInfo.YYearSelected

        ' When SetFieldHeader left no year, the year is read from OutPeriodCode, using the part
        ' before the first "-" when there is one. A code that does not parse leaves 0, which falls
        ' below the threshold.
        If selectedYear = 0 And (UCase(myPeriodInfo.PeriodCode) <> "CURRENT" And UCase(myPeriodInfo.PeriodCode) <> "NTM" And Not UCase((myPeriodInfo.PeriodCode)).Contains("LAST-R")) Then
            Try
                If myPeriodInfo.OutPeriodCode.Contains("-") Then
                    Try
                        selectedYear = CInt(Split(myPeriodInfo.OutPeriodCode, "-")(0))
                    Catch ex As Exception

                    End Try
                Else
                    selectedYear = CInt(myPeriodInfo.OutPeriodCode)
                End If
            Catch ex As Exception
                'Do Nothing
            End Try
        End If

        ' NTM, CURRENT and LAST-R periods have no fixed year and are never marked.
        If Not myPeriodInfo.OutPeriodCode = "NTM" Then

            If UCase(myPeriodInfo.PeriodCode) <> "CURRENT" And UCase(myPeriodInfo.PeriodCode) <> "NTM" And Not UCase(myPeriodInfo.PeriodCode).Contains("LAST-R") Then

                If selectedYear < (CurrentYear - 6) Then
                    myPeriodInfo.PeriodStatus = -2
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Get the single or time series field from data stream
    ''' </summary>
    Public Function GetTSField(ByRef myQr As ClsQuickReport, EfCode As String, ByRef FieldInfo As ClsFieldInfo, curr_to_display As String, ByRef myPeriod As ClsPeriodInfo,
                               Optional isLTMField As Boolean = False) As Object
        ' Chooses the data key. LTM fields use PeriodCode when it contains "/", otherwise
        ' UpdateMode. Other fields use a "/" InPeriodCode when there is no update mode, otherwise
        ' the field's InFieldIdStr.
        Dim myTimeSeriesUser As String = ""

        If isLTMField Then
            If myPeriod.PeriodCode.Contains("/") Then
                myTimeSeriesUser = myPeriod.PeriodCode
            Else
                myTimeSeriesUser = myPeriod.UpdateMode
            End If
        Else
            If myPeriod.InPeriodCode.Contains("/") And String.IsNullOrEmpty(myPeriod.UpdateMode) Then
                myTimeSeriesUser = myPeriod.InPeriodCode
            Else
                myTimeSeriesUser = FieldInfo.InFieldIdStr
            End If
        End If


        If Not myQr.SingleDataCollection.Contains(EfCode & myTimeSeriesUser) Then Return Nothing

        Dim FxStr, FxStr2, TSElement2, TSFullElement As Object
        Dim PosInStr As Integer

        TSFullElement = myQr.SingleDataCollection(EfCode & myTimeSeriesUser)

        ' An empty string, "#NA" or the default value means no usable series, and Nothing lets
        ' Set1Field_Bis fall back to its other lookups.
        If TSFullElement = "" Or TSFullElement = "#NA" Or TSFullElement = myQr.QrOptions.GetDefaultValue Then
            Return Nothing
        Else
            Try

                ' The stored text is "value*rest". The part after the first "*" is passed to the
                ' rate lookup and returned as the comment. Without a "*", Left receives -1 and
                ' throws, and the catch returns "Err Rate".
                PosInStr = InStr(CStr(TSFullElement), "*")
                FxStr = Left(CStr(TSFullElement), PosInStr - 1)
                FxStr2 = Mid(CStr(TSFullElement), PosInStr + 1)

                'Check if there is an issue with the rate as it contains a , instead of a . -> EF-13908
                If ModInit.EfIsNumeric(FxStr) Then

                    ' Invariant parsing reads "." as the decimal separator.
                    FxStr = Convert.ToDouble(FxStr, CultureInfo.InvariantCulture)

                    ' Scalable fields are multiplied by both the period's scale factor and the
                    ' dictionary ScaleFactor.
                    If FieldInfo.DicoEntry.IsScalableField Then
                        FxStr = FxStr * myPeriod.getFieldScaleFactor(myQr, FieldInfo.DicoEntry) * FieldInfo.DicoEntry.ScaleFactor
                    End If

                    TSElement2 = New Object(1) {}
                    ' The rate source depends on CurrencyConvSource. QUO and LTM fields use one
                    ' source field, FAC another (tied to this field id), and ANA a third, dated by
                    ' a year. Any other source leaves the value unconverted.
                    If FieldInfo.DicoEntry.CurrencyConvSource = "QUO" Or isLTMField Then
                        TSElement2(0) = FxStr * ModCurrency.GetRateFromSource(myQr, EfCode, "11821", -1, curr_to_display, FxStr2, False, "", isLTMField)
                    ElseIf FieldInfo.DicoEntry.CurrencyConvSource = "FAC" Then
                        TSElement2(0) = FxStr * ModCurrency.GetRateFromSource(myQr, EfCode, "11701", -1, curr_to_display, FxStr2, True, FieldInfo.DicoEntry.FieldId, False)
                    ElseIf FieldInfo.DicoEntry.CurrencyConvSource = "ANA" Then
                        Dim FundYear As Integer
                        Try
                            ' For ANA the year is the first four characters after "*", or the
                            ' current year when they do not parse.
                            FundYear = CInt(Left(FxStr2, 4))
                        Catch
                            FundYear = Date.Today.Year
                        End Try
                        TSElement2(0) = Convert.ToDouble(FxStr, CultureInfo.InvariantCulture) * ModCurrency.GetRateFromSource(myQr, EfCode, "11600", FundYear, curr_to_display, FxStr2, True, FieldInfo.DicoEntry.FieldId, False)
                    Else
                        TSElement2(0) = Convert.ToDouble(FxStr, CultureInfo.InvariantCulture)
                    End If

                    'Modified EF-19522
                    TSElement2(1) = FxStr2
                    ' Set1Field_Bis reads element 0 as the cell value and element 1 as the
                    ' comment.
                    Return TSElement2

                Else
                    ' A value part that is not numeric yields the report default value.
                    Return myQr.QrOptions.GetDefaultValue
                End If

            Catch ex As Exception
                Log.Error("GetTSField", ex)
                Return "Err Rate"
            End Try

        End If
    End Function
End Module
