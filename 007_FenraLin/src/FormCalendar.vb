''' <summary>
''' Date picker opened by the date boxes of FormTS and FormDataParameter: Control(box) shows it under
''' the box with the box's date, and the chosen date is written back into the box as a short date.
''' </summary>
Public Class FormCalendar
    Public myJob As ClsJob

    Private TargetControl As System.Windows.Forms.Control
    Private Opening As Boolean

    ''' <summary>
    ''' Shows the calendar for the box (a TextBox or a Label) and waits until a date is chosen or
    ''' the calendar is closed.
    ''' </summary>
    Public Sub Control(ByVal target As System.Windows.Forms.Control)
        ' The box's GotFocus opens the calendar, so a call while it is open or closing is ignored.
        If Opening OrElse IsNothing(target) Then Exit Sub
        TargetControl = target

        If IsDate(target.Text) Then
            MonthCalendar1.SetDate(CDate(target.Text))
        Else
            MonthCalendar1.SetDate(Today)
        End If

        If IsNothing(target.FindForm()) Then
            ModSettings.OnOpenWindows(Me, myJob, False)
        Else
            StartPosition = FormStartPosition.Manual
            Location = target.PointToScreen(New Point(0, target.Height))
        End If
        TopMost = True
        Opening = True
        Try
            ShowDialog()
        Finally
            Opening = False
        End Try

        ' When the box had the focus, the focus goes to the form's OK button (or else the next
        ' control), so that the box is not focused again and the calendar does not open once more.
        Dim ownerForm As Form = target.FindForm()
        If Not IsNothing(ownerForm) AndAlso ownerForm.ActiveControl Is target Then
            If TypeOf ownerForm.AcceptButton Is System.Windows.Forms.Control Then
                DirectCast(ownerForm.AcceptButton, System.Windows.Forms.Control).Select()
            End If
            If ownerForm.ActiveControl Is target Then
                ownerForm.SelectNextControl(target, True, True, True, True)
            End If
        End If
    End Sub

    Private Sub MonthCalendar1_DateSelected(sender As Object, e As DateRangeEventArgs) Handles MonthCalendar1.DateSelected
        CmdOk_Click(sender, e)
    End Sub

    Private Sub CmdOk_Click(sender As Object, e As EventArgs) Handles CmdOk.Click
        TargetControl.Text = FormatDateTime(MonthCalendar1.SelectionStart, DateFormat.ShortDate)
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub CmdCancel_Click(sender As Object, e As EventArgs) Handles CmdCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub
End Class
