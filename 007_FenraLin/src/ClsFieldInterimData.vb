Imports System
Imports System.Drawing
Imports System.Web

''' <summary>
''' Holds values per interim report for one field. Row 0 of TabReport holds ClsPeriodReport objects,
''' row 1 their values. Only slots 1..50 are used, and report offset n lives in slot n+1.
''' </summary>
Public Class ClsFieldInterimData

#Region "Variables Declarations"

    Public FieldId As String
    Public EfCode As String

    ' content
    Private Data As Object
    Private MaxReport As ClsPeriodReport, MinReport As ClsPeriodReport
    Private TabReport(1, 50) As Object
    Private sorted As Boolean
#End Region

#Region "Constructeur"

    ''' <summary>
    ''' Slots count as empty when they hold no ClsPeriodReport, not because of the -1.
    ''' </summary>
    Public Sub New()

        Dim X As Integer
        For X = 0 To 50
            TabReport(0, X) = -1
            TabReport(1, X) = -1
        Next

        sorted = False

        ' Jan 2012 !
        ' fix the CDate("01/01/1900") limitations of the ClsPeriodReport.vb interface
        If MaxReport Is Nothing Then
            MaxReport = New ClsPeriodReport
        End If
        MaxReport.InitServerPeriod("")


        If MinReport Is Nothing Then
            MinReport = New ClsPeriodReport
        End If
        MinReport.InitServerPeriod("")

    End Sub
#End Region

#Region "Public Functions"

    Public Sub clsFieldInterimData_SetInfo(ByVal TheEfCode As String, ByVal TheFieldId As String)
        FieldId = TheFieldId
        EfCode = TheEfCode

    End Sub

    Public Sub clsFieldInterimData_SetValue(ByRef TheData As Object)
        Data = TheData
    End Sub
    Public Function clsFieldInterimData_GetValue() As Object
        clsFieldInterimData_GetValue = Data
    End Function

    Public Sub clsFieldInterimData_SetInterimValue(ByRef myQr As ClsQuickReport, ByVal Report As String, ByRef Data As Object)

        Dim TempReport As New ClsPeriodReport
        TempReport.InitServerPeriod(Report)

        If Not isRequested(myQr.QrOptions, TempReport) Then
            Exit Sub
        End If

        If TempReport.Year < 1900 Or TempReport.Year > 2100 Then
            EfInternalError(5708, "", False)
            Exit Sub
        End If

        ' MaxReport.Year = 0 means no report has been stored yet.
        If MaxReport.Year = 0 Then
            MaxReport = TempReport
            MinReport = TempReport

        Else
            'On 2nd jan 2010, the server returned an invlalid date on 2010-01-02 as MaxReport so all following data was arbitrary returned in first position
            If MaxReport.compareReportTo(TempReport) = -1 Then ' Max is smaller
                MaxReport = TempReport
            ElseIf MinReport.compareReportTo(TempReport) = 1 Then ' Min is greater
                MinReport = TempReport
            End If

        End If
        AddInterimData(myQr, TempReport, Data)

    End Sub


    ''' <summary>
    ''' Q reports need the quarter option, S the half-year option, anything else the other option. A
    ''' Nothing report fails the TypeOf test and counts as requested.
    ''' </summary>
    Public Function isRequested(ByRef TI As ClsQrOption, ByRef Report As ClsPeriodReport) As Boolean

        isRequested = False

        If (TypeOf Report Is ClsPeriodReport) Then
            If Report.Period_SQ = "Q" Then
                If TI.DlgIQuarterRequested = False Then
                    Exit Function
                End If
            ElseIf Report.Period_SQ = "S" Then
                If TI.DlgIHalfYearRequested = False Then
                    Exit Function
                End If
            Else
                If TI.DlgIOtherRequested = False Then
                    Exit Function
                End If
            End If
        End If

        isRequested = True

    End Function

    ' This function updates the summary of the content 
    Private Sub AddInterimData(ByRef myQr As ClsQuickReport, ByRef Report As ClsPeriodReport, ByRef Data As Object)


        If Not isRequested(myQr.QrOptions, Report) Then
            Exit Sub
        End If

        Dim v As Integer

        ' Note thaht this could be quicker if we stored the array in a sorted way
        ' In fact the number of reports is < 8 so I feel that it is not necessary
        For v = 1 To 50

            ' if nothing has been stored in this cell of the array, then store the current content.
            If Not TypeOf (TabReport(0, v)) Is ClsPeriodReport Then

                TabReport(0, v) = Report
                TabReport(1, v) = Data
                Exit Sub

            End If

            ' An equal period replaces the stored value, so each period has one slot.
            If TabReport(0, v).compareReportTo(Report) = 0 Then

                TabReport(1, v) = Data

                Exit Sub
            End If
        Next v

        ' Reached only when all 50 slots hold other periods; the value is dropped.
        EfInternalError(5695, "", False)

    End Sub
    '--------------------
    ' Nov 2011. Get Report and value of last or last but one report.
    Public Function GetInterimPeriodI(ByVal indice As Integer, ByRef LastReport As ClsPeriodReport, ByRef myQR As ClsQuickReport) As String
        ' Indice is the offset of GetInterimValueI: 0 is the latest report, 1 the next to last.
        GetInterimPeriodI = myQR.QrOptions.GetDefaultValue
        sortTabReport()
        GetInterimPeriodI = clsFieldInterimData_GetLastReportPeriod(indice, LastReport, myQR)
    End Function

    ''' <summary>
    ''' Indice is used as the offset as it stands: 0 is the latest report, 1 the next to last.
    ''' </summary>
    Public Function GetInterimValueI(ByVal indice As Integer, ByRef LastReport As ClsPeriodReport) As Object
        GetInterimValueI = GetLastReportValue(indice, LastReport)
    End Function

    Public Function GetInterimValueP(ByVal Period As String, ByRef DicoEntry As ClsDicoItem, ByRef myQR As ClsQuickReport) As Object
        GetInterimValueP = myQR.QrOptions.GetDefaultValue
        Period = UCase(Period)
        Dim k As Integer, c As Integer
        Dim R As ClsPeriodReport

        ' This form comes from clsFieldInterimData_GetLastReportPeriod as Year & "-R" & offset.
        ' With four-digit years, the 7th character is the offset, so "2023-R1" reads slot 2. Only
        ' one digit is read.
        If InStr(Period, "-R") > 0 Then
            R = TabReport(0, CInt(Mid(Period, 7, 1)) + 1)
            GetInterimValueP = TabReport(1, CInt(Mid(Period, 7, 1)) + 1)
        Else
            k = 1
            c = 0
            While TypeOf (TabReport(0, k)) Is ClsPeriodReport
                R = TabReport(0, k)
                If R.isInPeriodStr(Period) Then
                    ' InterimFlag 3 sums all matching numeric values, starting from 0. Any other
                    ' flag returns the first matching value as it stands.
                    If DicoEntry.InterimFlag = 3 Then
                        If GetInterimValueP = myQR.QrOptions.GetDefaultValue Then
                            GetInterimValueP = 0
                        End If
                        Try

                            'V2.19.1: localisation FRANCE ne prend pas en compte le '.' car utilisé pour séparateur décimal
                            If IsNumeric(TabReport(1, k)) Then
                                GetInterimValueP = GetInterimValueP + Convert.ToDouble(TabReport(1, k), System.Globalization.CultureInfo.InvariantCulture)
                            End If
                        Catch ex As Exception
                        End Try

                        ' c = -1 marks a complete bucket. An S request is complete with one S
                        ' report or two Q reports; a Q request with one Q or S report.
                        If InStr(Period, "S") > 0 Then
                            If InStr(R.Period_SQ, "S") > 0 Then
                                ' it's a S found. There's only one S in a year.we can skip the end of the loop
                                c = -1
                                Exit While
                            Else
                                If InStr(R.Period_SQ, "Q") > 0 Then
                                    c = c + 1
                                    If c = 2 Then
                                        ' enough quarters found. skip the rest of the loop
                                        c = -1
                                        Exit While
                                    End If
                                End If
                            End If
                        End If
                        If InStr(Period, "Q") > 0 Then
                            If InStr(R.Period_SQ, "Q") > 0 Or InStr(R.Period_SQ, "S") > 0 Then
                                ' this report is either Q or S type and belongs to the requested bucket of the year = O. Therefore skip the rest of the loop
                                c = -1
                                Exit While
                            End If
                        End If
                    Else
                        GetInterimValueP = TabReport(1, k)
                        Exit Function
                    End If
                End If
                k = k + 1
            End While
            ' An incomplete sum, such as a half year with a single quarter, gives the default
            ' value and not the partial total.
            If c <> -1 Then
                GetInterimValueP = myQR.QrOptions.GetDefaultValue
            End If
        End If
    End Function

    ''' <summary>
    ''' theReport is reset before the lookup, so the caller gets an empty period when nothing is
    ''' found. A stored "-1" counts as no value.
    ''' </summary>
    Private Function GetLastReportValue(ByVal Offset As Integer, ByRef theReport As ClsPeriodReport) As Object

        If Offset > 50 Then
            GetLastReportValue = Nothing
            Exit Function
        End If

        theReport = New ClsPeriodReport
        theReport.InitServerPeriod("")
        sortTabReport()

        If Not TypeOf (TabReport(0, Offset + 1)) Is ClsPeriodReport Then
            GetLastReportValue = Nothing
            Exit Function
        End If


        If TabReport(1, Offset + 1) = "-1" Then
            GetLastReportValue = Nothing
            Exit Function
        End If


        theReport = TabReport(0, Offset + 1)
        GetLastReportValue = TabReport(1, Offset + 1)

    End Function

    ''' <summary>
    ''' Unlike GetLastReportValue, theReport becomes Nothing when the slot is empty.
    ''' </summary>
    Public Function clsFieldInterimData_GetLastReportPeriod(ByVal ReportOffset As Integer, ByRef theReport As ClsPeriodReport, ByRef myQR As ClsQuickReport) As String

        '  ReportOffset=0 -> latest report available for this data field; ReportOffset=1 -> next to last report

        clsFieldInterimData_GetLastReportPeriod = myQR.QrOptions.GetDefaultValue


        If ReportOffset > 50 Then
            Exit Function
        End If

        theReport = New ClsPeriodReport
        theReport.InitServerPeriod("")
        sortTabReport()

        If Not TypeOf (TabReport(0, ReportOffset + 1)) Is ClsPeriodReport Then
            theReport = Nothing
            Exit Function
        End If


        If TabReport(1, ReportOffset + 1) <> "-1" Then
            theReport = TabReport(0, ReportOffset + 1)
            clsFieldInterimData_GetLastReportPeriod = theReport.GetReportingPeriod(theReport.Period_SQ)
            If clsFieldInterimData_GetLastReportPeriod = "" Then
                ' Fallback label, for example year 2023 at offset 1 gives "2023-R1";
                ' GetInterimValueP reads it back.
                clsFieldInterimData_GetLastReportPeriod = theReport.Year & "-R" & ReportOffset
            End If
        End If
    End Function

    ''' <summary>
    ''' Bubble sort with the latest report first: a pair is swapped when slot v+1 compares greater.
    ''' It runs at most once per instance, and empty slots stop pairs from moving.
    ''' </summary>
    Public Sub sortTabReport()
        If sorted = True Then
            Exit Sub
        End If
        Dim v As Integer, k As Integer
        Dim TwoReport As ClsPeriodReport
        Dim MyReport1 As ClsPeriodReport
        Dim MyReport2 As ClsPeriodReport

        For k = 1 To 50
            ' Note thaht this could be quicker if we stored the array in a sorted way
            ' In fact the number of reports is < 8 so I feel that it is not necessary
            For v = 1 To 49
                MyReport1 = Nothing
                MyReport2 = Nothing

                If TypeOf (TabReport(0, v)) Is ClsPeriodReport Then
                    MyReport1 = TabReport(0, v)
                End If

                If TypeOf (TabReport(0, v + 1)) Is ClsPeriodReport Then
                    MyReport2 = TabReport(0, v + 1)
                End If
                If (Not MyReport1 Is Nothing) And (Not MyReport2 Is Nothing) Then

                    If MyReport2.compareReportTo(MyReport1) = 1 Then
                        TwoReport = New ClsPeriodReport
                        TwoReport.InitServerPeriod("")

                        ' Just 5 fields to copy

                        On Error GoTo 0
                        MyReport2.copyIn(TwoReport)

                        ' Values are swapped along with the reports, so each value stays with its
                        ' period.
                        Dim TempData As Object = TabReport(1, v + 1)
                        MyReport1.copyIn(TabReport(0, v + 1))

                        TabReport(1, v + 1) = TabReport(1, v)
                        TwoReport.copyIn(TabReport(0, v))
                        TabReport(1, v) = TempData


                    End If
                End If
            Next v
        Next k


        sorted = True
    End Sub

#End Region

End Class
