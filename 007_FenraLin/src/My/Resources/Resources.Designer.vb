Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("FenraLin.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _14() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_14", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _15() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_15", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _1company_company_table_1_recommended() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_1company_company_table_1_recommended", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _1company_multi_company_table_recommended_mode_() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_1company_multi_company_table_recommended_mode_", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _22() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_22", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _31() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_31", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_32", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property _Error() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("_Error", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Addin_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Addin_icon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ajax_loader_blue_512() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ajax_loader_blue_512", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property app() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("app", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ArrowDown() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ArrowDown", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ArrowUp() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ArrowUp", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property Bulb() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Bulb", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Close() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Close", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property dividend_basic_adjusted_vertical() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("dividend_basic_adjusted_vertical", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property dividend_basic_non_adjusted_vertical() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("dividend_basic_non_adjusted_vertical", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property dividend_full_vertical() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("dividend_full_vertical", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property drap_ABW() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_ABW", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property drap_AFG() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_AFG", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property drap_AGO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_AGO", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property drap_AIA() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_AIA", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property drap_ALA() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_ALA", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property drap_ALB() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_ALB", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property


        Friend ReadOnly Property drap_AND() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_AND", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_ANT() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_ANT", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_ARE() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_ARE", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_ARG() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_ARG", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_ARM() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_ARM", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_ASM() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_ASM", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_ATF() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_ATF", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_ATG() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_ATG", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_AUS() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_AUS", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_AUT() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_AUT", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_AZE() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_AZE", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_BDI() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_BDI", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_BEL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_BEL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_BEN() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_BEN", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_BFA() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_BFA", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_BGD() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_BGD", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_BGR() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_BGR", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_BHR() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_BHR", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_BHS() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_BHS", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_BIH() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_BIH", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_BLM() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_BLM", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_BLR() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_BLR", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_BLZ() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_BLZ", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_BMU() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_BMU", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_BOL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_BOL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_BRA() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_BRA", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_BRB() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_BRB", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_BTN() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_BTN", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_BWA() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_BWA", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_CAF() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_CAF", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_CAN() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_CAN", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property


        Friend ReadOnly Property drap_CCK() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_CCK", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_CHE() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_CHE", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_CHL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_CHL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_CHN() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_CHN", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_CIV() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_CIV", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_CMR() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_CMR", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_COG() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_COG", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_COK() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_COK", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_COL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_COL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_COM() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_COM", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_CPV() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_CPV", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_CRI() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_CRI", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_CUB() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_CUB", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_CUW() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_CUW", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_CXR() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_CXR", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_CYM() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_CYM", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_CYP() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_CYP", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_CZE() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_CZE", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_DEU() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_DEU", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_DJI() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_DJI", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_DMA() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_DMA", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_DNK() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_DNK", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_DOM() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_DOM", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_DZA() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_DZA", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_ECU() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_ECU", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_EGY() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_EGY", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_ERI() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_ERI", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_ESH() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_ESH", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_ESP() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_ESP", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_EST() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_EST", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_ETH() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_ETH", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_EUR() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_EUR", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_FIN() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_FIN", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_FJI() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_FJI", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property


        Friend ReadOnly Property drap_FLK() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_FLK", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_FRA() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_FRA", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_FRO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_FRO", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_FSM() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_FSM", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_GAB() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_GAB", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_GBR() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_GBR", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_GEO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_GEO", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_GGY() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_GGY", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_GHA() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_GHA", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_GIB() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_GIB", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_GIN() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_GIN", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_GMB() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_GMB", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_GNB() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_GNB", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_GNQ() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_GNQ", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_GRC() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_GRC", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_GRD() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_GRD", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_GRL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_GRL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_GTM() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_GTM", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_GUM() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_GUM", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_GUY() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_GUY", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_HKG() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_HKG", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_HND() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_HND", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_HRV() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_HRV", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_HTI() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_HTI", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_HUN() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_HUN", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_IDN() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_IDN", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property


        Friend ReadOnly Property drap_IMN() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_IMN", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_IND() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_IND", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property


        Friend ReadOnly Property drap_IRL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_IRL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_IRN() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_IRN", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_IRQ() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_IRQ", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_ISL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_ISL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_ISR() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_ISR", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_ITA() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_ITA", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_JAM() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_JAM", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property


        Friend ReadOnly Property drap_JEY() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_JEY", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_JOR() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_JOR", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_JPN() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_JPN", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_KAZ() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_KAZ", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_KEN() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_KEN", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_KGZ() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_KGZ", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_KHM() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_KHM", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_KIR() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_KIR", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_KNA() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_KNA", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_KOR() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_KOR", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_KWT() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_KWT", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_LAO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_LAO", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_LBN() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_LBN", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_LBR() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_LBR", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_LBY() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_LBY", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_LCA() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_LCA", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_LIE() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_LIE", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_LKA() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_LKA", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_LSO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_LSO", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_LTU() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_LTU", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_LUX() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_LUX", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_LVA() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_LVA", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_MAC() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_MAC", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_MAF() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_MAF", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_MAR() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_MAR", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_MCO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_MCO", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_MDA() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_MDA", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_MDG() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_MDG", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_MDV() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_MDV", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_MEX() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_MEX", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_MHL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_MHL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_MKD() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_MKD", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_MLI() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_MLI", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_MLT() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_MLT", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_MMR() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_MMR", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_MNE() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_MNE", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_MNG() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_MNG", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_MNP() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_MNP", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_MOZ() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_MOZ", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_MRT() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_MRT", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_MSR() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_MSR", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_MTQ() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_MTQ", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_MUS() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_MUS", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_MWI() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_MWI", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_MYS() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_MYS", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_MYT() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_MYT", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_NAM() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_NAM", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_NCL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_NCL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_NER() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_NER", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_NFK() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_NFK", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_NGA() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_NGA", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_NIC() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_NIC", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_NIU() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_NIU", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_NLD() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_NLD", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_NOR() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_NOR", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_NPL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_NPL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_NRU() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_NRU", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_NZL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_NZL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_OMN() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_OMN", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_PAK() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_PAK", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_PAL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_PAL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_PAN() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_PAN", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_PCN() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_PCN", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_PER() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_PER", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_PHL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_PHL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_PLW() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_PLW", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_PNG() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_PNG", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_POL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_POL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property


        Friend ReadOnly Property drap_PRI() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_PRI", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_PRK() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_PRK", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_PRT() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_PRT", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_PRY() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_PRY", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_PSE() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_PSE", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_PYF() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_PYF", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_QAT() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_QAT", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_ROU() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_ROU", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_RUS() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_RUS", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_RWA() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_RWA", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_SAU() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_SAU", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_SDN() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_SDN", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_SEN() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_SEN", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_SGP() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_SGP", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_SHN() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_SHN", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_SLB() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_SLB", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_SLE() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_SLE", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_SLV() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_SLV", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_SMR() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_SMR", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_SOM() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_SOM", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_SRB() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_SRB", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_STP() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_STP", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property


        Friend ReadOnly Property drap_SUR() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_SUR", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_SVK() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_SVK", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_SVN() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_SVN", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_SWE() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_SWE", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_SWZ() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_SWZ", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_SYC() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_SYC", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_SYR() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_SYR", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_TCA() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_TCA", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_TCD() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_TCD", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_TGO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_TGO", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_THA() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_THA", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_TJK() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_TJK", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_TKL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_TKL", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_TKM() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_TKM", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_TLS() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_TLS", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_TON() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_TON", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_TTO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_TTO", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_TUN() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_TUN", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_TUR() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_TUR", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_TUV() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_TUV", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_TWN() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_TWN", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_TZA() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_TZA", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_UGA() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_UGA", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_UKR() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_UKR", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_URY() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_URY", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_USA() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_USA", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_UZB() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_UZB", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_VAT() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_VAT", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_VCT() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_VCT", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
        Friend ReadOnly Property drap_VEN() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_VEN", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_VGB() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_VGB", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_VIR() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_VIR", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_VNM() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_VNM", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_VUT() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_VUT", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_WLF() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_WLF", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_WRD() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_WRD", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_WSM() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_WSM", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_YEM() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_YEM", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_ZAF() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_ZAF", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_ZMB() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_ZMB", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drap_ZWE() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("drap_ZWE", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.String.
        '''</summary>
        Friend ReadOnly Property EfAlias() As String
            Get
                Return ResourceManager.GetString("EfAlias", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.String.
        '''</summary>
        Friend ReadOnly Property EfDictionary() As String
            Get
                Return ResourceManager.GetString("EfDictionary", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.String.
        '''</summary>
        Friend ReadOnly Property EfPoids() As String
            Get
                Return ResourceManager.GetString("EfPoids", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property estimates_fact_basic_adjusted_vertical() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("estimates_fact_basic_adjusted_vertical", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property estimates_fact_full_adjusted_vertical() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("estimates_fact_full_adjusted_vertical", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property FieldF() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("FieldF", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property FieldI() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("FieldI", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property FieldM() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("FieldM", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property FieldR() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("FieldR", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property FieldS() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("FieldS", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property FieldW() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("FieldW", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.String.
        '''</summary>
        Friend ReadOnly Property FieldWizard() As String
            Get
                Return ResourceManager.GetString("FieldWizard", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Format1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Format1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Format2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Format2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Format3() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Format3", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Format4() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Format4", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Format5() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Format5", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Format6() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Format6", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Functions_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Functions_icon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property help_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("help_icon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property help_icon_old() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("help_icon_old", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property help_icon1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("help_icon1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property Inactive() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Inactive", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property InfIcon0() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("InfIcon0", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property InfIcon1() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("InfIcon1", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property InfIcon10() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("InfIcon10", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property InfIcon2() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("InfIcon2", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property InfIcon3() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("InfIcon3", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property InfIcon4() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("InfIcon4", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property InfIcon5() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("InfIcon5", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property InfIcon6() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("InfIcon6", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property InfIcon7() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("InfIcon7", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property InfIcon8() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("InfIcon8", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property InfIcon9() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("InfIcon9", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Info() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Info", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Info_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Info_icon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property info_simple() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("info_simple", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property intraday_horizontal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("intraday_horizontal", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property intraday_vertical() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("intraday_vertical", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Every Excel instance will be closed: data not saved in Excel will be lost.
        '''</summary>
        Friend ReadOnly Property LBL_ExcelUnsaved_Data_Will_Be_lost() As String
            Get
                Return ResourceManager.GetString("LBL_ExcelUnsaved_Data_Will_Be_lost", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to IMPORTANT.
        '''</summary>
        Friend ReadOnly Property LBL_IMPORTANT() As String
            Get
                Return ResourceManager.GetString("LBL_IMPORTANT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Click OK to close Excel now, or Cancel to leave it open.
        '''</summary>
        Friend ReadOnly Property LBL_killMessage() As String
            Get
                Return ResourceManager.GetString("LBL_killMessage", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property loadingGIF() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("loadingGIF", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property Logo() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Logo", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property logo_xl_ConvertImage() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("logo_xl_ConvertImage", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to  (Icon).
        '''</summary>
        Friend ReadOnly Property logo_xl_inverse_ConvertImage() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("logo_xl_inverse_ConvertImage", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property LogoIA() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("LogoIA", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property LogoIA_negative() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("LogoIA_negative", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property mail_attachment_2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("mail_attachment_2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property marketcap_horizontal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("marketcap_horizontal", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property marketcap_vertical() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("marketcap_vertical", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.String.
        '''</summary>
        Friend ReadOnly Property ModelLibrary() As String
            Get
                Return ResourceManager.GetString("ModelLibrary", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property NEW_ICONE_32_E() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("NEW_ICONE_32_E", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property NEW_ICONE_32_I() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NEW_ICONE_32_I", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property newMail() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("newMail", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property notification_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("notification_icon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property notificationPackageIcon_64x64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("notificationPackageIcon_64x64", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property OpenReferenceCell() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("OpenReferenceCell", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property quotes_basic_adjusted_data_horizontal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("quotes_basic_adjusted_data_horizontal", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property quotes_basic_adjusted_data_vertical() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("quotes_basic_adjusted_data_vertical", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property quotes_basic_non_adjusted_horizontal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("quotes_basic_non_adjusted_horizontal", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property quotes_basic_non_adjusted_vertical() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("quotes_basic_non_adjusted_vertical", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property quotes_full_adjusted_horizontal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("quotes_full_adjusted_horizontal", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property quotes_full_adjusted_vertical() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("quotes_full_adjusted_vertical", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property Red_Logo() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Red_Logo", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SetReferenceCell() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SetReferenceCell", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property targetPrice_basic_adjusted_vertical() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("targetPrice_basic_adjusted_vertical", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property targetPrice_full_adjusted_vertical() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("targetPrice_full_adjusted_vertical", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property toast_Icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("toast_Icon", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property toast_Icon64x64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("toast_Icon64x64", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TS() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TS", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TS_Horizontal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TS_Horizontal", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TS_Vertical_2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TS_Vertical_2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property warning() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("warning", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Warning_Message() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Warning_Message", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property xcompanies_multi_company_table_recommended() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("xcompanies_multi_company_table_recommended", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property xcompanies_multi_company_table_transposed() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("xcompanies_multi_company_table_transposed", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
