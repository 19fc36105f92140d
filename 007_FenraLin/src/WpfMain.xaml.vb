' Code-behind for the main window: hides it on a button click, shows activation state in the
' title, and opens named views on the window's dispatcher.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class WpfMain
    ''' <summary>
    ''' Typed as Object, so the Open call below is late-bound.
    ''' </summary>
    Public Shared TheGlobalSettings As Object = New GlobalSettings

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Visibility = Visibility.Collapsed
    End Sub

    Private Sub Window_Activated(sender As Object, e As EventArgs)
        Me.Title = "Active Window"
    End Sub

    Private Sub Window_Deactivated(sender As Object, e As EventArgs)
        Me.Title = "Inactive Window"
    End Sub

    Public Sub InvoqueActivateOrOpenWPF(myFormName As String, myJob As Object)
        Try

            ' BeginInvoke queues the call and returns at once, so exceptions thrown later inside
            ' ActivateOpenWPF are not caught by this Try.
            Dim myInvoke = Dispatcher.BeginInvoke(
                    New Action(Of String, Object)(AddressOf ActivateOpenWPF),
                            {myFormName, myJob})

        Catch ex As Exception
        End Try
    End Sub

    Public Sub ActivateOpenWPF(myFormName As String, myParameter As Object)
        ' Only "GlobalSettings" is handled; other names do nothing.
        Select Case myFormName
            Case "GlobalSettings"
                If IsNothing(TheGlobalSettings) Then TheGlobalSettings = New GlobalSettings
                'arret du message d'attente
                StopProgressBar(Nothing)
                TheGlobalSettings.Open(myParameter)
            Case Else
        End Select
    End Sub

End Class
