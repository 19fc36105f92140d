' Starts a pool of STA worker threads that share one ClsBlockingQueue, BatchJobQueue.
' CreateWorkers must run before NewXmlFileLong, which posts a placeholder object to the queue.
' DeleteWorkers calls Quit on the queue and drops it, so a later CreateWorkers can build a new
' pool.
Imports System.Threading

Friend Module ModThreadQueue

    Public BatchJobQueue As ClsBlockingQueue

    Public Sub CreateWorkers()
        ' Single-threaded profiles get no queue and no workers.
        If (ModInit.UserProfile.MultiThread = False) Then
            Exit Sub
        End If

        ' A second call while the queue exists returns here, so no second set of threads is
        ' started.
        If (Not IsNothing(BatchJobQueue)) Then
            Exit Sub
        End If

        BatchJobQueue = New ClsBlockingQueue(ModInit.UserProfile.MaxWorkThread)
        Dim i As Integer
        For i = 0 To ModInit.UserProfile.MaxWorkThread - 1
            Dim myWorker_QR_TS_GN_Thread As Thread
            myWorker_QR_TS_GN_Thread = New System.Threading.Thread(AddressOf NewJobWorker)
            ' The apartment state must be set before Start, so it comes first.
            myWorker_QR_TS_GN_Thread.SetApartmentState(ApartmentState.STA)
            myWorker_QR_TS_GN_Thread.Start(i)
        Next

    End Sub

    Public Sub DeleteWorkers()
        If (Not IsNothing(BatchJobQueue)) Then
            BatchJobQueue.Quit()
            BatchJobQueue = Nothing
        End If
    End Sub

    Public Sub NewJobWorker(i As Integer)
        Dim myWorker_QR_TS_GN As ClsThreadCore_QR_TS_GN
        myWorker_QR_TS_GN = New ClsThreadCore_QR_TS_GN
        Program.SetThreadName("Worker_QR_TS_GN_" & i & " " & i.ToString)
        myWorker_QR_TS_GN.LongWorkerMain()
    End Sub

    Public Sub NewXmlFileLong()
        ' BatchJobQueue is Nothing unless CreateWorkers has built it and DeleteWorkers has not
        ' cleared it since.
        BatchJobQueue.Enqueue(New Object)
    End Sub

End Module
