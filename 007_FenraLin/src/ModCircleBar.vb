Imports log4net

''' <summary>
''' Shows and hides the busy form (FormProgressBarCircle) while jobs run. Jobs call these from their
''' own threads, so both requests are posted to the main form's thread, in the order they are made.
''' </summary>
Public Module ModCircleBar
    Private ReadOnly Log As ILog = LogManager.GetLogger("ModCircleBar")

    ''' <summary>
    ''' Shows the busy form for myJob (Nothing for work that has no job). FormMain.ActivateOpenForm
    ''' opens it, unless the profile hides the progress bar.
    ''' </summary>
    Public Sub StartProgressBar(myJob As ClsJob)
        If IsNothing(myMainForm) Then Exit Sub
        myMainForm.InvoqueActivateOrOpenForm("FormProgressBarCircle", myJob, False)
    End Sub

    ''' <summary>
    ''' Hides the busy form. With a job it is hidden only while it shows that job (or no job).
    ''' </summary>
    Public Sub StopProgressBar(myJob As ClsJob)
        If IsNothing(myMainForm) Then Exit Sub
        Try
            myMainForm.BeginInvoke(New Action(Of ClsJob)(AddressOf HideProgressBar), myJob)
        Catch ex As Exception
            ' No window handle yet (start-up) or already gone (closing): nothing is shown.
            Log.Debug("StopProgressBar", ex)
        End Try
    End Sub

    Private Sub HideProgressBar(myJob As ClsJob)
        If Not IsNothing(myJob) AndAlso Not IsNothing(myFormProgressBarCircle.myJob) AndAlso
           Not myFormProgressBarCircle.myJob Is myJob Then
            Exit Sub
        End If
        myFormProgressBarCircle.ChangeRequestClose(True)
    End Sub

End Module
