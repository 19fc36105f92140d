' Runs background work on dedicated threads: two polling loops drain the job queue and the file
' queue, a single-threaded-apartment thread manages WPF windows, and a directory watcher starts on
' the results folder. StartBackGroundTasks creates both queues, so it must run before anything
' counts or dequeues them. Every loop shares the EndBackBroungTasks flag for shutdown. The two
' queue loops stamp a watchdog time after each pass, which RefreshConnectionStatus checks against
' a 10 second limit.
Imports log4net
Imports Lantetix.Excel.Common
Imports Lantetix.Excel.Common.Business
Imports System.Threading
Imports System.IO

Module ModBackGroundTasks
    Private ReadOnly Log As ILog = LogManager.GetLogger("BackGroundTasks")
    ''' <summary>
    ''' Checked only at the top of each loop pass, so a loop finishes its current item and its pause
    ''' before it exits.
    ''' </summary>
    Public EndBackBroungTasks As Boolean
    ''' <summary>
    ''' The 1900 start value makes a watchdog read as stale until its loop has completed one pass.
    ''' </summary>
    Public WD_EmptyJobsQueue As DateTime = #1/1/1900#
    Public WD_EmptyXmlQueue As DateTime = #1/1/1900#
    Public WD_RefreshConnectionStatus As DateTime = #1/1/1900#
    Public WD_ClsWpfThread As DateTime = #1/1/1900#
    ''' <summary>
    ''' Both queues stay Nothing until StartBackGroundTasks runs, so a Count or Dequeue call made
    ''' before then raises a null reference error.
    ''' </summary>
    Public XmlFilesQueue As ClsBlockingQueue
    Public JobsQueue As ClsBlockingQueue
    Public Sub StartBackGroundTasks()
        ' Cleared first so that threads started after an earlier StopBackGroundTasks do not exit
        ' on their first check.
        EndBackBroungTasks = False
        XmlFilesQueue = New ClsBlockingQueue(10)
        JobsQueue = New ClsBlockingQueue(10)
        Dim Thread As New Thread(AddressOf EmptyJobsQueue) With {.Name = "EmptyJobsQueue"}
        Thread.Start()
        Dim Thread2 As New Thread(AddressOf EmptyXmlQueue) With {.Name = "EmptyXmlQueue"}
        Thread2.Start()
        Dim Thread3 As New Thread(AddressOf ClsWpfThread.ManageWPF) With {.Name = "Manage WPF Windows"}
        ' WPF windows need a single-threaded apartment, and the apartment state has to be set
        ' before Start.
        Thread3.SetApartmentState(ApartmentState.STA)
        Thread3.Start()
        ClsDirWatch.StartWatch(AppFolder.getFolder(AppFolder.folderTags.folderResultsDir))
    End Sub

    ''' <summary>
    ''' métodos Show() bloqueantes, creados desde los threads EmptyJobsQueue() y EmptyXmlQueue().
    ''' InvoqueIfMessageBox() soluciona el problema anterior, controlar antes de nuevas llamadas!
    ''' </summary>
    Public Function TestShowDialogOk() As Boolean
        ' Depends on the thread names given in StartBackGroundTasks; renaming those threads
        ' disables this check.
        Dim CurrentThread = Thread.CurrentThread.Name
        If CurrentThread = "EmptyJobsQueue" Or CurrentThread = "EmptyXmlQueue" Then
            ' On a queue thread the message goes through FormMain.InvoqueIfMessageBox, and False
            ' tells the caller to skip its own dialog.
            FormMain.InvoqueIfMessageBox("Invalid ShowDialog()", System.Windows.MessageBoxButton.OK, "https://helpcenter.example/excel-add-in/latest/", Nothing, False)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Only raises the flag and does not wait, so loops may still be running when this returns.
    ''' </summary>
    Public Sub StopBackGroundTasks()
        EndBackBroungTasks = True
    End Sub

    Public Sub RefreshConnectionStatus()
        ' On each pass, a watchdog older than 10 seconds sends one log line. For example, a stamp
        ' 25 seconds old sends "EmptyJobsQueue_WD :25 seconds".
        Do Until EndBackBroungTasks = True
            If DateDiff(DateInterval.Second, WD_EmptyJobsQueue, Now) > 10 Then
                SendLogToServer("EXCEL_BackGroundTasks", "EmptyJobsQueue_WD :" & DateDiff(DateInterval.Second, WD_EmptyJobsQueue, Now) & " seconds", "")
            End If
            If DateDiff(DateInterval.Second, WD_EmptyXmlQueue, Now) > 10 Then
                SendLogToServer("EXCEL_BackGroundTasks", "EmptyXmlQueue_WD :" & DateDiff(DateInterval.Second, WD_EmptyXmlQueue, Now) & " seconds", "")
            End If
            If DateDiff(DateInterval.Second, WD_ClsWpfThread, Now) > 10 Then
                SendLogToServer("EXCEL_BackGroundTasks", "ClsWpfThread_WD :" & DateDiff(DateInterval.Second, WD_ClsWpfThread, Now) & " seconds", "")
            End If
        Loop
    End Sub

    Public Sub EmptyJobsQueue()
        Dim NumOfItems As Integer
        Do Until EndBackBroungTasks = True
            Try
                NumOfItems = JobsQueue.Count
                ' Count is only a trigger here; this loop takes nothing from JobsQueue itself.
                If NumOfItems >= 1 Then
                    CreateWorkers()
                    NewXmlFileLong()
                End If
            Catch ex As Exception
                Log.Error("OnTimedEventLong", ex)
            End Try
            ' Stamped after the Try block so a pass that threw still counts as alive; only a call
            ' that hangs stops the stamps.
            WD_EmptyJobsQueue = Now
            Call Sleep(200)
        Loop
    End Sub

    Private Sub EmptyXmlQueue()
        Dim NumOfItems As Integer
        Dim FileName As String
        Dim myJOB As ClsJob
        Do Until EndBackBroungTasks = True
            Try
                NumOfItems = XmlFilesQueue.Count
                If NumOfItems >= 1 Then
                    If XmlFilesQueue.Count = 0 Then Exit Do
                    FileName = XmlFilesQueue.Dequeue()
                    ' The extension is compared upper-cased, so .json and .Json go to ParseJson,
                    ' and every other extension, including none, goes to XML conversion.
                    If UCase(Path.GetExtension(FileName)).Equals(".JSON") Then
                        Call ClsXml.ParseJson(FileName, False)
                    Else
                        myJOB = ClsXml.ConvertXmlToJOB(FileName, False)
                    End If
                    ' Skipped when parsing throws, so a failed file has already been dequeued and
                    ' is neither archived nor retried.
                    Call RefreshNotifyIconStatus()
                    Call DeleteAndArchiveIndirFile(FileName)
                Else
                    CheckIEActivity()
                End If
            Catch ex As Exception
                Log.Error("EmptyXmlQueue", ex)
            End Try
            WD_EmptyXmlQueue = Now
            Call Sleep(200)
        Loop
    End Sub

    ''' <summary>
    ''' Returns "0" when ActiveJob plus both queue counts is zero; with ActiveJob 1 and 3 queued
    ''' items it returns "1 active(s), 3 pending".
    ''' </summary>
    Public Function GetNumOfPendingQueries() As String
        Dim NumOfItems As Integer = XmlFilesQueue.Count + JobsQueue.Count
        If ActiveJob + NumOfItems = 0 Then Return "0"
        Return ActiveJob & " active(s), " & NumOfItems & " pending"
    End Function

End Module
