Friend Module ModWB

    Public Const NULL_DATE As DateTime = Nothing                'Null initializate for a DateTime variable. Nothing is no correct in this case
    Private ListWB As New Collection                            'List of WorkbooksInUse
    Public HWDList As New Collection                            'List of Add-in processes

    ''' <summary>
    ''' One entry per workbook: the count of open requests and the time of the first one.
    ''' </summary>
    Public Structure WB_STRUCT                                  'Struct to add hWnd workbooks and other information
        Public WBId As Integer
        Public Count As Integer
        Public StartTime As DateTime
    End Structure

#Region "List of workbooks"

    ''' <summary>
    ''' Entries are structures stored by value, so each one is removed, changed and re-added under
    ''' the same key. Changing the copy alone would leave the list unchanged. StartTime is set only
    ''' when the entry is new.
    ''' </summary>
    Public Sub WB_Increment(WBId As Integer)                    'Increment the number of requests related to one process (it`s enabled only once CM)
        Dim item As WB_STRUCT
        SyncLock (ListWB)
            If IsNothing(ListWB) Then
                ListWB = New Collection
            End If
            If ListWB.Contains(CStr(WBId)) Then
                item = ListWB(CStr(WBId))
                ListWB.Remove(CStr(WBId))
            Else
                item.StartTime = DateTime.Now
            End If
            item.WBId = WBId
            item.Count += 1
            ListWB.Add(item, CStr(WBId))
        End SyncLock
    End Sub

    ''' <summary>
    ''' WBId 0 is ignored. The start time is returned only when the count reaches zero and the entry
    ''' is dropped; otherwise NULL_DATE is returned. For example, after two increments the first
    ''' decrement returns NULL_DATE and the second returns StartTime.
    ''' </summary>
    Public Function WB_Decrement(WBId As Integer) As DateTime  'Reduce the number of requests related to one process (it`s enabled only once CM, though Once CM could be substituted enabling and disabling maybe for using for or something like that; but from the point of view of user it is the same thing). It returns the start time (it is only used as a DateTime which is not used).
        If WBId = 0 Then
            Return NULL_DATE
        End If
        SyncLock (ListWB)
            If IsNothing(ListWB) Then
                ListWB = New Collection
            End If
            If Not (ListWB.Contains(CStr(WBId))) Then
                ModInit.PrintDebug("Error 3412", False)
                Return NULL_DATE
            End If
            Dim item As WB_STRUCT
            item = ListWB(CStr(WBId))
            item.Count -= 1
            ListWB.Remove(CStr(WBId))
            If item.Count > 0 Then
                ListWB.Add(item, CStr(WBId))
                Return NULL_DATE
            Else
                Return item.StartTime
            End If
        End SyncLock
    End Function

    ''' <summary>
    ''' The progress bar of a whole workbook refresh: started with the workbook's first job, stopped once
    ''' its last job has ended, when the time the workbook took since startTime is logged.
    ''' </summary>
    Public Sub ProgressBarWB(start As Boolean, startTime As DateTime, myJob As ClsJob)
        If start Then
            StartProgressBar(myJob)
        Else
            StopProgressBar(Nothing)
            If startTime <> NULL_DATE Then
                ModInit.PrintDebug("Workbook refreshed in " & DateDiff(DateInterval.Second, startTime, DateTime.Now) & " s")
            End If
        End If
    End Sub

    Public Sub WB_FLush()                                       'Clean the list of workbooks. It should be enabled only when the close process for every workbook has finished. Maybe, this will be never enabled
        SyncLock (ListWB)
            ListWB.Clear()
        End SyncLock
    End Sub

#End Region

#Region "List of processes"

    ''' <summary>
    ''' The handle string is both value and key; Nothing and duplicates are ignored. HWDList is not
    ''' locked.
    ''' </summary>
    Public Sub HWND_Add(myhWnd As String)                         'Add a new process
        If IsNothing(myhWnd) Then
            Return
        End If

        If Not (HWDList.Contains(myhWnd)) Then
            HWDList.Add(myhWnd, myhWnd)
        End If
    End Sub

    Public Sub HWND_Remove(myhWnd As String)                          'Remove a process (Remenber that is enabled only once CM, though Once CM could be substituted enabling and disabling maybe for using for or something like that; but from the point of view of user it is the same thing)
        If IsNothing(myhWnd) Then
            Return
        End If
        ' Removing an unknown handle does nothing.
        If HWDList.Contains(myhWnd) Then
            HWDList.Remove(myhWnd)
        End If
    End Sub
#End Region

End Module
