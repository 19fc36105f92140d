''' <summary>
''' Small busy form shown while a job runs (see ModCircleBar). It is reused: StopProgressBar asks it
''' to close through ChangeRequestClose(True), and FormMain.ActivateOpenForm shows it again after
''' ChangeRequestClose(False) and Restart.
''' </summary>
Public Class FormProgressBarCircle
    Private Const NbSpokes As Integer = 12

    Public myJob As ClsJob

    Private RequestClose As Boolean
    Private StartTime As DateTime
    Private Position As Integer

    ''' <summary>
    ''' True makes the next tick hide the form and stop the animation; False, set when the next job
    ''' starts within that tick, keeps the form up, so back-to-back jobs do not make it flicker.
    ''' </summary>
    Public Sub ChangeRequestClose(value As Boolean)
        RequestClose = value
    End Sub

    ''' <summary>
    ''' Starts the animation and the elapsed time again, with the text of the current job.
    ''' </summary>
    Public Sub Restart()
        StartTime = Now
        Position = 0
        If IsNothing(myJob) Then
            LblAction.Text = "Processing..."
        Else
            LblAction.Text = "Processing " & If(String.IsNullOrEmpty(myJob.Command), myJob.Mode, myJob.Command) & "..."
        End If
        LblTime.Text = "0 s"
        TimerCircle.Start()
        Invalidate()
    End Sub

    ''' <summary>
    ''' The busy form never takes the focus from Excel or from a dialog.
    ''' </summary>
    Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
        Get
            Return True
        End Get
    End Property

    Private Sub TimerCircle_Tick(sender As Object, e As EventArgs) Handles TimerCircle.Tick
        If RequestClose Then
            TimerCircle.Stop()
            Hide()
            Exit Sub
        End If
        Position = (Position + 1) Mod NbSpokes
        LblTime.Text = CStr(DateDiff(DateInterval.Second, StartTime, Now)) & " s"
        Invalidate(New Rectangle(0, 0, ClientSize.Width, LblAction.Top))
    End Sub

    ''' <summary>
    ''' Draws the spokes of the circle; the one at Position is the brightest and the others fade.
    ''' </summary>
    Private Sub FormProgressBarCircle_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        Dim center As New PointF(ClientSize.Width / 2.0F, 38.0F)
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        For i As Integer = 0 To NbSpokes - 1
            Dim age As Integer = (Position - i + NbSpokes) Mod NbSpokes
            Dim alpha As Integer = 255 - age * (220 \ NbSpokes)
            Dim angle As Double = i * 2 * Math.PI / NbSpokes
            Using myPen As New Pen(Color.FromArgb(alpha, 121, 214, 242), 4.0F)
                myPen.StartCap = Drawing2D.LineCap.Round
                myPen.EndCap = Drawing2D.LineCap.Round
                e.Graphics.DrawLine(myPen,
                                    center.X + CSng(12 * Math.Cos(angle)), center.Y + CSng(12 * Math.Sin(angle)),
                                    center.X + CSng(24 * Math.Cos(angle)), center.Y + CSng(24 * Math.Sin(angle)))
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Cancel drops the queued files and jobs (FormMain.QueryFlush_Click) and hides the form.
    ''' </summary>
    Private Sub LinkCancel_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkCancel.LinkClicked
        myMainForm.QueryFlush_Click(sender, e)
        ChangeRequestClose(True)
    End Sub

    ''' <summary>
    ''' The form is reused, so a user close only hides it.
    ''' </summary>
    Private Sub FormProgressBarCircle_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            ChangeRequestClose(True)
        End If
    End Sub
End Class
