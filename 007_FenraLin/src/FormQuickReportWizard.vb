Imports Lantetix.Excel.Common
Imports Lantetix.Excel.Common.Business
Imports System.IO.File
Imports System.Threading
Imports Newtonsoft.Json.Linq
Imports System.Net.Http

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FormQuickReportWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Container for non-visual designer components. Disposing it disposes every component that was
    ''' added to it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmbFormat As System.Windows.Forms.ComboBox
    Friend WithEvents btnBackToStepTwo As System.Windows.Forms.Button
    Friend WithEvents GenerateQR As System.Windows.Forms.Button
    Friend WithEvents ButtonUpItems As System.Windows.Forms.Button
    Friend WithEvents ButtonDownItems As System.Windows.Forms.Button
    Friend WithEvents ButtonUpUnivers As System.Windows.Forms.Button
    Friend WithEvents ButtonDownUnivers As System.Windows.Forms.Button
    Friend WithEvents PictBS As System.Windows.Forms.PictureBox
    Friend WithEvents ChkSandP As System.Windows.Forms.CheckBox

    ' Used to pass the period selection to the form.
    Public MyPeriod As FormYearAndPeriod.PERIOD_STRUCT

    ''' <summary>
    ''' Public fields, so code outside this form can read or replace them at any time. They are
    ''' Nothing until something assigns them.
    ''' </summary>
    Public myJob As ClsJob
    Public myQrOption As ClsQrOption

    ''' <summary>
    ''' A Microsoft.VisualBasic.Collection, so positional indexes start at 1, not 0. It stays
    ''' Nothing until assigned, and reading it before then throws.
    ''' </summary>
    Public TempFields As Collection

    ' Used to handle the Alias lookup used for 3 char names on formatted sheets for Standardised Data
    Const AliasXML As String = "EfAlias.xml"

    ' Used to handle the weightings of fields.
    Const PoidsXML As String = "EfPoids.xml"

    ''' <summary>
    ''' A class-level Const with no modifier is Private, so these strings are visible only inside
    ''' this form.
    ''' </summary>
    Const ProfileLabel As String = "Profile : company description,ID and sector codes"
    Const HeaderLabel As String = "Labels : currency,year end and report type"
    Const AnalyticsLabel As String = "Market Multiples, Analytics and Ratios"
    Const StandardisedLabel As String = "Fundamentals Standardised"

    ' Serie type Index component
    Const SerieType_IndexComponent As Integer = 11

    Const PADDING_SIZE As Integer = 32

    ''' <summary>
    ''' Nothing until created. With the default comparer, key lookups are case-sensitive and
    ''' ordinal, and Add with a key that already exists throws.
    ''' </summary>
    Dim currencies As Dictionary(Of String, CurrencyItem)

    ''' <summary>
    ''' Same rules as TempFields: a 1-based VB Collection that is Nothing until created.
    ''' </summary>
    Dim CompanyItems As Collection

    ' Is there any selected item in treeview
    Dim CheckTreeview As Boolean
    ''' <summary>
    ''' A class-level Dim is Private. Until assigned, this String is Nothing, which is not the same
    ''' as an empty string.
    ''' </summary>
    Dim EfPermission As String
    Private myCateg As String

    ''' <summary>
    ''' Holds the enum member whose underlying value is 0 until something assigns it, since an enum
    ''' field never starts as Nothing.
    ''' </summary>
    Private _wizardStep As ModEnumHelper.WizardStep
    ''' <summary>
    ''' Nothing until created. With the default comparer, keys are matched case-sensitively, and
    ''' looking up a key that isn't present through the indexer throws KeyNotFoundException.
    ''' </summary>
    Private mapNextControl As Dictionary(Of String, Control)

    ''' <summary>
    ''' A plain Thread rather than the UI thread, so anything it does to these controls has to be
    ''' marshalled back through Invoke or BeginInvoke. Windows Forms controls may only be touched
    ''' from the thread that created them.
    ''' </summary>
    Private myKeywordSearchThread As System.Threading.Thread

End Class
