' Parses one requested field id for a quick report, looks it up in the field dictionary and
' records the result in the report's field lists. The main constructor sorts the id into one of
' three kinds: a plain id, an id with a frequency after "/", or one that also carries "#". It then
' checks that the dictionary entry fits that kind and fills names through ReadFieldInfo, which may
' also adjust query year limits or forecast display. Every parsed field, valid or not, is appended
' to QrFieldListAll. Only valid ones go into QrFieldListUnique, keyed so that repeats are stored
' once. SetRequestFlag then raises on the report options the flag for the data source the field
' needs.
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Web

Public Class ClsFieldInfo


#Region "Variables Declarations"

    ' Status values. Positive is a valid field: 1 a plain id, 2 an id with a frequency (a time
    ' series, read as historical data), 3 an id with frequency and years. 0 is a status never set.
    Public Const FieldInfoNotOk As Integer = -1
    Public Const FieldInfoOk As Integer = 1
    Public Const FieldInfoFieldIdOnly As Integer = 1
    Public Const FieldInfoFieldIdPlusFrequency As Integer = 2
    Public Const FieldInfoFieldIdPlusFrequencyAndYears As Integer = 3
    ' Ends the field id in a time-series id, as in "11251/CYS".
    Public Const _TYEAR_SEP As String = "/"

    ''' <summary>
    ''' Trimmed id text as given after replaceField. It serves as the unique-list key for
    ''' time-series ids.
    ''' </summary>
    Public InFieldIdStr As String
    Public FieldId As Integer
    Public FieldName As String
    Public DisplayName As String
    ' states whether the fieldname is a ts fieldid or not; if it's a ts fieldid then freq and year(s) are read 
    Public Status As Integer
    ''' <summary>
    ''' Dictionary entry for FieldId. ReadFieldInfo and SetRequestFlag read names, source code and
    ''' year dependence from it.
    ''' </summary>
    Public DicoEntry As ClsDicoItem

#End Region

