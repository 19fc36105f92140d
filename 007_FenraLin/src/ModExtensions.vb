' Adds IsNotNothing, an extension that returns the negation of IsNothing.
Imports System.Runtime.CompilerServices

Module ModExtensions

    <Extension>
    Public Function IsNotNothing(obj As Object) As Boolean
        Return Not IsNothing(obj)
    End Function
End Module
