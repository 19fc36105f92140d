''' <summary>
''' Dialog shown when a list with the name in myPG already exists. The caller sets myPG and
''' fromPortfolioForm before showing it, then reads DialogResult and, for portfolio use,
''' isPortfolioReplace or isPortfolioMerge.
''' </summary>
Public Class FormReplacePG
    Public myPG As String
    Public fromPortfolioForm As Boolean
    Public isPortfolioMerge As Boolean
    Public isPortfolioReplace As Boolean

    Private Sub btnReplace_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReplace.Click

        If fromPortfolioForm Then
            isPortfolioReplace = True
            isPortfolioMerge = False
        Else
            ' Outside the portfolio form, Replace deletes the existing peer group at once, before
            ' the dialog closes.
            DeletePeerGroup(myPG)
        End If

        ' vbOK has the same value as DialogResult.OK, so the caller sees OK.
        Me.DialogResult = vbOK

    End Sub

    Private Sub btnMerge_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMerge.Click

        If fromPortfolioForm Then
            isPortfolioMerge = True
            isPortfolioReplace = False
        End If

        Me.DialogResult = vbOK

    End Sub

    Private Sub FormReplacePG_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

        ' Set on each activation, so the label shows whatever myPG holds at that time.
        myLabel.Text = "The list """ & myPG & """ already exists !"

    End Sub

    Private Sub FormReplacePG_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub CmdCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
End Class