#Region "Constructeur"

    ''' <summary>
    ''' Leaves the field unparsed, with status FieldInfoOk, no dictionary entry and no list
    ''' registration.
    ''' </summary>
    Public Sub New()
        Status = FieldInfoOk
    End Sub

    ' constructeur principal

    Public Sub New(ByRef myQR As ClsQuickReport, ByVal InFieldName As Object, ByVal InFieldId As String)
        Dim c As Integer
        ' replaceField first maps one numeric id onto a time-series id, so that id takes the "/"
        ' path below.
        InFieldId = replaceField(InFieldId)

        ' The report's field lists are created here on first use, so callers need not set them up.
        If myQR.QrFieldListUnique Is Nothing Then
            myQR.QrFieldListUnique = New Collection
        End If
        If myQR.QrFieldListAll Is Nothing Then
            myQR.QrFieldListAll = New Collection
        End If
        FieldName = InFieldName
        InFieldIdStr = Trim(InFieldId)

        
        ' Purely numeric ids become status 1. An id that passes IsNumeric but overflows CInt, such
        ' as 99999999999, falls into the Catch and is marked invalid.
        If IsNumeric(InFieldId) Then
            Try
                FieldId = CInt(InFieldId)

                Status = FieldInfoFieldIdOnly

            Catch ex As Exception

                ' Invalid fields still join QrFieldListAll, which keeps that list at one entry per
                ' request, but they never join QrFieldListUnique.
                FieldName = "#NA Invalid FieldId"
                DisplayName = FieldName

                Status = FieldInfoNotOk
                myQR.QrFieldListAll.Add(Me)
                Return
            End Try

        ElseIf InFieldId.Contains("#") Then
            ' Only the text before the first "/" is taken as the id. With "#" but no "/", Status
            ' and FieldId keep their initial value 0.
            c = InStr(InFieldId, _TYEAR_SEP)
            If c > 0 Then

                Try
                    FieldId = CInt(Left(InFieldId, c - 1))
                    Status = FieldInfoFieldIdPlusFrequencyAndYears

                Catch ex As Exception

                    FieldName = "#NA Invalid FieldId"
                    DisplayName = FieldName

                    Status = FieldInfoNotOk
                    myQR.QrFieldListAll.Add(Me)
                    Return
                End Try

            End If
        Else
            ' An id like "11251/CYS" becomes status 2 with FieldId 11251. Without "/", the id and
            ' the status both stay 0.
            c = InStr(InFieldId, _TYEAR_SEP)
            If c > 0 Then
                Try
                    FieldId = CInt(Left(InFieldId, c - 1))
                    Status = FieldInfoFieldIdPlusFrequency

                Catch ex As Exception

                    FieldName = "#NA Invalid FieldId"
                    DisplayName = FieldName

                    Status = FieldInfoNotOk
                    myQR.QrFieldListAll.Add(Me)
                    Return
                End Try

            End If
        End If

        ' A lookup that returns Nothing marks the field invalid, whatever its status was.
        DicoEntry = GetDicoInfo(FieldId)
        If IsNothing(DicoEntry) Then
            FieldName = "#NA Invalid FieldId"
            DisplayName = FieldName
            Status = FieldInfoNotOk
            myQR.QrFieldListAll.Add(Me)
            Return
        End If

        ' A status 3 field is accepted only if its entry has IsYearDependent 4 or isLTM holds for
        ' its id. Otherwise it is flagged as an invalid time-series field.
        If Status = FieldInfoFieldIdPlusFrequencyAndYears And DicoEntry.IsYearDependent <> 4 And isLTM(FieldId) = False Then
            FieldName = "#NA Invalid TS Field"
            DisplayName = FieldName
            Status = FieldInfoNotOk
            myQR.QrFieldListAll.Add(Me)
            Return
        End If

        ReadFieldInfo(myQR)

        ' Status 3 ids, ids containing "#" and status 2 LTM ids are keyed by their full trimmed
        ' text, so variants of one id stay separate. All others are keyed by the numeric id, so
        ' "500" and a non-LTM "500/…" share one entry. Only the first instance per key is stored,
        ' and Collection keys ignore case.
        If Status = FieldInfoFieldIdPlusFrequencyAndYears Then
            If myQR.QrFieldListUnique.Contains(InFieldIdStr) = False Then
                myQR.QrFieldListUnique.Add(Me, (InFieldIdStr))
            End If
        ElseIf InFieldIdStr.Contains("#") Then
            If myQR.QrFieldListUnique.Contains(InFieldIdStr) = False Then
                myQR.QrFieldListUnique.Add(Me, (InFieldIdStr))
            End If
        ElseIf Status = FieldInfoFieldIdPlusFrequency And isLTM(FieldId) = True Then
            If myQR.QrFieldListUnique.Contains(InFieldIdStr) = False Then
                myQR.QrFieldListUnique.Add(Me, (InFieldIdStr))
            End If

        Else
            If myQR.QrFieldListUnique.Contains(CStr(FieldId)) = False Then
                myQR.QrFieldListUnique.Add(Me, CStr(FieldId))
            End If
        End If
        myQR.QrFieldListAll.Add(Me)

        ' Request flags are set only when the report already has options.
        If Not myQR.QrOptions Is Nothing Then
            SetRequestFlag(myQR.QrOptions, DicoEntry)
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Maps the entry's CurrencyConvSource code onto one request flag of QrOptions. Flags are only
    ''' ever set to True, so they accumulate across fields. An unknown code, or QUO with
    ''' IsYearDependent other than 0, 1 or 4, sets nothing.
    ''' </summary>
    Public Sub SetRequestFlag(ByRef QrOptions As ClsQrOption, ByRef DicoEntry As ClsDicoItem)

        If Not DicoEntry Is Nothing Then
            If DicoEntry.CurrencyConvSource = "ANA" Then
                QrOptions.RequestedFieldANA = True

            ElseIf DicoEntry.CurrencyConvSource = "INF" Then
                QrOptions.RequestedFieldEFF = True

            ElseIf DicoEntry.CurrencyConvSource = "INL" Then
                QrOptions.RequestedFieldEFL = True

            ElseIf DicoEntry.CurrencyConvSource = "MST" Then
                QrOptions.RequestedFieldMST = True

            ElseIf DicoEntry.CurrencyConvSource = "FAC" Then
                QrOptions.RequestedFieldJCF = True

            ElseIf DicoEntry.CurrencyConvSource = "RES" Then
                QrOptions.RequestedFieldReutersEst = True

            ElseIf DicoEntry.CurrencyConvSource = "QUO" Then

                If DicoEntry.IsYearDependent = 0 Then
                    QrOptions.RequestedFieldQUO = True

                ElseIf DicoEntry.IsYearDependent = 1 Or DicoEntry.IsYearDependent = 4 Then
                    QrOptions.RequestedFieldQUOFYE = True
                End If

            ElseIf DicoEntry.CurrencyConvSource = "REU" Then
                QrOptions.RequestedFieldReuters = True

            ElseIf DicoEntry.CurrencyConvSource = "BNP" Then
                QrOptions.RequestedFieldBNPP = True

            ElseIf DicoEntry.CurrencyConvSource = "BNL" Then
                QrOptions.RequestedFieldBNL = True

            ElseIf DicoEntry.CurrencyConvSource = "SG" Then
                QrOptions.RequestedFieldSG = True

            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the id unchanged except for the single mapping below. The comparison is exact, so "
    ''' 11962" with a leading space is not mapped.
    ''' </summary>
    Private Function replaceField(ByVal fId As String) As String
        Dim fieldId As String = fId

        If fId = "11962" Then
            fieldId = "11251/CYS"
        End If

        Return fieldId
    End Function

    ''' <summary>
    ''' Runs only after a dictionary entry was found. It takes the names from the entry, limits
    ''' query years from the current year for year-independent fields in the ranges 11400–11429 and
    ''' 11500–11529, and turns on forecast display for IsYearDependent 2 or 3. Without QrOptions,
    ''' only the names are set.
    ''' </summary>
    Private Sub ReadFieldInfo(ByRef myQR As ClsQuickReport)

        FieldName = DicoEntry.GetLongFieldName
        DisplayName = DicoEntry.DisplayName

        If DicoEntry.IsYearDependent = 0 Then

            ' If Field is Cash Dividend or Div in Securities then change query year limits
            If ((DicoEntry.FieldId >= 11400 And DicoEntry.FieldId <= 11429) Or (DicoEntry.FieldId >= 11500 And DicoEntry.FieldId <= 11529)) Then
                If myQR.QrOptions IsNot Nothing Then
                    myQR.QrOptions.SetQueryYearLimits(Today.Year, 4)
                End If
            End If
        ElseIf DicoEntry.IsYearDependent = 2 Or DicoEntry.IsYearDependent = 3 Then

            If myQR.QrOptions IsNot Nothing Then
                myQR.QrOptions.DisplayForecastData = True
            End If
        End If
    End Sub


End Class
