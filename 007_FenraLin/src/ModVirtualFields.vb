''' <summary>
''' Computes values for a fixed set of field ids from other data, and tells whether a field id
''' belongs to a second fixed id set used by isLTM. Two module-level Collections are filled on first
''' use by their init routines and only read after that, through isVirtualField and isLTM.
''' GetVirtualFieldValue checks the id against the first list and then branches on the id. A branch
''' builds a currency-pair label, fetches a conversion rate, derives a year from a stored date, or
''' returns the code or the field's long name. String results are upper-cased before the two link
''' fields are written, so the links keep their own case.
''' </summary>
Module ModVirtualFields


    ''' <summary>
    ''' Holds the virtual field ids as decimal strings, with each string serving as both the item
    ''' and its key. It stays Nothing until initListVirtualFields first runs, and it is never
    ''' cleared afterwards.
    ''' </summary>
    Private ListVirtualFields As Collection
    ''' <summary>
    ''' Holds the field ids that isLTM reports as true, stored as decimal strings used as both item
    ''' and key. It is built lazily by initListLTMFields.
    ''' </summary>
    Private ListLTMFields As Collection

    ''' <summary>
    ''' Builds the virtual id list once. Collection.Add raises an error on a key that is already
    ''' present, so each id may appear only once across the single adds and the four ranges. For
    ''' example, adding 11830 on its own would fail because the first range already contains it.
    ''' </summary>
    Private Sub initListVirtualFields()
        ' Makes repeated calls cheap: after the first build, every call from isVirtualField
        ' returns here at once.
        If ListVirtualFields IsNot Nothing Then Exit Sub

        ListVirtualFields = New Collection
        ' These single ids sit outside the ranges: 11617 and 11618 derive a year, 11620 and 11621
        ' become link strings, 88888 returns the code and 99999 returns the field's long name.
        ListVirtualFields.Add("11617", "11617", , )
        ListVirtualFields.Add("11618", "11618", , )
        ListVirtualFields.Add("11620", "11620", , )
        ListVirtualFields.Add("11621", "11621", , )
        ListVirtualFields.Add("88888", "88888", , )
        ListVirtualFields.Add("99999", "99999", , )
        ' The four ranges are inclusive: 16 ids from 11823 to 11838, 14 from 11850 to 11863, 16
        ' from 11870 to 11885 and 30 from 11900 to 11929. An id listed here with no Case in
        ' GetVirtualFieldValue returns Nothing from it. An id with a Case that is not listed here
        ' is rejected by that function's guard.
        For i = 11823 To 11838
            ListVirtualFields.Add(CStr(i), CStr(i), , )
        Next i

        For i = 11850 To 11863
            ListVirtualFields.Add(CStr(i), CStr(i), , )
        Next i

        For i = 11870 To 11885
            ListVirtualFields.Add(CStr(i), CStr(i), , )
        Next i

        For i = 11900 To 11929
            ListVirtualFields.Add(CStr(i), CStr(i), , )
        Next

    End Sub

    ''' <summary>
    ''' Converts the integer id with CStr because the keys are plain digit strings, so 11823 looks
    ''' up "11823". Any id that was never added, including zero or negative ids, returns False.
    ''' </summary>
    Public Function isVirtualField(ByVal FieldId As Integer) As Boolean
        ' Ensures the list exists, so callers need no separate setup call before this check.
        InitListVirtualFields()
        Return ListVirtualFields.Contains(CStr(FieldId))

    End Function

    ''' <summary>
    ''' Returns an Object whose type depends on the id: a string label, whatever CurrencyConverter
    ''' returns, an integer year, or Nothing. The parameters are passed ByRef but are not reassigned
    ''' here. The caller must pass an id from the virtual list, a year strictly between 1900 and
    ''' 3000, and a non-Nothing report.
    ''' </summary>
    Public Function GetVirtualFieldValue(ByRef myQR As FenraLin.ClsQuickReport, ByRef DicoEntry As ClsDicoItem, ByVal MyYear As Integer, ByVal EfCode As String) As Object

        ' BestYearActuals is the year chosen for the "REU" source and BestYearEst the year for the
        ' "WVB" source. Only cases 11856 to 11863 use them.
        Dim BestYearActuals As Integer
        Dim BestYearEst As Integer
        ' Receives the date returned by ModCurrency.GetFYE. It is declared as Object because the
        ' code only passes it on to ConvertIsoDateToDmy and CurrencyConverter.
        Dim FYE As Object

        ' Or does not short-circuit, so every condition is evaluated. Example: MyYear 1900 or 3000
        ' is rejected, while 1901 and 2999 pass. A rejected call reports internal error 7890 and
        ' returns Nothing before any lookup.
        If isVirtualField(DicoEntry.FieldId) = False Or MyYear <= 1900 Or MyYear >= 3000 Or IsNothing(myQR) Then
            EfInternalError(7890, "", False)
            Return Nothing
        End If

        ' Each best-year call can fail on its own. With Resume Next, a failing call leaves the
        ' variable at its default of the year before the current calendar year. For example, if
        ' the "WVB" lookup throws, BestYearEst keeps that default while the "REU" lookup is still
        ' attempted.
        On Error Resume Next
        ' The defaults are set first so that both variables hold a usable year even when the calls
        ' below raise an error.
        BestYearEst = Date.Today.Year - 1
        BestYearActuals = BestYearEst
        BestYearEst = myQR.DataInfo.GetSourceBestYear("WVB", EfCode)
        BestYearActuals = myQR.DataInfo.GetSourceBestYear("REU", EfCode)
        ' From here on, errors in the currency branches are raised to the caller. Only the 11617
        ' and 11618 branches install their own handler.
        On Error GoTo 0


        ' Most branches come in pairs that share a currency pair and a date. The first of a pair
        ' returns a label made of the source currency code, the target code, and the date turned
        ' from ISO to day-month-year form. The second returns CurrencyConverter's rate for the
        ' same currencies and date. Branches differ only in the date source (GetFYE with field
        ' 11601, 51601, 11616 or 61601, or GetLastDateIso) and in the year passed to
        ' GetCurrencyFromSource.
        Select Case DicoEntry.FieldId
            Case 11823
                ' The fiscal-year-end date comes from GetFYE for MyYear, keyed on field 11601. The
                ' same date feeds both this label and the rate in the next case, so the pair stays
                ' consistent.
                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 11601)
                ' The label is built from the literal "EURUSD" followed by the converted date.
                ' Only the date part varies with the year.
                GetVirtualFieldValue = "EURUSD" & ConvertIsoDateToDmy(FYE)

            Case 11824
                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 11601)
                GetVirtualFieldValue = CurrencyConverter("EUR", "USD", FYE)

            Case 11825
                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 11601)
                ' The source currency is looked up for MyYear, so the label's first three letters
                ' can change from year to year for the same code.
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = currentCurrency & "USD" & ConvertIsoDateToDmy(FYE)

            Case 11826
                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 11601)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = CurrencyConverter(currentCurrency, "USD", FYE)

            Case 11827
                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 11601)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = currentCurrency & "EUR" & ConvertIsoDateToDmy(FYE)

            Case 11828
                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 11601)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = CurrencyConverter(currentCurrency, "EUR", FYE)

            Case 11829
                ' From 11829 to 11832 the scheme is the same as for 11825 to 11828, except that
                ' GetFYE reads field 11601 is replaced by field 51601.
                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 51601)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = currentCurrency & "USD" & ConvertIsoDateToDmy(FYE)

            Case 11830
                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 51601)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = CurrencyConverter(currentCurrency, "USD", FYE)

            Case 11831
                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 51601)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = currentCurrency & "EUR" & ConvertIsoDateToDmy(FYE)

            Case 11832
                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 51601)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = CurrencyConverter(currentCurrency, "EUR", FYE)

            ' Select Case matches by value, so these cases are found even though they sit between
            ' 11832 and 11833. Cases 11882 to 11885 make the same calls as cases 11829 to 11832.
            Case 11882
                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 51601)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = currentCurrency & "USD" & ConvertIsoDateToDmy(FYE)

            Case 11883
                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 51601)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = CurrencyConverter(currentCurrency, "USD", FYE)

            Case 11884
                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 51601)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = currentCurrency & "EUR" & ConvertIsoDateToDmy(FYE)

            Case 11885
                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 51601)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = CurrencyConverter(currentCurrency, "EUR", FYE)

            Case 11833

                ' Cases 11833 to 11838 repeat the six-case pattern of 11823 to 11828, with the
                ' fiscal-year-end date taken from field 11616.
                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 11616)
                GetVirtualFieldValue = "EURUSD" & ConvertIsoDateToDmy(FYE)

            Case 11834

                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 11616)
                GetVirtualFieldValue = CurrencyConverter("EUR", "USD", FYE)

            Case 11835

                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 11616)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = currentCurrency & "USD" & ConvertIsoDateToDmy(FYE)

            Case 11836

                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 11616)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = CurrencyConverter(currentCurrency, "USD", FYE)

            Case 11837

                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 11616)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = currentCurrency & "EUR" & ConvertIsoDateToDmy(FYE)

            Case 11838

                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 11616)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = CurrencyConverter(currentCurrency, "EUR", FYE)

            Case 11850

                ' Cases 11850 to 11855 make exactly the same calls as cases 11823 to 11828, so
                ' each returns the same value for the same inputs.
                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 11601)
                GetVirtualFieldValue = "EURUSD" & ConvertIsoDateToDmy(FYE)

            Case 11851

                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 11601)
                GetVirtualFieldValue = CurrencyConverter("EUR", "USD", FYE)

            Case 11852

                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 11601)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = currentCurrency & "USD" & ConvertIsoDateToDmy(FYE)

            Case 11853

                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 11601)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = CurrencyConverter(currentCurrency, "USD", FYE)

            Case 11854

                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 11601)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = currentCurrency & "EUR" & ConvertIsoDateToDmy(FYE)

            Case 11855

                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 11601)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = CurrencyConverter(currentCurrency, "EUR", FYE)

            Case 11856

                ' Cases 11856 to 11859 ignore MyYear apart from the guard. The currency comes from
                ' the "WVB" best year and the date from GetLastDateIso, so the result stays the
                ' same for every valid MyYear.
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, BestYearEst)
                GetVirtualFieldValue = currentCurrency & "USD" & ConvertIsoDateToDmy(GetLastDateIso())

            Case 11857

                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, BestYearEst)
                GetVirtualFieldValue = CurrencyConverter(currentCurrency, "USD", GetLastDateIso())

            Case 11858

                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, BestYearEst)
                GetVirtualFieldValue = currentCurrency & "EUR" & ConvertIsoDateToDmy(GetLastDateIso())

            Case 11859

                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, BestYearEst)
                GetVirtualFieldValue = CurrencyConverter(currentCurrency, "EUR", GetLastDateIso())

            Case 11860

                ' Cases 11860 to 11863 mirror 11856 to 11859 but read the currency for the "REU"
                ' best year, BestYearActuals.
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, BestYearActuals)
                GetVirtualFieldValue = currentCurrency & "USD" & ConvertIsoDateToDmy(GetLastDateIso())

            Case 11861

                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, BestYearActuals)
                GetVirtualFieldValue = CurrencyConverter(currentCurrency, "USD", GetLastDateIso())

            Case 11862

                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, BestYearActuals)
                GetVirtualFieldValue = currentCurrency & "EUR" & ConvertIsoDateToDmy(GetLastDateIso())

            Case 11863

                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, BestYearActuals)
                GetVirtualFieldValue = CurrencyConverter(currentCurrency, "EUR", GetLastDateIso())

            Case 11900
                ' Cases 11900 and 11901 need no report data: they combine the EUR and USD codes
                ' with GetLastDateIso.
                GetVirtualFieldValue = "EURUSD" & ConvertIsoDateToDmy(GetLastDateIso())

            Case 11901
                GetVirtualFieldValue = CurrencyConverter("EUR", "USD", GetLastDateIso())

            Case 11902
                ' The fixed -1 replaces any real year, so the currency lookup does not depend on
                ' MyYear or on either best year.
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, -1)
                GetVirtualFieldValue = currentCurrency & "USD" & ConvertIsoDateToDmy(GetLastDateIso())

            Case 11903
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, -1)
                GetVirtualFieldValue = CurrencyConverter(currentCurrency, "USD", GetLastDateIso())

            Case 11904
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, -1)
                GetVirtualFieldValue = currentCurrency & "EUR" & ConvertIsoDateToDmy(GetLastDateIso())

            Case 11905
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, -1)
                GetVirtualFieldValue = CurrencyConverter(currentCurrency, "EUR", GetLastDateIso())

            ' Cases 11926 to 11929 are listed out of numeric order and make the same calls as
            ' cases 11902 to 11905.
            Case 11926
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, -1)
                GetVirtualFieldValue = currentCurrency & "USD" & ConvertIsoDateToDmy(GetLastDateIso())

            Case 11927
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, -1)
                GetVirtualFieldValue = CurrencyConverter(currentCurrency, "USD", GetLastDateIso())

            Case 11928
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, -1)
                GetVirtualFieldValue = currentCurrency & "EUR" & ConvertIsoDateToDmy(GetLastDateIso())

            Case 11929
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, -1)
                GetVirtualFieldValue = CurrencyConverter(currentCurrency, "EUR", GetLastDateIso())

            Case 11906
                ' Cases 11906 to 11909 also repeat the calls of cases 11902 to 11905.
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, -1)
                GetVirtualFieldValue = currentCurrency & "USD" & ConvertIsoDateToDmy(GetLastDateIso())

            Case 11907
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, -1)
                GetVirtualFieldValue = CurrencyConverter(currentCurrency, "USD", GetLastDateIso())

            Case 11908
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, -1)
                GetVirtualFieldValue = currentCurrency & "EUR" & ConvertIsoDateToDmy(GetLastDateIso())

            Case 11909
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, -1)
                GetVirtualFieldValue = CurrencyConverter(currentCurrency, "EUR", GetLastDateIso())

            Case 11870

                ' Cases 11870 to 11873 make the same calls as cases 11835 to 11838: field 11616
                ' for the date and MyYear for the currency.
                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 11616)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = currentCurrency & "USD" & ConvertIsoDateToDmy(FYE)

            Case 11871

                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 11616)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = CurrencyConverter(currentCurrency, "USD", FYE)

            Case 11872

                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 11616)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = currentCurrency & "EUR" & ConvertIsoDateToDmy(FYE)

            Case 11873

                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 11616)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = CurrencyConverter(currentCurrency, "EUR", FYE)

            Case 11874

                ' Cases 11874 to 11877 make the same calls as cases 11825 to 11828.
                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 11601)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = currentCurrency & "USD" & ConvertIsoDateToDmy(FYE)

            Case 11875

                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 11601)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = CurrencyConverter(currentCurrency, "USD", FYE)

            Case 11876

                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 11601)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = currentCurrency & "EUR" & ConvertIsoDateToDmy(FYE)

            Case 11877

                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 11601)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = CurrencyConverter(currentCurrency, "EUR", FYE)

            Case 11878

                ' Cases 11878 to 11881 make the same calls as cases 11829 to 11832.
                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 51601)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = currentCurrency & "USD" & ConvertIsoDateToDmy(FYE)

            Case 11879

                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 51601)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = CurrencyConverter(currentCurrency, "USD", FYE)

            Case 11880

                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 51601)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = currentCurrency & "EUR" & ConvertIsoDateToDmy(FYE)

            Case 11881

                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 51601)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = CurrencyConverter(currentCurrency, "EUR", FYE)

            Case 11910
                ' Cases 11910 to 11915 form the full six-case set built on field 51601, including
                ' the fixed EUR to USD pair.
                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 51601)
                GetVirtualFieldValue = "EURUSD" & ConvertIsoDateToDmy(FYE)

            Case 11911
                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 51601)
                GetVirtualFieldValue = CurrencyConverter("EUR", "USD", FYE)

            Case 11912
                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 51601)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = currentCurrency & "USD" & ConvertIsoDateToDmy(FYE)

            Case 11913
                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 51601)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = CurrencyConverter(currentCurrency, "USD", FYE)

            Case 11914
                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 51601)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = currentCurrency & "EUR" & ConvertIsoDateToDmy(FYE)

            Case 11915
                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 51601)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = CurrencyConverter(currentCurrency, "EUR", FYE)

            Case 11916
                ' Cases 11916 to 11921 form the same six-case set on field 61601, which no other
                ' case uses.
                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 61601)
                GetVirtualFieldValue = "EURUSD" & ConvertIsoDateToDmy(FYE)

            Case 11917
                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 61601)
                GetVirtualFieldValue = CurrencyConverter("EUR", "USD", FYE)

            Case 11918
                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 61601)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = currentCurrency & "USD" & ConvertIsoDateToDmy(FYE)

            Case 11919
                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 61601)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = CurrencyConverter(currentCurrency, "USD", FYE)

            Case 11920
                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 61601)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = currentCurrency & "EUR" & ConvertIsoDateToDmy(FYE)

            Case 11921
                FYE = ModCurrency.GetFYE(myQR, MyYear, EfCode, 61601)
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, MyYear)
                GetVirtualFieldValue = CurrencyConverter(currentCurrency, "EUR", FYE)

            Case 11922
                ' Cases 11922 to 11925 repeat the -1 currency lookup and the latest-date pattern
                ' of cases 11902 to 11905.
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, -1)
                GetVirtualFieldValue = currentCurrency & "USD" & ConvertIsoDateToDmy(GetLastDateIso())

            Case 11923
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, -1)
                GetVirtualFieldValue = CurrencyConverter(currentCurrency, "USD", GetLastDateIso())

            Case 11924
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, -1)
                GetVirtualFieldValue = currentCurrency & "EUR" & ConvertIsoDateToDmy(GetLastDateIso())

            Case 11925
                Dim currentCurrency As String = GetCurrencyFromSource(myQR, EfCode, DicoEntry, -1)
                GetVirtualFieldValue = CurrencyConverter(currentCurrency, "EUR", GetLastDateIso())


            ' Derives a year from the date stored for field 11616 in MyYear. If the entry is
            ' missing or its value is not a date, the result is Nothing.
            Case 11617
                ' Resume Next keeps a failing Contains or Item call from raising an error. Any
                ' such failure then shows up as an early exit or as a jump to ErrorExit further
                ' down.
                On Error Resume Next

                Dim ItemCC As ClsFieldData
                Dim MyDate As Date

                ' Keys in YearDataCollection join the code and the field id with no separator;
                ' code "X" gives "X11616". Exit Function returns Nothing and skips both the
                ' upper-casing and the link handling at the end.
                If myQR.YearDataCollection.Contains(EfCode & "11616") = False Then Exit Function

                ItemCC = myQR.YearDataCollection.Item(EfCode & "11616")

                ' From here on, any runtime error jumps to ErrorExit, which ends the function with
                ' whatever value has been assigned so far.
                On Error GoTo ErrorExit
                ' TryParse keeps a malformed or empty year value from raising an error: the branch
                ' simply returns Nothing.
                If Date.TryParse(ItemCC.ClsFieldData_GetYearValue(MyYear), MyDate) = False Then Exit Function


                ' The year boundary falls between 3 and 4 July. A date on 3 July of year Y gives
                ' Y-1, while 4 July of Y and any later month give Y. Any month from January to
                ' June gives Y-1.
                If MyDate.Month < 7 Then


                    GetVirtualFieldValue = MyDate.Year - 1
                ElseIf MyDate.Month = 7 Then
                    If MyDate.Day < 4 Then
                        GetVirtualFieldValue = MyDate.Year - 1
                    Else
                        GetVirtualFieldValue = MyDate.Year
                    End If
                Else
                    GetVirtualFieldValue = MyDate.Year
                End If

            ' Same year rule as 11617, but it reads field 11601 and falls back to MyYear when the
            ' entry is missing instead of returning Nothing.
            Case 11618
                On Error Resume Next

                ' Reading a missing key from the Collection raises an error, which Resume Next
                ' skips. ItemCC then stays Nothing, and the check below relies on that.
                Dim ItemCC As ClsFieldData = myQR.YearDataCollection(EfCode & "11601")
                Dim MyDate As Date

                On Error GoTo ErrorExit

                If ItemCC Is Nothing Then
                    ' With no stored entry, the requested year is returned unchanged, for example
                    ' 2010 for MyYear 2010.
                    GetVirtualFieldValue = MyYear
                    Exit Function
                End If

                ' The year value is converted to Date implicitly. If the conversion fails, the
                ' handler jumps to ErrorExit, and the function returns Nothing.
                MyDate = ItemCC.ClsFieldData_GetYearValue(MyYear)

                If MyDate.Month < 7 Then


                    GetVirtualFieldValue = MyDate.Year - 1
                ElseIf MyDate.Month = 7 Then
                    If MyDate.Day < 4 Then
                        GetVirtualFieldValue = MyDate.Year - 1
                    Else
                        GetVirtualFieldValue = MyDate.Year
                    End If
                Else
                    GetVirtualFieldValue = MyDate.Year
                End If


            Case 88888
                ' The code is returned and then upper-cased by the string check below.
                GetVirtualFieldValue = EfCode


            Case 99999
                ' The long field name is also upper-cased below, so callers never receive its
                ' original casing.
                GetVirtualFieldValue = DicoEntry.GetLongFieldName()


        End Select


        ' Every string result is upper-cased, including the currency labels and the date text
        ' inside them. Numeric rates and derived years fail the type test and are returned as they
        ' are.
        If TypeOf GetVirtualFieldValue Is String Then
            GetVirtualFieldValue = UCase(GetVirtualFieldValue)
        End If

        ' This runs after the upper-casing, so the link's mixed-case path and the company name
        ' keep their case. The value is display text, then the "_*_" separator, then
        ' UserProfile.RootUrl with a snapshot path and the code as query value. The display text
        ' is element 1 of the result of GetCompanyNameAndEfCode.
        If DicoEntry.FieldId = 11620 Then
            GetVirtualFieldValue = GetCompanyNameAndEfCode(myQR, EfCode)(1) & "_*_" & UserProfile.RootUrl & "control/company?view=snapshot&company_id=" & EfCode
        ElseIf DicoEntry.FieldId = 11621 Then
            ' The display text is a fixed literal, and the URL is built the same way from RootUrl
            ' and the code.
            GetVirtualFieldValue = "Busines Summary_*_" & UserProfile.RootUrl & "businesssummary.jsp?company_id=" & EfCode
        End If

' Target for the handlers of the 11617 and 11618 branches. Normal flow also falls through here,
' ending the function with the value assigned so far.
ErrorExit:
    End Function

    ''' <summary>
    ''' Takes the id as a string and matches it to a key exactly, so "3000" is found but "03000" or
    ''' " 3000" is not. Unlike isVirtualField, the caller does the conversion.
    ''' </summary>
    Public Function isLTM(ByRef fieldId As String) As Boolean
        ' Builds the list on the first call, so isLTM needs no separate setup.
        initListLTMFields()

        Return ListLTMFields.Contains(fieldId)

    End Function

    ''' <summary>
    ''' Builds the id list once. The first groups are labelled income statement, balance sheet and
    ''' cash flow; a second set of the same groups follows under a current fiscal year label. Add
    ''' raises an error on a duplicate key, so every id must stay unique across all groups.
    ''' </summary>
    Private Sub initListLTMFields()
        ' Stops the list from being rebuilt, so the adds below run once per process.
        If ListLTMFields IsNot Nothing Then Exit Sub

        ' The field is assigned before the adds. If one Add raised an error, later calls would
        ' skip initialisation and keep the partial list.
        ListLTMFields = New Collection
        'INCOME_STATEMENT
        ListLTMFields.Add("3000", "3000", , )
        ListLTMFields.Add("3001", "3001", , )
        ListLTMFields.Add("3002", "3002", , )
        ListLTMFields.Add("3003", "3003", , )
        ListLTMFields.Add("3004", "3004", , )
        ListLTMFields.Add("3041", "3041", , )
        ListLTMFields.Add("3005", "3005", , )
        ListLTMFields.Add("3006", "3006", , )
        ListLTMFields.Add("3007", "3007", , )
        ListLTMFields.Add("3008", "3008", , )
        ListLTMFields.Add("3009", "3009", , )
        ListLTMFields.Add("3016", "3016", , )
        ListLTMFields.Add("3018", "3018", , )
        ListLTMFields.Add("3019", "3019", , )
        ListLTMFields.Add("3020", "3020", , )
        ListLTMFields.Add("3021", "3021", , )
        ListLTMFields.Add("3022", "3022", , )
        ListLTMFields.Add("3023", "3023", , )
        ListLTMFields.Add("3024", "3024", , )
        ListLTMFields.Add("3025", "3025", , )
        ListLTMFields.Add("3026", "3026", , )
        ListLTMFields.Add("3027", "3027", , )
        ListLTMFields.Add("3411", "3411", , )
        ListLTMFields.Add("3028", "3028", , )
        ListLTMFields.Add("3029", "3029", , )
        ListLTMFields.Add("3030", "3030", , )
        ListLTMFields.Add("3031", "3031", , )
        ListLTMFields.Add("3034", "3034", , )
        ListLTMFields.Add("3035", "3035", , )
        ListLTMFields.Add("3037", "3037", , )
        ListLTMFields.Add("3038", "3038", , )
        ListLTMFields.Add("3039", "3039", , )
        ListLTMFields.Add("3040", "3040", , )
        ListLTMFields.Add("3043", "3043", , )
        ListLTMFields.Add("3044", "3044", , )
        ListLTMFields.Add("3045", "3045", , )
        ListLTMFields.Add("3046", "3046", , )
        ListLTMFields.Add("3047", "3047", , )
        ' The 64000-series ids are kept in the income statement group alongside the 3000-series
        ' ids.
        ListLTMFields.Add("64002", "64002", , )
        ListLTMFields.Add("64018", "64018", , )
        ListLTMFields.Add("64024", "64024", , )
        ListLTMFields.Add("64034", "64034", , )
        ListLTMFields.Add("64035", "64035", , )
        ListLTMFields.Add("64037", "64037", , )
        ListLTMFields.Add("64038", "64038", , )
        ListLTMFields.Add("64045", "64045", , )
        ListLTMFields.Add("64046", "64046", , )
        'BALANCE_SHEET
        ListLTMFields.Add("3050", "3050", , )
        ListLTMFields.Add("3051", "3051", , )
        ListLTMFields.Add("3412", "3412", , )
        ListLTMFields.Add("3052", "3052", , )
        ListLTMFields.Add("3053", "3053", , )
        ListLTMFields.Add("3054", "3054", , )
        ListLTMFields.Add("3055", "3055", , )
        ListLTMFields.Add("3061", "3061", , )
        ListLTMFields.Add("3064", "3064", , )
        ListLTMFields.Add("3065", "3065", , )
        ListLTMFields.Add("3066", "3066", , )
        ListLTMFields.Add("3067", "3067", , )
        ListLTMFields.Add("3068", "3068", , )
        ListLTMFields.Add("3073", "3073", , )
        ListLTMFields.Add("3070", "3070", , )
        ListLTMFields.Add("3071", "3071", , )
        ListLTMFields.Add("3072", "3072", , )
        ListLTMFields.Add("3076", "3076", , )
        ListLTMFields.Add("3077", "3077", , )
        ListLTMFields.Add("3063", "3063", , )
        ListLTMFields.Add("3074", "3074", , )
        ' 64602 is the only 64000-series id in the balance sheet group.
        ListLTMFields.Add("64602", "64602", , )
        'CASH_FLOW
        ListLTMFields.Add("4000", "4000", , )
        ListLTMFields.Add("4002", "4002", , )
        ListLTMFields.Add("4004", "4004", , )
        ListLTMFields.Add("4006", "4006", , )
        ListLTMFields.Add("4008", "4008", , )
        ListLTMFields.Add("4011", "4011", , )
        ListLTMFields.Add("4012", "4012", , )
        ListLTMFields.Add("4013", "4013", , )
        ListLTMFields.Add("4014", "4014", , )
        ListLTMFields.Add("4016", "4016", , )
        ListLTMFields.Add("3413", "3413", , )
        ListLTMFields.Add("4018", "4018", , )
        ListLTMFields.Add("4057", "4057", , )
        ListLTMFields.Add("4019", "4019", , )
        ListLTMFields.Add("4020", "4020", , )
        ListLTMFields.Add("4021", "4021", , )
        ListLTMFields.Add("4023", "4023", , )
        ListLTMFields.Add("4022", "4022", , )
        ListLTMFields.Add("4025", "4025", , )
        ListLTMFields.Add("4026", "4026", , )
        ListLTMFields.Add("4027", "4027", , )
        ListLTMFields.Add("4029", "4029", , )
        ListLTMFields.Add("4030", "4030", , )
        ListLTMFields.Add("4032", "4032", , )
        ListLTMFields.Add("4033", "4033", , )
        ListLTMFields.Add("4034", "4034", , )
        ListLTMFields.Add("4036", "4036", , )
        ListLTMFields.Add("4040", "4040", , )
        ListLTMFields.Add("4041", "4041", , )
        ListLTMFields.Add("4042", "4042", , )
        ListLTMFields.Add("4045", "4045", , )
        ' 4399 ends the first cash flow group. The ids are not in numeric order, which is harmless
        ' because only key lookup is used.
        ListLTMFields.Add("4399", "4399", , )

        'Current Fiscal year
        'INCOME_STATEMENT
        ListLTMFields.Add("33004", "33004", , )
        ListLTMFields.Add("33710", "33710", , )
        ListLTMFields.Add("33018", "33018", , )
        ListLTMFields.Add("33024", "33024", , )
        ListLTMFields.Add("33037", "33037", , )
        ListLTMFields.Add("33038", "33038", , )
        ListLTMFields.Add("33035", "33035", , )
        ListLTMFields.Add("33337", "33337", , )
        ListLTMFields.Add("33045", "33045", , )
        ListLTMFields.Add("33046", "33046", , )
        ListLTMFields.Add("33812", "33812", , )
        ListLTMFields.Add("33524", "33524", , )
        ListLTMFields.Add("33740", "33740", , )
        ListLTMFields.Add("33739", "33739", , )
        ListLTMFields.Add("33725", "33725", , )
        ListLTMFields.Add("33622", "33622", , )
        ListLTMFields.Add("33623", "33623", , )
        ListLTMFields.Add("33624", "33624", , )
        ' The 41000-series ids are spread over all three current-fiscal-year groups: 41001 here,
        ' 41002 and 41005 in the balance sheet group, and 41003, 41004 and 41006 under cash flow.
        ListLTMFields.Add("41001", "41001", , )
        ListLTMFields.Add("33608", "33608", , )
        ListLTMFields.Add("33621", "33621", , )
        ListLTMFields.Add("33626", "33626", , )
        ListLTMFields.Add("33801", "33801", , )
        ListLTMFields.Add("33804", "33804", , )
        ListLTMFields.Add("33813", "33813", , )
        ListLTMFields.Add("33814", "33814", , )
        ListLTMFields.Add("33815", "33815", , )
        ListLTMFields.Add("33625", "33625", , )
        ListLTMFields.Add("33034", "33034", , )
        ListLTMFields.Add("33816", "33816", , )
        ListLTMFields.Add("33711", "33711", , )
        ListLTMFields.Add("34557", "34557", , )
        ' The 65000-series ids sit beside the 64000-series ids added earlier in the income
        ' statement group.
        ListLTMFields.Add("65002", "65002", , )
        ListLTMFields.Add("65018", "65018", , )
        ListLTMFields.Add("65024", "65024", , )
        ListLTMFields.Add("65034", "65034", , )
        ListLTMFields.Add("65035", "65035", , )
        ListLTMFields.Add("65037", "65037", , )
        ListLTMFields.Add("65045", "65045", , )
        ListLTMFields.Add("65046", "65046", , )
        'BALANCE_SHEET
        ListLTMFields.Add("33900", "33900", , )
        ListLTMFields.Add("33901", "33901", , )
        ListLTMFields.Add("41002", "41002", , )
        ListLTMFields.Add("34102", "34102", , )
        ListLTMFields.Add("33053", "33053", , )
        ListLTMFields.Add("33061", "33061", , )
        ListLTMFields.Add("33068", "33068", , )
        ListLTMFields.Add("33070", "33070", , )
        ListLTMFields.Add("33072", "33072", , )
        ListLTMFields.Add("41005", "41005", , )
        ListLTMFields.Add("34200", "34200", , )
        ListLTMFields.Add("34137", "34137", , )
        ListLTMFields.Add("34214", "34214", , )
        ListLTMFields.Add("33077", "33077", , )
        ' 65602 is the only 65000-series id in the current-fiscal-year balance sheet group, just
        ' as 64602 is in the earlier one.
        ListLTMFields.Add("65602", "65602", , )
        'CASH_FLOW
        ListLTMFields.Add("34011", "34011", , )
        ListLTMFields.Add("34012", "34012", , )
        ListLTMFields.Add("34016", "34016", , )
        ListLTMFields.Add("34018", "34018", , )
        ListLTMFields.Add("34022", "34022", , )
        ListLTMFields.Add("34041", "34041", , )
        ListLTMFields.Add("34042", "34042", , )
        ListLTMFields.Add("34704", "34704", , )
        ListLTMFields.Add("34136", "34136", , )
        ListLTMFields.Add("34149", "34149", , )
        ListLTMFields.Add("34150", "34150", , )
        ListLTMFields.Add("34217", "34217", , )
        ListLTMFields.Add("34218", "34218", , )
        ListLTMFields.Add("34702", "34702", , )
        ListLTMFields.Add("34712", "34712", , )
        ListLTMFields.Add("41003", "41003", , )
        ListLTMFields.Add("41004", "41004", , )
        ListLTMFields.Add("41006", "41006", , )
        ' 43003 is the last id added. Any new id must also have a key that is not yet present.
        ListLTMFields.Add("43003", "43003", , )

    End Sub



End Module
