' Adapts a parameterless action to the WPF command interface: executing runs the action and
' ignores the command parameter.
Imports System.Windows.Input

Class RelayCommand
    Implements ICommand

    Private myMethod As Action

    Public Sub New(myMethod As Action)
        Me.myMethod = myMethod
    End Sub

    Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

    Public Sub Execute(parameter As Object) Implements ICommand.Execute
        Me.myMethod.Invoke()
    End Sub

    ''' <summary>
    ''' Always reports the command as executable; this class never raises CanExecuteChanged.
    ''' </summary>
    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        Return True
    End Function

End Class
