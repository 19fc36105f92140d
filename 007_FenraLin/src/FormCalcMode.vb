' Dialog that records a calculation-mode choice: OK turns automatic calculation on in the user
' profile, Cancel turns it off, and the checkbox stores whether the dialog is shown again.
Imports Lantetix.Excel.Common.Business
Public Class FormCalcMode
    Private Sub CHKRemChoice_CheckedChanged(sender As Object, e As EventArgs) Handles CHKRemChoice.CheckedChanged
        ' Checked stores NO and unchecked stores YES, written on every toggle rather than on
        ' close.
        If CHKRemChoice.Checked Then
            RegEfFull.SetSettingValue("EfShowCalcMode", "NO")
        Else
            RegEfFull.SetSettingValue("EfShowCalcMode", "YES")
        End If
    End Sub

    Private Sub CMDOk_Click(sender As Object, e As EventArgs) Handles CMDOk.Click
        ' The profile flag is set before DialogResult, which closes the dialog.
        UserProfile.CalcModeAuto = True
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub CmdCancel_Click(sender As Object, e As EventArgs) Handles CmdCancel.Click
        UserProfile.CalcModeAuto = False
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub FormCalcMode_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    End Sub
End Class
