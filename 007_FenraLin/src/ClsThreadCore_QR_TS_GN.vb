' Runs queued report jobs on a worker loop, dispatches each job to its QR, TS or GN handler and
' turns failures into cancel output. LongWorkerMain polls every 10 ms and calls
' QueueXmlLongJobWorker, which drains JobsQueue one job at a time while keeping the shared
' ActiveJob counter in step. After each job the workbook's pending count is decremented, and when
' that returns a date the progress bar is updated and Excel is triggered.
Imports log4net
Imports Lantetix.Excel.Common

Public Class ClsThreadCore_QR_TS_GN

    Private Shared ReadOnly Log As ILog = _
		LogManager.GetLogger("ClsThreadCore_QR_TS_GN")

    Dim myQR As ClsQuickReport
	Dim MyGN As ClsGenerateEfCode
	Dim StartRequest As Date

	Dim TimeElapsed As Long

	Public Sub New()

	End Sub

	Public Sub LongWorkerMain()
		Do
			Sleep(10)
			If IsNothing(BatchJobQueue) = False Then
				' The check itself removes one item from BatchJobQueue; the loop ends once Dequeue
				' returns Nothing.
				If IsNothing(BatchJobQueue.Dequeue) = True Then
					Exit Do
				End If
			End If
			Call QueueXmlLongJobWorker()
		Loop
	End Sub


	Public Sub QueueXmlLongJobWorker()

		Dim MyJob As ClsJob

		Do
			Dim ReturnWB As Date
			Try
				' Incremented on every pass and decremented in Finally, which also runs on Exit
				' Sub and Continue Do, so the counter always returns to its prior value.
				ActiveJob += 1
				If JobsQueue.Count = 0 Then
					Exit Sub
				End If
				MyJob = CType(JobsQueue.Dequeue, ClsJob)
				Call StartProgressBar(MyJob)

				If MyJob.Canceled = True Then
					MyJob.OutputCancel(0, True)
					' Continue Do also skips the workbook decrement below.
					Continue Do
				End If

				Call HWND_Add(MyJob.hWnd)

				UserProfile.CheckConnection()

				StartRequest = DateTime.Now

				Select Case MyJob.Mode
					Case "QR"
						MyJob.MainQRThread()
					Case "TS"
						MyJob.MainTSThread()
					Case "GN"
						MyJob.MainGNThread(MyGN)
					Case Else
						Throw New ClsSydatixException(ClsSydatixException.ErrId.JobUnkownRequest)
				End Select

				TimeElapsed = DateDiff(DateInterval.Second, StartRequest, DateTime.Now)


			Catch myEx As ClsSydatixException
				Log.Error("QueueXmlLongJobWorker", myEx)
				' A connection status of -2 clears the remaining queued jobs so they are not
				' attempted.
				If myEx.getConnectionStatus() = -2 Then

					If Not JobsQueue.Count < 1 Then
						JobsQueue.Clear()
					End If

				End If

				If MyJob.IsNotNothing AndAlso MyJob.Outputfile = "" Then EfInternalError(3221, "Writing Outfile, second chance", False)

				If Not myEx.DisplayError Then
					myEx = New ClsSydatixException(ClsSydatixException.ErrId.DefaultValue)
				End If
				MyJob.OutputCancel(myEx.Message, True)
			Catch ex As Exception
				EfInternalError(987456, ex.Message & vbCrLf & ex.StackTrace, False)
				MyJob.OutputCancel(ex.Message, True)
			Finally
				ActiveJob -= 1
			End Try


			ReturnWB = WB_Decrement(MyJob.WorkBookID)
			If ReturnWB <> Nothing Then
				Call ProgressBarWB(False, ReturnWB, MyJob)
				Call TriggerExcel(MyJob, MyJob.File)
			End If

		Loop

	End Sub


End Class
