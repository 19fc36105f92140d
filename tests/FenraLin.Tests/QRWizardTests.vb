Imports FenraLin
Imports System.Reflection
Imports Lantetix.Excel.Common.Business

''' <summary>
''' The Quick Report wizard (NEW_QR, EDIT_QR) and its period dialog. Under Mono the wizard's Load
''' stops at FillCurrencyComboBox and its Generate at setGeneralOptions: both read CurrencyItem,
''' whose BitmapImage field is WPF. The tests take the wizard's own steps up to there, then the
''' Quick Report it builds behind that step; FillCollection and EndofQR (ModMain) are not reached.
''' The forms' tests share one collection: Mono's drawing libraries take one thread at a time.
''' </summary>
<Collection("WinForms")>
Public Class QRWizardTests

    ''' <summary>Calls a private method, or reads a private property or field, of a form.</summary>
    Private Shared Function Member(o As Object, name As String, ParamArray args() As Object) As Object
        Const flags = BindingFlags.NonPublic Or BindingFlags.Instance
        Dim m = o.GetType().GetMethod(name, flags)
        If m IsNot Nothing Then Return m.Invoke(o, args)
        Dim p = o.GetType().GetProperty(name, flags)
        If p IsNot Nothing Then Return p.GetValue(o)
        Return o.GetType().GetField(name, flags).GetValue(o)
    End Function

    ''' <summary>Raises a button's Click as a user's click does, through the form's Handles.</summary>
    Private Shared Sub Click(button As Object)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(button, {EventArgs.Empty})
    End Sub

    ''' <summary>The wizard as HandleCommand opens it for a NEW_QR command.</summary>
    Private Shared Function NewQrWizard() As FormQuickReportWizard
        Dim job As New ClsJob(0, "CD") With {.Command = "NEW_QR", .newReport = True, .OnEdit = False,
            .File = "Book1.xlsx", .Sheet = "Sheet1", .Cell = "B2", .hWnd = "1"}
        Return New FormQuickReportWizard(job, Nothing)
    End Function

    Private Shared Function Company(code As String, name As String) As ClsCompany
        Return New ClsCompany With {.Code = code, .Name = name, .Country = "FRA"}
    End Function

    <Fact>
    Public Sub GenerateBuildsTheQuickReportOfAQuickReportJob()
        RulesTests.LoadDictionary()
        Using wizard = NewQrWizard()
            Dim job = wizard.myJob
            ' Step one: two companies picked from the search results.
            Member(wizard, "AddSelectedCompany", Company("C1001EF", "Aurore"))
            Member(wizard, "AddSelectedCompany", Company("C1002EF", "Borealis"))
            ' Step two: the fields and periods of a saved template, an annual field for 2021 to 2023
            ' and a current one (the field list's AddFromFieldList names a WPF type).
            Dim templates = Path.Combine(Path.GetTempPath(), "FenraLin.QrTemplates")
            Directory.CreateDirectory(templates)
            AppFolder.setFolder(AppFolder.folderTags.Templates, templates)
            AppFolder.setFolder(AppFolder.folderTags.QRTemplate, templates)
            File.WriteAllText(Path.Combine(templates, "Dividends.template"), "10021_ANNUAL - From 2021 to 2023_2021|2022|2023|;12001_Current_Current;")
            Member(wizard, "FillComboCustomTemplate")
            wizard.cmbMyTemplate.SelectedItem = "Dividends"
            Assert.Equal({"ANNUAL - From 2021 to 2023", "Current"},
                         wizard.ItemsSelection.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text).ToArray())

            ' Generate, up to setGeneralOptions: the job's codes and one field entry per period.
            Member(wizard, "setUniverse")
            Member(wizard, "fillItemsinList")
            Assert.Equal({"C1001EF", "C1002EF"}, job.EfCodeList.Cast(Of String).ToArray())

            ' Behind it, in the first format (fields across, companies down), the Quick Report's
            ' columns and rows are those MainQRThread takes from a QUICKREPORT job's FIELDS and ROWS.
            Dim fromExcel As New ClsJob(0, "QR")
            For Each f In {("10021", "2021"), ("10021", "2022"), ("10021", "2023"), ("12001", "Current")}
                fromExcel.ColumnsList.Add(New ModMain.QR_STRUCT With {.FieldID = f.Item1, .PeriodCode = f.Item2})
            Next
            For Each code In {"C1001EF", "C1002EF"}
                fromExcel.RowsList.Add(New ModMain.QR_STRUCT With {.EfCode = code})
            Next
            wizard.myQrOption.QrFormatReport = ModMain.QR_FORMAT.QR_B_Column
            Dim qr As New ClsQuickReport With {.QrOptions = wizard.myQrOption}
            qr.FillQrLists(job.EfCodeList, wizard.TempFields)
            Dim fieldsOf = Function(c As Collection) c.Cast(Of ModMain.QR_STRUCT).Select(Function(s) s.FieldID & "/" & s.PeriodCode & "/" & s.EfCode).ToArray()
            Assert.Equal(fieldsOf(fromExcel.ColumnsList), fieldsOf(qr.QrColumnsList))
            Assert.Equal(fieldsOf(fromExcel.RowsList), fieldsOf(qr.QrRowsList))
        End Using
    End Sub

    ''' <summary>Next needs a company on step one and a field on step two; each check keeps its step.</summary>
    <Fact>
    Public Sub StepsNeedACompanyThenAField()
        Using wizard = NewQrWizard()
            ' Load stops at FillCurrencyComboBox (WPF); the wizard then opens on step one.
            Dim loadStop As Threading.ThreadExceptionEventHandler = Sub(sender, e) Assert.IsType(Of TypeLoadException)(e.Exception)
            AddHandler Application.ThreadException, loadStop
            wizard.Show()
            RemoveHandler Application.ThreadException, loadStop
            Member(wizard, "GotoStepOne")
            Click(Member(wizard, "btnGoToStepTwo"))
            Assert.True(Member(wizard, "lblWarningNoComp").Visible)
            Assert.Equal(ModEnumHelper.WizardStep.One, Member(wizard, "_wizardStep"))
            Assert.False(wizard.FlpItemGroup.Visible)

            Member(wizard, "AddSelectedCompany", Company("C1001EF", "Aurore"))
            Click(Member(wizard, "btnGoToStepTwo"))
            Assert.Equal(ModEnumHelper.WizardStep.Two, Member(wizard, "_wizardStep"))
            Assert.True(wizard.FlpItemGroup.Visible)

            Click(wizard.btnGoToStepThree)
            Assert.True(wizard.lblWarningNoItems.Visible)
            Assert.Equal(ModEnumHelper.WizardStep.Two, Member(wizard, "_wizardStep"))
        End Using
    End Sub

    ''' <summary>Choosing an end year or an end period selects the From-To choice that OK reads.</summary>
    <Fact>
    Public Sub PeriodDialogEndChoicesSelectTheirRange()
        Using dialog As New FormYearAndPeriod With {.IsInterimSupported = True}
            dialog.Show()
            dialog.RBA2.Checked = True
            dialog.CMBAEndYear.Focus()
            Application.DoEvents()
            Assert.True(dialog.RBA1.Checked)

            dialog.cmbSelectType.SelectedItem = "Interim"
            Assert.True(dialog.RBI2.Checked)
            dialog.cBEndPeriod.Focus()
            Application.DoEvents()
            Assert.True(dialog.RBI1.Checked)
        End Using
    End Sub

End Class
