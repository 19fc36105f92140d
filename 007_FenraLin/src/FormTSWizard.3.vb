Imports System.ComponentModel
Imports Lantetix.Excel.Common.Business

Partial Public Class FormTSWizard
    Inherits System.Windows.Forms.Form

    Private Enum DateEnd
        <Description("Today")>
        Today
        <Description("Yesterday")>
        Yesterday
        <Description("Current Year Start")>
        CurrentYear
        <Description("Current Month Start")>
        CurrentMonth
        <Description("Current Week Start")>
        CurrentWeek
        <Description("Manual Date")>
        ManualDate
    End Enum

    ''' <summary>
    ''' When the user leaves the box without picking an item, the typed text is upper-cased and
    ''' matched first as a currency code, then as a currency name. Anything that matches neither
    ''' falls back to the "LOCAL" entry, so the box is never left without a selection.
    ''' </summary>
    Private Sub cmbCurrency_Leave(sender As Object, e As EventArgs) Handles cmbCurrency.Leave
        If cmbCurrency.SelectedItem Is Nothing Then
            Dim CurrencyInfo As CurrencyItem = CurrencyItem.getCurrencyItemBycode(UCase(cmbCurrency.Text))
            If CurrencyInfo Is Nothing Then
                'check if currency name is written
                CurrencyInfo = CurrencyItem.getCurrencyItemByName(UCase(cmbCurrency.Text))
            End If
            If CurrencyInfo Is Nothing Then
                cmbCurrency.SelectedItem = CurrencyItem.getCurrencyItemBycode("LOCAL")
            Else
                cmbCurrency.SelectedItem = CurrencyInfo
            End If
        End If
    End Sub

    Private Sub cmbOutputLocation_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbOutputLocation.SelectedIndexChanged
        ' The warning label is shown only while the active worksheet is the chosen output.
        If cmbOutputLocation.SelectedItem.Value = OutputLocation.ActiveWorkSheet Then
            lblWarningActiveSheet.Visible = True
        Else
            lblWarningActiveSheet.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The up and down buttons share one routine for the universe list, and the Boolean picks the
    ''' direction.
    ''' </summary>
    Private Sub ButtonUpUnivers_Click(sender As System.Object, e As System.EventArgs) Handles ButtonUpUnivers.Click
        SortUpDown_listView(True, UniverseSelection)
    End Sub

    Private Sub ButtonDownUnivers_Click(sender As System.Object, e As System.EventArgs) Handles ButtonDownUnivers.Click
        SortUpDown_listView(False, UniverseSelection)
    End Sub
End Class
