' Lets the user choose which fiscal years of estimates, from FY-1 to FY3, to include, counted from
' the current fiscal year that UserProfile reports. Load restores the choices saved in the parent
' wizard's MyPeriod and labels each check box with its computed year. OK writes every box back to
' MyPeriod. The two NbYears functions then read those saved flags, not the boxes, so they reflect
' only confirmed choices. The year numbers exist only after Load has run.
Option Explicit On

Public Class FormEstimates

    Public DateFY01 As Integer
    Public DateFY0 As Integer
    Public DateFY1 As Integer
    Public DateFY2 As Integer
    Public DateFY3 As Integer
    Public myJob As ClsJob
    Public myParentQrForm As FormQuickReportWizard

    ''' <summary>
    ''' On load
    ''' </summary>
    Private Sub FormEstimates_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        OnOpenWindows(Me, myJob, True)

        ' With no saved estimates choice, FY0 to FY2 start ticked. Otherwise every saved flag,
        ' from FY-1 to FY3, is restored to its check box.
        If Not myParentQrForm.MyPeriod.InitEstimates Then
            Me.CHKFY0.Checked = True
            Me.CHKFY1.Checked = True
            Me.CHKFY2.Checked = True
        Else
            Me.CHKFY01.Checked = myParentQrForm.MyPeriod.FY01
            Me.CHKFY0.Checked = myParentQrForm.MyPeriod.FY0
            Me.CHKFY1.Checked = myParentQrForm.MyPeriod.FY1
            Me.CHKFY2.Checked = myParentQrForm.MyPeriod.FY2
            Me.CHKFY3.Checked = myParentQrForm.MyPeriod.FY3
        End If

        DateFY0 = UserProfile.GetFY0()
        ' The other years are offsets of FY0; for example, FY0 = 2024 gives 2023, 2025, 2026 and
        ' 2027 in the labels and in NbYearsEstimates.
        DateFY01 = DateFY0 - 1
        DateFY1 = DateFY0 + 1
        DateFY2 = DateFY0 + 2
        DateFY3 = DateFY0 + 3
        Me.CHKFY01.Text = "FY-1 - (" & DateFY01 & ") - Current Fiscal Year - 1"
        Me.CHKFY0.Text = "FY0 - (" & DateFY0 & ") - Current Fiscal Year"
        Me.CHKFY1.Text = "FY1 - (" & DateFY1 & ") - Current Fiscal Year + 1"
        Me.CHKFY2.Text = "FY2 - (" & DateFY2 & ") - Current Fiscal Year + 2"
        Me.CHKFY3.Text = "FY3 - (" & DateFY3 & ") - Current Fiscal Year + 3"
        Me.Activate()

    End Sub

    Private Sub cmdok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdok.Click

        ' Every flag is overwritten, so unticking a box clears a year saved earlier. Setting
        ' DialogResult closes the form when it is shown as a dialog.
        If Me.CHKFY01.Checked Then myParentQrForm.MyPeriod.FY01 = True Else myParentQrForm.MyPeriod.FY01 = False
        If Me.CHKFY0.Checked Then myParentQrForm.MyPeriod.FY0 = True Else myParentQrForm.MyPeriod.FY0 = False
        If Me.CHKFY1.Checked Then myParentQrForm.MyPeriod.FY1 = True Else myParentQrForm.MyPeriod.FY1 = False
        If Me.CHKFY2.Checked Then myParentQrForm.MyPeriod.FY2 = True Else myParentQrForm.MyPeriod.FY2 = False
        If Me.CHKFY3.Checked Then myParentQrForm.MyPeriod.FY3 = True Else myParentQrForm.MyPeriod.FY3 = False
        Me.DialogResult = System.Windows.Forms.DialogResult.OK


    End Sub

    ''' <summary>
    ''' Returns one two-line "Refresh Mode/Refresh Period" entry per set flag, always in FY-1 to FY3
    ''' order. The collection is empty when no year is set.
    ''' </summary>
    Public Function NbYearsEstimatesRefresh() As Collection
        Dim collection As Collection = New Collection()
        If myParentQrForm.MyPeriod.FY01 Then
            collection.Add("Refresh Mode:dynamic" & ControlChars.CrLf & "Refresh Period:FY-1")
        End If
        If myParentQrForm.MyPeriod.FY0 Then
            collection.Add("Refresh Mode:dynamic" & ControlChars.CrLf & "Refresh Period:FY0")
        End If
        If myParentQrForm.MyPeriod.FY1 Then
            collection.Add("Refresh Mode:dynamic" & ControlChars.CrLf & "Refresh Period:FY1")
        End If
        If myParentQrForm.MyPeriod.FY2 Then
            collection.Add("Refresh Mode:dynamic" & ControlChars.CrLf & "Refresh Period:FY2")
        End If
        If myParentQrForm.MyPeriod.FY3 Then
            collection.Add("Refresh Mode:dynamic" & ControlChars.CrLf & "Refresh Period:FY3")
        End If
        Return collection
    End Function

    ''' <summary>
    ''' Uses the same order as NbYearsEstimatesRefresh, so entries at the same position describe the
    ''' same year. The years come from the fields filled in Load.
    ''' </summary>
    Public Function NbYearsEstimates() As Collection
        Dim collection As Collection = New Collection()
        If myParentQrForm.MyPeriod.FY01 Then
            collection.Add(DateFY01)
        End If
        If myParentQrForm.MyPeriod.FY0 Then
            collection.Add(DateFY0)
        End If
        If myParentQrForm.MyPeriod.FY1 Then
            collection.Add(DateFY1)
        End If
        If myParentQrForm.MyPeriod.FY2 Then
            collection.Add(DateFY2)
        End If
        If myParentQrForm.MyPeriod.FY3 Then
            collection.Add(DateFY3)
        End If
        Return collection
    End Function

    Private Sub cmdcancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdcancel.Click
        ' Tests the saved flags, which Cancel leaves untouched. Only when no year at all is saved
        ' is the item keyed by txtkey removed from the parent's selection list.
        If Not myParentQrForm.MyPeriod.FY01 And Not myParentQrForm.MyPeriod.FY0 And Not myParentQrForm.MyPeriod.FY1 And Not myParentQrForm.MyPeriod.FY2 And Not myParentQrForm.MyPeriod.FY3 Then
            myParentQrForm.ItemsSelection.Items.RemoveByKey(txtkey.Text)
        End If
    End Sub

End Class
