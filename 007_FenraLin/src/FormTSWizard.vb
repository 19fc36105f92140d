' Holds the shared state of a partial wizard form: the job and time-series objects it works on,
' lookup collections, search state, layout padding constants, and caches of list items and preview
' images.
Imports log4net
Imports Lantetix.Excel.Common
Imports Lantetix.Excel.Common.Business
Imports FenraLin.ModExcel
Imports FenraLin.ModEnumHelper
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports Lantetix.Excel.Common.Language

Partial Public Class FormTSWizard
    Private CompanyItems As Collection

    Public myJob As ClsJob
    Public myTs As ClsTimeSeries
    Public myTsOption As ClsTSOPtion

    Private currencies As Dictionary(Of String, CurrencyItem)

    Private myAllItems As Collection
    Private textSearch As String

    Private Const PADDING_TITLE As Integer = 3
    Private Const PADDING_GROUP As Integer = 13
    Private Const PADDING_SIZE As Integer = 32

    Dim _wizardStep As WizardStep

    Dim SearchLantetixCompleted As Boolean

    ''' <summary>
    ''' Each string key maps to a list of list view items, so one key can hold several rows at once.
    ''' </summary>
    Dim mapCategoryItems As Dictionary(Of String, List(Of ListViewItem))

    Dim mapPreview As Dictionary(Of String, Bitmap)

End Class
