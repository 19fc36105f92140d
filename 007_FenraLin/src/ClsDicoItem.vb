''' <summary>
''' One field of the data dictionary (resource EfDictionary), filled column by column by
''' ModDicoManagement.Read1DicoLine. IsYearDependent tells how the field depends on time: 0 current
''' value, 1 historic annual (InterimFlag 1 or 3 adds interim reports, 3 summing them), 2 estimates,
''' 3 estimates or historic, 4 time series, 5 current/forward, 6 current/last annual, 7 current/LTM.
''' </summary>
Public Class ClsDicoItem

    ' Kept as text, the collection key; "" until the dictionary line gives a valid number.
    Public FieldId As String = ""
    Public Category As String = ""
    Public IsScalableField As Boolean
    Public ScaleFactor As Double = 1
    ' "MP" for the fields listed under Most Popular.
    Public MostPopular As String = ""
    Public IsYearDependent As Integer
    ' Source of the field's currency (ANA, INF, INL, MST, FAC, RES, QUO, REU, BNP, BNL, SG), or ""
    ' when the field is never converted.
    Public CurrencyConvSource As String = ""
    Public SourceProvider As String = ""
    Public PermissioningBit As Integer
    Public GlossaryLink As String = ""
    Public InterimFlag As Integer
    ' S string, D date, T date and time, T1 time, P/P4 percent, I/L integer, F/F2 decimal; any other
    ' value is read as a number.
    Public FieldType As String = ""
    ' Space-separated category keys of the field wizard tree.
    Public CategWizard As String = ""
    Public KeyItem As String = ""
    Public Family As String = ""
    Public Comment As String = ""
    Public SortOrder As String = ""
    Public Tri As String = ""
    ' Group bit checked against the user's FieldListId; 0 is open to everybody.
    Public FieldGrpId As Integer
    ' 0 when the report's global scale factor (thousands/millions) does not apply to the field.
    Public isQRGlobScaleFactApplicable As Integer
    Public DisplayName As String = ""

    Private _FieldName As String = ""

    Public Sub SetFieldName(ByVal Name As String)
        _FieldName = Trim(Name)
    End Sub

    ''' <summary>
    ''' The technical name of the field, as the dictionary gives it.
    ''' </summary>
    Public Function GetFieldName() As String
        Return _FieldName
    End Function

    ''' <summary>
    ''' The full name written in report headers. The dictionary holds one name per field, so this
    ''' is the technical name; a DisplayName, when set, is shown instead by the callers.
    ''' </summary>
    Public Function GetLongFieldName() As String
        Return _FieldName
    End Function

    ''' <summary>
    ''' The label shown in the wizards' field lists: the DisplayName, or the name when there is none.
    ''' </summary>
    Public ReadOnly Property NameLabel As String
        Get
            If DisplayName <> "" Then Return DisplayName
            Return _FieldName
        End Get
    End Property

    ''' <summary>
    ''' The kinds of period the field has data for, matched against a period's table before a value
    ''' is looked up.
    ''' </summary>
    Public Function GetPeriodTable() As PeriodTable
        Dim myTable As New PeriodTable
        Select Case IsYearDependent
            Case 0
                myTable.Current = True
            Case 1
                myTable.HistYear = True
                myTable.HistInterim = (InterimFlag = 1 Or InterimFlag = 3)
            Case 2
                myTable.ForecastYear = True
            Case 3
                myTable.ForecastYear = True
                myTable.HistYear = True
            Case 4
                myTable.HistYear = True
            Case 5
                myTable.Current = True
                myTable.ForecastYear = True
            Case 6, 7
                myTable.Current = True
                myTable.HistYear = True
        End Select
        Return myTable
    End Function

End Class
