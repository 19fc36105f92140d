' Builds a Collection of model descriptions from an embedded XML resource, keyed by each model's
' id. GetModelLibraryCol runs the loader on every call and returns the shared collection. isPermit
' matches a model's dash-separated permission codes against a code derived from the user profile.
Imports System.IO
Imports System.Xml

Friend Module ModModelLibraryMngt

    Private ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger("ModModelLibraryMngt")

    Private ModelLibraryCol As Collection

    Public Function GetModelLibraryCol() As Collection

        ' The load runs on every call, and because Add fails for ids already present, the entries
        ' from the first load are kept.
        LoadModelLibrary()

        Return ModelLibraryCol


    End Function

    Private Sub LoadModelLibrary()

        If ModelLibraryCol Is Nothing Then

            ModelLibraryCol = New Collection

        End If

        Dim xmlDoc As XmlDocument = New XmlDocument()

        xmlDoc.Load(New StringReader(My.Resources.ModelLibrary))

        Dim models As XmlNodeList = xmlDoc.DocumentElement.SelectNodes("/models/model")

        For Each modeltItem As XmlNode In models

            Dim modelCfgItem As New ClsModelItem()

            ' Each of these elements must exist, since a missing one gives a null node and an
            ' exception that leaves the loop. The display element must be "true" or "false" in any
            ' case.
            modelCfgItem.ModelId = modeltItem.SelectSingleNode("id").InnerText
            modelCfgItem.ModelPath = modeltItem.SelectSingleNode("path").InnerText
            modelCfgItem.ModelName = modeltItem.SelectSingleNode("name").InnerText
            modelCfgItem.DisplayName = modeltItem.SelectSingleNode("displayname").InnerText
            modelCfgItem.ModelCategory = modeltItem.SelectSingleNode("category").InnerText
            modelCfgItem.ModelInfos = modeltItem.SelectSingleNode("infos").InnerText
            modelCfgItem.ModelPermission = modeltItem.SelectSingleNode("permit").InnerText
            modelCfgItem.ModelDisplay = Boolean.Parse(modeltItem.SelectSingleNode("display").InnerText)

            ' Mode, sheet and range are optional, and a bad mode value is only logged.
            Try
                If Not IsNothing(modeltItem.SelectSingleNode("mode")) Then
                    modelCfgItem.ModelMode = CInt(modeltItem.SelectSingleNode("mode").InnerText)
                End If
                If Not IsNothing(modeltItem.SelectSingleNode("sheet")) Then
                    modelCfgItem.ModelSheet = modeltItem.SelectSingleNode("sheet").InnerText
                End If
                If Not IsNothing(modeltItem.SelectSingleNode("range")) Then
                    modelCfgItem.ModelRange = modeltItem.SelectSingleNode("range").InnerText
                End If
            Catch ex As Exception
                Log.Error("LoadModelLibrary", ex)
            End Try

            ' Models without an id are not stored.
            If modelCfgItem.ModelId <> "" Then
                Try
                    ModelLibraryCol.Add(modelCfgItem, modelCfgItem.ModelId)
                Catch ex As Exception
                    Log.Error("LoadModelLibrary- Model " & modelCfgItem.ModelId & "is duplicate", ex)
                End Try

            End If

        Next


    End Sub


    Private Function isPermit(ByVal Modelitem As ClsModelItem) As Boolean

        Dim permission As String = ""

        Dim Modelpermissions() As String = Split(Modelitem.ModelPermission, "-")

        ' Premium or analyst users get "P", advisor or investor-plus users get "A", and everyone
        ' else gets "".
        If UserProfile.IsPremium Or UserProfile.IsAnalyst Then

            permission = "P"
        Else
            If UserProfile.IsAdvisor Or UserProfile.IsInvestorPlus Then

                permission = "A"

            End If

        End If

        ' For example, a permit of "P-A" grants both "P" and "A" users. The empty code matches
        ' only an empty segment, such as a permit of "".
        For Each s In Modelpermissions
            If s.Equals(permission) Then Return True
        Next
        Return False

    End Function

End Module
