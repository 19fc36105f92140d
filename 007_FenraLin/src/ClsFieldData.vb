' Holds one field's value for one code, either as a single value or as a small year-indexed table.
' The table is a two-row array: row 0 holds years, row 1 holds their data, and -1 in row 0 marks a
' free slot. ClsFieldData_SetInfo must run first to clear the table. ClsFieldData_SetYearValue
' then fills it through AddData while keeping MinYear and MaxYear, and the getters scan the whole
' table by year.
Imports System
Imports System.Drawing
Imports System.Web


Public Class ClsFieldData

#Region "Variables Declarations"


    Const MAX_TAB_YEAR = 60
    Public FieldId As String
    Public EfCode As String
    Public MasterLineNum As Integer
    Private Data As Object
    Private MaxYear As Integer, MinYear As Integer
    Private TabYear(1, MAX_TAB_YEAR) As Object

#End Region

#Region "Constructeur"

    Public Sub New()

    End Sub


#End Region

#Region "Public Functions"

    Public Sub ClsFieldData_SetInfo(ByVal TheEfCode As String, ByVal TheFieldId As String)
        FieldId = TheFieldId
        EfCode = TheEfCode

        ' Resets all 61 slots (0 to 60), so a reused instance loses every earlier year and both
        ' bounds.
        For X = 0 To MAX_TAB_YEAR
            TabYear(0, X) = -1
            TabYear(1, X) = -2
        Next
        MaxYear = 0
        MinYear = 0

    End Sub

    Public Sub ClsFieldData_SetValue(ByRef TheData As Object)
        Data = TheData
    End Sub
    Public Function ClsFieldData_GetValue() As Object
        ClsFieldData_GetValue = Data
    End Function
    Public Sub ClsFieldData_SetYearValue(ByVal Year As Integer, ByRef Data As Object)
        ' Years outside 1900 to 2100 raise internal error 6123 and are not stored.
        If Year < 1900 Or Year > 2100 Then
            EfInternalError(6123, "", False)
            Exit Sub
        End If
        ' MaxYear 0 means nothing is stored yet. The first year goes straight into slot 1 and sets
        ' both bounds.
        If MaxYear = 0 Then
            MaxYear = Year
            MinYear = Year
            TabYear(0, 1) = Year
            TabYear(1, 1) = Data
            Exit Sub
        End If
        If MaxYear < Year Then
            MaxYear = Year
            AddData(Year, Data)
            Exit Sub
        End If
        If Year < MinYear Then
            MinYear = Year
            AddData(Year, Data)
            Exit Sub
        End If

        AddData(Year, Data)
    End Sub

    ''' <summary>
    ''' Scans from slot 0 and writes into the first slot that is either free or already holds Year;
    ''' setting V to the last index ends the loop. If all 61 slots hold other years, the value is
    ''' not stored.
    ''' </summary>
    Private Sub AddData(ByVal Year As Integer, ByRef Data As Object)
        Dim V As Integer

        For V = 0 To MAX_TAB_YEAR
            If TabYear(0, V) = -1 Then
                TabYear(0, V) = Year
                TabYear(1, V) = Data
                V = MAX_TAB_YEAR

            ElseIf TabYear(0, V) = Year Then
                TabYear(1, V) = Data
                V = MAX_TAB_YEAR
            End If
        Next V
    End Sub

    Public Function ClsFieldData_GetYearValue(ByVal MyYear As Integer) As Object
        Dim X As Integer, V As Integer

        ClsFieldData_GetYearValue = ""

        If MyYear <> -1 And (MyYear < 1900 Or MyYear > 2100) Then
            ClsFieldData_GetYearValue = "#Err Invalid Year!"

            Exit Function
        End If


        ' With -1, the loop keeps the data of the highest year seen, starting from V = 0, so free
        ' slots (-1) never win. Otherwise it returns the first slot matching the year, or "" if
        ' there is none.
        For X = 0 To MAX_TAB_YEAR
            If MyYear = -1 Then  ' Last year requested

                If TabYear(0, X) > V Then
                    V = TabYear(0, X)
                    ClsFieldData_GetYearValue = TabYear(1, X)

                End If
            Else
                If TabYear(0, X) = MyYear Then  ' exact year requested
                    ClsFieldData_GetYearValue = TabYear(1, X)

                    Exit Function
                End If
            End If
        Next


        If MyYear > 0 Then

                ClsFieldData_GetYearValue = ""
            End If

    End Function

    ''' <summary>
    ''' Finds the highest stored year, returned through LastYear, then the data for that year minus
    ''' YearOffset. With 2019, 2020 and 2021 stored and offset 1, LastYear is 2021 and the 2020
    ''' value comes back. An empty table leaves LastYear at -1 and returns "".
    ''' </summary>
    Public Function ClsFieldData_GetLastYearValue(ByVal YearOffset As Integer, ByRef LastYear As Integer) As Object
        Dim X As Integer

        LastYear = -1

        For X = 0 To MAX_TAB_YEAR
            If TabYear(0, X) > LastYear Then
                LastYear = TabYear(0, X)
            End If
        Next

        ' Second, find the data associated to this Last year
        For X = 0 To MAX_TAB_YEAR
            If TabYear(0, X) = LastYear - YearOffset AndAlso TabYear(0, X) <> -1 Then
                Return TabYear(1, X)
            End If
        Next

        Return ""
    End Function


    ''' <summary>
    ''' Reports the bounds kept by ClsFieldData_SetYearValue; both are 0 until a year has been
    ''' stored.
    ''' </summary>
    Public Sub ClsFieldData_GetMinMaxYear(ByRef MinVal As Integer, ByRef MaxVal As Integer)
        MinVal = MinYear
        MaxVal = MaxYear
    End Sub


#End Region

End Class
