''' <summary>
''' Thin wrappers that pass a message and a display time, three seconds by default, to the
''' notifier's info or error display.
''' </summary>
Friend Module ModNotifyIco
    Public Sub ShowNotifyMessage(txtMessage As String, Optional timeOut As Integer = 3000)
        Common.View.Notification.Notifier.ShowNotification(txtMessage, timeOut)
    End Sub
    Public Sub ShowNotifyError(txtMessage As String, Optional timeOut As Integer = 3000)
        Common.View.Notification.Notifier.ShowError(txtMessage, timeOut)
    End Sub
End Module
