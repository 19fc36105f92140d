''' <summary>
''' Plain data holder for one model entry, with identifiers, display name, path, permission, sheet
''' and range, and an empty constructor leaving defaults.
''' </summary>
Public Class ClsModelItem
    Public ModelId As String
    Public ModelCategory As String
    Public ModelName As String
    Public DisplayName As String
    Public ModelPath As String
    Public ModelPermission As String
    Public ModelInfos As String
    Public ModelDisplay As Boolean
    Public ModelMode As Integer
    Public ModelSheet As String
    Public ModelRange As String

    Sub New()

    End Sub
End Class
