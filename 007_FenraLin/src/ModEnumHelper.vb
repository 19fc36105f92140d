Imports System.ComponentModel

''' <summary>
''' Maps enum members to and from their Description text for display and request codes.
''' </summary>
Public Module ModEnumHelper

    ''' <summary>
    ''' Finds the description of the current enumeration object
    ''' </summary>
    ''' <typeparam name="TEnum">Type of the enumeration</typeparam>
    ''' <param name="EnumConstant">Value of the current object</param>
    ''' <returns>Description of the current object (if not found, .ToString()); Otherwise .ToString()</returns>
    Public Function GetEnumDescription(Of TEnum)(ByVal EnumConstant As TEnum) As String

        ' EnumConstant must be a named member; an undefined numeric value has no matching field.
        Dim fi As System.Reflection.FieldInfo = EnumConstant.GetType().GetField(EnumConstant.ToString())

        Dim attributes As DescriptionAttribute() = CType(fi.GetCustomAttributes(GetType(DescriptionAttribute), False), DescriptionAttribute())

        ' An empty description is still returned as is. For example, None gives "" rather than
        ' "None".
        If attributes.Length > 0 Then
            Return attributes(0).Description
        Else
            Return EnumConstant.ToString()
        End If

    End Function

    ''' <summary>
    ''' Gets a ready made binding object for all your combobox' binding needs with enum strings
    ''' </summary>
    ''' <typeparam name="TEnum">Type of the enumaration class</typeparam>
    ''' <returns>Binding object that contains a Collection as datasource that you can assign to your combobox</returns>
    ''' <remarks>Usage: MyComboBox.DataBindings.Add( GetBinding( Of <EnumClass>() ) ); Loop thorough the collection values thru SelectedValue</remarks>
    Public Function GetBinding(Of TEnum)() As System.Windows.Forms.Binding

        Dim dic As Collection = New Collection

        ' GetValues orders by underlying value, so IntervalIntradayEnum lists 1 Min, 5 Min, 15
        ' Min, 1 Hour.
        For Each enumValue As TEnum In [Enum].GetValues(GetType(TEnum))
            dic.Add(New With {.Value = enumValue, .Text = GetEnumDescription(enumValue)})
        Next

        ' Binds the control's SelectedValue to each item's Value, with formatting enabled.
        Return New System.Windows.Forms.Binding("SelectedValue", dic, "Value", True)

    End Function

    ''' <summary>
    ''' Get Enumeration value from its given description; In case description can not be found, then function checks for the name of the Enumeration; If no match is founded an ArgumentException is thrown
    ''' </summary>
    ''' <typeparam name="TEnum">Type of the enumeration</typeparam>
    ''' <param name="description">Name or Description of the element</param>
    ''' <returns>Enumeration value</returns>
    Public Function GetEnumFromDescription(Of TEnum)(ByVal description As String) As TEnum

        Dim enumerationType As Type = GetType(TEnum)

        If Not enumerationType.IsEnum Then

            Throw New InvalidOperationException

        End If

        For Each field As Reflection.FieldInfo In enumerationType.GetFields

            Dim descAttribute As DescriptionAttribute = CType(Attribute.GetCustomAttribute(field, GetType(DescriptionAttribute)), DescriptionAttribute)

            ' A member with a Description is matched only by that text, never by its name.
            ' "DataEngine" does not match; "Data Engine" does. The first match wins.
            If descAttribute IsNot Nothing Then

                If descAttribute.Description = description Then

                    Return CType(field.GetValue(Nothing), TEnum)

                End If

            ElseIf field.Name = description Then

                Return CType(field.GetValue(Nothing), TEnum)

            End If

        Next

        ' Thrown when neither a description nor an undescribed member name matches.
        Throw New ArgumentException("Not found.", "description")
    End Function

    Public Enum TabSettings

        <Description("")> None
        <Description("Login")> Login
        <Description("LoginOFF")> LoginOFF
        <Description("Proxy")> Proxy
        <Description("Data Engine")> DataEngine
        <Description("Functions Module")> FunctionsModule
        <Description("Monitoring")> Monitoring
    End Enum

    Public Enum WizardStep
        One = 1
        Two = 2
        Three = 3
    End Enum

    Public Enum DataTypeEnum
        <Description("")> None
        ''' <summary>
        ''' These descriptions are short codes, so a description lookup needs "Q", not
        ''' "QuotesDaily".
        ''' </summary>
        <Description("Q")> QuotesDaily
        <Description("M")> MarketCapitalisation
        <Description("D")> Dividend
        <Description("E")> EstimatesSNP
        <Description("T")> TargetPrice
        <Description("I")> QuotesIntraday 'Intraday Data
        <Description("ETB")> ETA
    End Enum

    Public Enum RangeIntradayEnum
        ''' <summary>
        ''' Underlying values are day counts, with Today as 0.
        ''' </summary>
        <Description("Today")> Today = 0
        <Description("2 Days")> TowDays = 2
        <Description("3 Days")> ThreeDays = 3
        <Description("5 Days")> FiveDays = 5
        <Description("10 Days")> TenDays = 10
        <Description("15 Days")> FifteenDays = 15
        <Description("30 Days")> ThirtyDays = 30
        <Description("45 Days")> FourtyFiveDays = 45
        <Description("60 Days")> SixtyDays = 60
        <Description("90 Days")> NinetyDays = 90
    End Enum

    Public Enum IntervalIntradayEnum
        ''' <summary>
        ''' Underlying values are minutes.
        ''' </summary>
        <Description("1 Hour")> OneHour = 60
        <Description("15 Min")> FifteenMinutes = 15
        <Description("5 Min")> FiveMinutes = 5
        <Description("1 Min")> OneMinute = 1
    End Enum

    Public Enum FrequencyEnum
        ''' <summary>
        ''' No explicit values, so DailyWithoutWeekend is 0 and Daily is 1.
        ''' </summary>
        <Description("Daily Without Weekend")> DailyWithoutWeekend
        <Description("Daily")> Daily
        <Description("Weekly")> Weekly
        <Description("Monthly")> Monthly
        <Description("Quarterly")> Quarterly
        <Description("Annually")> Annually
    End Enum

    Public Enum TableLabel
        <Description("Code")> Code = 1
        <Description("Name")> Name = 2
        <Description("Name + Code")> NameCode = 3
    End Enum

    Public Enum OutputLocation
        <Description("New Workbook")> NewWorkbook = 1
        <Description("New WorkSheet")> NewWorkSheet = 2
        <Description("Active WorkSheet")> ActiveWorkSheet = 3
    End Enum

    ''' <summary>
    ''' Status of one terminal series. Values 1 to 3 are final states and count as a finished task
    ''' in ClsOneTS.Status; Loading does not.
    ''' </summary>
    Public Enum TimeSeriesStatus
        TimeSeriesStatusLoading = 0
        TimeSeriesStatusSuccess = 1
        TimeSeriesStatusError = 2
        TimeSeriesStatusTimeout = 3
    End Enum

    ''' <summary>
    ''' Connection states returned by ClsUserProfile.GetIaConnectionStatus, with the codes that
    ''' Mod_WebQuery.GetQueryError describes.
    ''' </summary>
    Public Enum WebQueryError
        OK = 0
        NotFound = -1
        FunctionalError = -2
        VersionMismatch = -13
    End Enum

    ''' <summary>
    ''' Kinds of Quick Report, as report format ids (QrFormatReport), in the order the wizard names them.
    ''' </summary>
    Public Enum OptionFormat
        FunctionBlock = 1
        TimeSeries = 2
        ActivSheet = 3
        MultipleBlocks = 4
        MultipleSheets = 5
        CustomTemplate = 6
    End Enum

End Module
