''' <summary>
''' A bounded producer–consumer queue behind one monitor. Enqueue waits while the count is at or
''' above the constructor's capacity, Dequeue waits while the queue is empty, and every change calls
''' PulseAll so waiters re-check their condition. Quit sets a flag and wakes all waiters. After
''' Quit, Enqueue returns False without adding, and Dequeue keeps draining the remaining items, then
''' returns Nothing. With a capacity of zero or less, Enqueue blocks until Quit.
''' </summary>
Public Class ClsBlockingQueue

    Dim _Size As Integer = 0
    Dim _Queue As Queue = New Queue
    Private ReadOnly _Key As Object = New Object()
    Dim _Quit As Boolean = False

    'Constructor
    Sub New(ByVal size As Integer)
        _Size = size
        _Queue = New Queue(_Size)
    End Sub

    Public Sub Quit()
        SyncLock _Key
            _Quit = True
            System.Threading.Monitor.PulseAll(_Key)
        End SyncLock
    End Sub

    Public Function Enqueue(ByVal myObj) As Boolean
        SyncLock _Key
            While Not _Quit AndAlso _Queue.Count >= _Size
                System.Threading.Monitor.Wait(_Key)
            End While
            If _Quit Then Return False
            _Queue.Enqueue(myObj)
            System.Threading.Monitor.PulseAll(_Key)
        End SyncLock
        Return True
    End Function

    Public Function Dequeue()

        SyncLock _Key
            While Not _Quit AndAlso _Queue.Count = 0
                System.Threading.Monitor.Wait(_Key)
            End While
            If _Queue.Count = 0 Then Return Nothing
            Dequeue = _Queue.Dequeue()
            System.Threading.Monitor.PulseAll(_Key)
        End SyncLock
        Return Dequeue
    End Function

    Public Function Count() As Integer
        SyncLock _Key
            Count = _Queue.Count
            System.Threading.Monitor.PulseAll(_Key)
        End SyncLock
        Return Count
    End Function
    Public Function Clear()
        SyncLock _Key
            _Queue.Clear()
            System.Threading.Monitor.PulseAll(_Key)
        End SyncLock
    End Function


End Class
