' Watches one directory for newly created XML and JSON files and hands their full paths to the
' shared XmlFilesQueue for later processing. StartWatch sets up the single shared
' FileSystemWatcher. It first queues matching files created in the last few seconds, and then
' turns on events so that NewFile queues each later arrival. The watcher raises its events on
' thread-pool threads, so NewFile takes the queue's monitor before it enqueues. Deletion and
' rename events are routed to their own handlers.
Imports System.IO
Imports System.Security.Permissions
Imports System.Threading
Public Class ClsDirWatch

    Private Shared watcher As System.IO.FileSystemWatcher

    ''' <summary>
    ''' Age limit in seconds used by CheckRecentXmlFiles. A file created 14 s ago is queued; one
    ''' created 15 s ago is not.
    ''' </summary>
    Private Const MAX_INTERVAL = 15

    Private Shared ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger("ClsDirWatch")


    <PermissionSet(SecurityAction.Demand, Name:="FullTrust")>
    Private Shared Sub Run()
    End Sub

    ''' <summary>
    ''' Each call builds a new watcher and replaces the shared reference. Only the file-name filter
    ''' is set, so events come from creating, deleting or renaming files directly in RootDir, not
    ''' from content changes or subfolders.
    ''' </summary>
    Public Shared Sub StartWatch(ByVal RootDir As String)


        'Create a new FileSystemWatcher and set its properties.
        watcher = New FileSystemWatcher()
        watcher.Path = RootDir

        ' Watch for the creation, deletion and renaming of files.
        watcher.NotifyFilter = IO.NotifyFilters.FileName

        watcher.IncludeSubdirectories = False
        watcher.Filter = "*.*"

        ' Add event handlers.
        AddHandler watcher.Created, AddressOf NewFile
        AddHandler watcher.Deleted, AddressOf OnChanged
        AddHandler watcher.Renamed, AddressOf OnRenamed

        ' Begin watching.

        CheckRecentXmlFiles(RootDir)
        watcher.EnableRaisingEvents = True

    End Sub

    Private Shared Sub OnChanged(ByVal source As Object, ByVal e As FileSystemEventArgs)
        ' Specify what is done when a file is changed, created, or deleted.
        If e.ChangeType = WatcherChangeTypes.Deleted Then
        ElseIf e.ChangeType = WatcherChangeTypes.Created Then
        End If
    End Sub

    Private Shared Sub OnRenamed(ByVal source As Object, ByVal e As RenamedEventArgs)
        ' Specify what is done when a file is renamed.

    End Sub

    Private Shared Sub NewFile(ByVal source As Object, ByVal e As FileSystemEventArgs)

        If e.ChangeType = WatcherChangeTypes.Created Then

            ' The extension test is case-insensitive through UCase. "a.Xml" and "b.JSON" pass,
            ' while "c.txt" returns without queuing.
            If UCase(Right(e.Name, 4)) <> ".XML" And UCase(Right(e.Name, 5)) <> ".JSON" Then Exit Sub

            Dim Locked As Boolean
            ' Waits at most 500 ms for the queue's lock. If the lock can't be had, internal error
            ' 1628 is raised and this file's path is not queued.
            Locked = Monitor.TryEnter(XmlFilesQueue, 500)
            If Locked = True Then
                ' When the queue is empty, CancelPending is cleared before the first new path goes
                ' in.
                If XmlFilesQueue.Count() = 0 Then
                    CancelPending = False
                End If
                XmlFilesQueue.Enqueue(e.FullPath)
                Monitor.Exit(XmlFilesQueue)

            Else
                EfInternalError(1628, "", False)
            End If

        End If

    End Sub


    Private Shared Sub CheckRecentXmlFiles(ByVal RootDir As String)
        Dim di As DirectoryInfo = New DirectoryInfo(RootDir)
        Dim fiArr As FileInfo() = di.GetFiles()


        Log.Debug("------------------------------------------->>> SyncLock RequestList")
        For Each file In fiArr
            If DateDiff(DateInterval.Second, file.CreationTime, Now) < MAX_INTERVAL AndAlso (UCase(Right(file.Name, 4)) = ".XML" OrElse UCase(Right(file.Name, 5)) = ".JSON") Then
                XmlFilesQueue.Enqueue(file.FullName)
            End If
        Next
        Log.Debug("<<<<-------------------------------------------------- SyncLock RequestList")

    End Sub
End Class
