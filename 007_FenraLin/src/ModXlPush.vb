' Reads a JSON job file and routes it to one of three handlers, two of which drive Excel through
' COM interop. ParseJsonFile parses the file and requires format "XLENGINEJOB". It then picks the
' job kind from the first of the keys rtdPush, xlPush or portfolio that it finds. An rtdPush job
' records whether an access token came, logs in with it, waits briefly and builds a workbook of
' live RTD formulas. An xlPush job copies a model template to the temp folder, fills in its
' settings and identifier list, then runs workbook and add-in macros; a portfolio job hands its
' payload to the upload form. Both Excel handlers release the application object in Finally
' through ExcelWrapper.ExcelRCO.
Imports System.Collections.Generic
Imports System.IO
Imports System.Windows
Imports Lantetix.Excel.Common
Imports Lantetix.Excel.Common.Business
Imports Lantetix.Excel.Common.Excel
Imports Lantetix.Excel.Common.IDP
Imports Lantetix.Excel.Common.Services
Imports Lantetix.Excel.Common.Utils
Imports log4net
Imports Microsoft.Office.Core
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Module ModXlPush

    ''' <summary>
    ''' EFFULL_FULLPATH joins this add-in file name with the root folder, and PushExcel opens the
    ''' file from that folder when the Excel instance has not loaded it.
    ''' </summary>
    Public Const XLA_NAME As String = "EfFull.xla"
    Private ReadOnly Log As ILog = LogManager.GetLogger("ModXlPush")

    ''' <summary>
    ''' Full path to the XLA file
    ''' </summary>
    Public ReadOnly EFFULL_FULLPATH As String = Path.Combine(AppFolder.getFolder(AppFolder.folderTags.root), XLA_NAME)
    ''' <summary>
    ''' Load the JSON file and get the type of the job
    ''' </summary>
    ''' <param name="myFile"></param>
    Public Sub ParseJsonFile(ByRef myFile As String)
        Dim myjobletxt = File.ReadAllText(myFile)
        Dim myjoble As JObject
        ' If the first parse fails, the exception is logged at Info level and the text is passed
        ' through JsonWrapper.TryCorrectJson and parsed once more. A second failure propagates to
        ' the caller.
        Try
            myjoble = JObject.Parse(myjobletxt)
        Catch ex As Exception
            Log.Info(ex)
            Dim correctjson = JsonWrapper.TryCorrectJson(myjobletxt)
            myjoble = JObject.Parse(correctjson)
        End Try

        Dim mytype = myjoble.GetValue("format").ToString

        Dim Jz As JObject = Nothing
        Dim mytjobtyp As jobType
        ' The format check ignores case because of UCase, so "xlEngineJob" passes; any other value
        ' is reported as error 1597 through EfInternalError.
        If UCase(mytype).Equals("XLENGINEJOB") = False Then
            EfInternalError(1597, "ERROR PARSING JSON FILE", True)
        End If

        ' Keys are tried in the order rtdPush, xlPush, portfolio, and the first non-Nothing value
        ' sets both Jz and the job type. JObject.GetValue returns Nothing for an absent key, and
        ' assigning a value that is not an object to the JObject variable throws. The Catch
        ' branches then move on to the next key.
        Try
            Jz = myjoble.GetValue("rtdPush")
            mytjobtyp = jobType.rtdPush
            If IsNothing(Jz) Then
                Try
                    Jz = myjoble.GetValue("xlPush")
                    mytjobtyp = jobType.xlPush
                    If IsNothing(Jz) Then
                        Try
                            Jz = myjoble.GetValue("portfolio")
                            mytjobtyp = jobType.portfolio
                            If IsNothing(Jz) Then mytjobtyp = jobType.unkomn
                        Catch
                            mytjobtyp = jobType.unkomn
                        End Try
                    End If
                Catch
                    mytjobtyp = jobType.unkomn
                End Try
            End If

        Catch

            Try
                Jz = myjoble.GetValue("xlPush")
                mytjobtyp = jobType.xlPush


            Catch

                Try
                    Jz = myjoble.GetValue("portfolio")
                    mytjobtyp = jobType.portfolio
                Catch
                    mytjobtyp = jobType.unkomn
                End Try


            End Try


        End Try

        Select Case mytjobtyp
            Case jobType.rtdPush
                Dim myvalue As JValue
                ' Whether an access_token key is present sets the EfPartnerIM setting to YES or
                ' NO; only when it is present does its text become the token used for login.
                Dim partnerIm = myjoble.TryGetValue("access_token", myvalue)
                Dim at As String = Nothing
                If partnerIm Then
                    RegEfFull.SetSettingValue("EfPartnerIM", "YES")
                    at = myvalue.ToString
                Else

                    RegEfFull.SetSettingValue("EfPartnerIM", "NO")
                End If
                If at.IsNotEmpty Then
                    Call LantetixIDP.login(at)
                End If

                ' This polls the running check up to six times with 500 ms sleeps, so it waits at
                ' most about three seconds. It builds the workbook whether or not the check ever
                ' succeeds.
                For i = 0 To 5
                    If UserProfile.IfLantetixTestIfIptRunning = False Then
                        ModInit.Sleep(500)
                    Else
                        Exit For
                    End If
                Next

                WriteExcelfile(Jz)


            Case jobType.xlPush
                PushExcel(Jz)
            Case jobType.portfolio

                ' The portfolio object travels to the upload form on a ClsJob created with id 0
                ' and the name "PORTFOLIO".
                Dim myDataJob As New ClsJob(0, "PORTFOLIO")
                myDataJob.PortfolioFile = Jz
                myMainForm.InvoqueActivateOrOpenForm(TheFormUploadPortfolio.Name, myDataJob, False)
            Case jobType.unkomn
                EfInternalError(78546, "Job Type Not supported", True)
        End Select

    End Sub

    ''' <summary>
    ''' User templates take priority over shipped ones. The method looks for
    ''' root\template_user\ModelPath\ModelName first and falls back to
    ''' root\template\ModelPath\ModelName without checking that the fallback exists.
    ''' </summary>
    Public Function GetModelPath(ByVal myModel As ClsModelItem) As String
        Dim myPath = Path.Combine(AppFolder.getFolder(AppFolder.folderTags.root), "template_user", myModel.ModelPath, myModel.ModelName)
        If IO.File.Exists(myPath) = False Then
            myPath = Path.Combine(AppFolder.getFolder(AppFolder.folderTags.root), "template", myModel.ModelPath, myModel.ModelName)
        End If
        Return myPath
    End Function

    ''' <summary>
    ''' Expects add-in.engineMini and add-in.template, identifiers.company, identifiers.list as
    ''' either a string or an array, and an optional options object.
    ''' </summary>
    Private Sub PushExcel(ByRef jFormat As JObject)
        UserProfile.CheckConnection()
        Dim jAddin As JObject = jFormat.GetValue("add-in")
        Dim needsVersion = jAddin.GetValue("engineMini").ToString
        Dim modeltemplate = jAddin.GetValue("template").ToString
        Dim jIdentifiers As JObject = jFormat.GetValue("identifiers")
        Dim xlCompany As String = jIdentifiers.GetValue("company")
        Dim jList As Object = jIdentifiers.GetValue("list")
        Dim xlList As String = ""
        Dim xlListCodes As New Collection
        ' A string list is a list name with '+' standing for a space, so "Domestic+Peers" becomes
        ' "Domestic Peers". An array is taken as explicit codes.
        If TypeOf jList Is JValue Then
            xlList = Replace(jList.ToString, "+", " ")
        ElseIf TypeOf jList Is JArray Then

            For Each iList As JValue In jList
                xlListCodes.Add(iList.ToString)
            Next
        End If
        Dim xlOptions As JObject = jFormat.GetValue("options")
        Dim efPush As Dictionary(Of String, String) = Nothing
        ' Options must be a flat object whose values convert to strings, since they are
        ' deserialized into a Dictionary(Of String, String).
        If IsNothing(xlOptions) = False Then
            ' Convert json to Dictionary
            efPush = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(xlOptions.ToString())
        End If

        ' checkVersion is True when the required version is at or below the running one; otherwise
        ' the user is shown a message, but the push still goes on.
        If checkVersion(needsVersion) = False Then
            Dim msg = $"This functionality requires a more recent version ({needsVersion}) of the Lantetix Analytics Excel Add-in." + vbCrLf +
                "The latest version Is available On the 'Help Center' -> 'Downloads' page on the web site." + vbCrLf +
                "You can also click on 'Check for updates' in the Lantetix Analytics Excel menu."
            FormMain.InvoqueIfMessageBox(msg, MessageBoxButton.OK, "", Nothing, False)
        End If
        ' Rnd() lies in [0,1), so the prefix is 0 to 99999999. It goes in front of the temp copy's
        ' name, for example 4821733_Model.xlsm, which makes a clash between repeated pushes of one
        ' model unlikely.
        Dim myRand As Integer = Int(Rnd() * 100000000)
        Dim xlapp As Microsoft.Office.Interop.Excel.Application = Nothing
        Dim xlWb As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Try
            Dim myModel As ClsModelItem
            myModel = GetModelLibraryCol(modeltemplate)
            xlapp = ExcelWrapper.OpenExcel(False)
            If IsNothing(xlapp) Then
                Exit Sub
            End If
            Dim modelPath = GetModelPath(myModel)
            ' The template is opened and at once saved under the temp name, so the later writes
            ' and macros act on the copy and not on the template file. Alerts are turned off first
            ' so that SaveAs raises no prompts.
            xlWb = xlapp.Workbooks.Open(modelPath, 0)
            Dim destPath = Path.GetTempPath() & CStr(myRand) & "_" & myModel.ModelName
            xlapp.DisplayAlerts = False
            If File.Exists(destPath) Then

                Try
                    File.Delete(destPath)
                Catch ex As Exception
                End Try
            End If
            xlWb.SaveAs(destPath)

            ' The add-in must be loaded in this instance because the final Run call goes through
            ' its dispatch macro.
            If ExcelWrapper.CheckIfXlaLoaded(xlapp) = False Then

                xlapp.Workbooks.Open(AppFolder.getFolder(AppFolder.folderTags.root) + "\" + XLA_NAME)
            End If

            ExcelWrapper.ShowExcelInstance(xlapp)

            If efPush.IsNotNothing Then
                ' There are up to three attempts, made only while Excel is not in cell-edit mode.
                ' Key/value pairs are written down two columns starting at the first cell of the
                ' named range PushModelsSettings on sheet Source, with '+' in each value turned
                ' into a space. An "Invalid index" error ends the attempts at once.
                For myCount = 1 To 3
                    Try
                        If ExcelWrapper.IsExcelEditing(xlapp) = False Then

                            Dim myRangePush As Microsoft.Office.Interop.Excel.Range = xlWb.Sheets("Source").range("PushModelsSettings")

                            Dim myCelltoUpdate As Microsoft.Office.Interop.Excel.Range = myRangePush.Cells(1, 1)
                            For Each objkey As KeyValuePair(Of String, String) In efPush
                                Dim key = objkey.Key
                                Dim value = objkey.Value
                                myCelltoUpdate.Offset(0, 0).Value = key
                                myCelltoUpdate.Offset(0, 1).Value = Replace(value, "+", " ")
                                myCelltoUpdate = myCelltoUpdate.Offset(1, 0)
                            Next
                            Exit For
                        Else
                            myCount += 1
                        End If
                    Catch ex As Exception

                        If ex.Message.Contains("Invalid index") Then
                            Exit For
                        End If
                        Log.Debug("PushExcel-PushModelsSettings : ", ex)
                        myCount += 1
                    End Try
                Next


            End If

            ' Names are resolved only when no explicit codes were given. The three peer-group
            ' names use the company, known index names give index constituents, and any other
            ' non-empty name is looked up as a user list.
            If xlListCodes.Count = 0 Then
                If xlList = "International Peers" Or xlList = "Domestic Peers" Or xlList = "Regional Peers" Then
                    xlListCodes = GetDefPGNew(xlCompany, xlList)
                ElseIf GetListMarketIndexesWithConsistituants.Contains(xlList) Then
                    xlListCodes = GetMyIndexConstituantsNew(xlList)

                ElseIf xlList.IsNotEmpty Then
                    xlListCodes = GetMyListsConstituantsNew(xlList)
                End If
            End If

            ' The bounds 0 to Count make Count+1 rows in one column, and the range below also
            ' spans Count+1 cells. For example, a company plus 3 codes fills 4 rows; without a
            ' company, the last row stays empty.
            Dim myArray(xlListCodes.Count, 0) As Object


            Dim myAppSheet As Microsoft.Office.Interop.Excel.Worksheet = xlapp.Worksheets(myModel.ModelSheet)
            Dim PGSelectRange As Microsoft.Office.Interop.Excel.Range = Nothing
            ' For a model range named QRROOT, in any case, the list starts three rows below the
            ' named cell.
            If UCase(myModel.ModelRange).Equals("QRROOT") Then
                PGSelectRange = myAppSheet.Range(myModel.ModelRange).Offset(3, 0)
            Else
                PGSelectRange = myAppSheet.Range(myModel.ModelRange)
            End If
            Dim PGEndRange As Microsoft.Office.Interop.Excel.Range = myAppSheet.Range(PGSelectRange, PGSelectRange.Offset(xlListCodes.Count, 0))
            Dim i = 0
            If String.IsNullOrEmpty(xlCompany) = False Then
                myArray(i, 0) = xlCompany
                i += 1
            End If

            Dim myItemIndex = 1
            ' Collection is 1-based, hence j-i+1. Each item is first read through a Code member,
            ' and items that fail that, such as plain strings from a JSON array, are read by
            ' myItemIndex. That index advances only on the fallback path, so a list of plain
            ' strings is still read in order.
            For j As Integer = i To xlListCodes.Count + i - 1
                Try
                    myArray(j, 0) = xlListCodes.Item(j - i + 1).Code
                Catch ex As Exception
                    Try
                        myArray(j, 0) = xlListCodes(myItemIndex)
                    Catch ex2 As Exception
                        Log.Debug("PushExcel-For j = i To myCodes.Count : ", ex2)
                    End Try
                    myItemIndex += 1
                End Try
            Next
            PGEndRange.Value2 = myArray
            ' The list name goes into the cell named MyListName when the workbook has one; an
            ' error here is only logged.
            Try
                If xlList.IsNotEmpty Then
                    PGEndRange = myAppSheet.Range("MyListName")
                    PGEndRange.Value2 = xlList
                End If
            Catch ex As Exception
                Log.Debug("PushExcel-Set List Name : ", ex)
            End Try
            ' The copy's own PreTreatment macro runs first, then the add-in dispatcher with
            ' XL_UpdateActiveWb, and then the Excel window is brought forward.
            xlapp.Run("'" & destPath & "'!PreTreatment")

            xlapp.Run("EfFull.xla!EF_DispatchMacro", "XL_UpdateActiveWb")
            BringExcelWindowToFront(xlapp)
        Catch ex As Exception

            ' On any failure the copy is closed unsaved and Excel is quit; Finally releases the
            ' COM object on both the success and failure paths.
            Log.Error("Error PushExcel : ", ex)
            If xlWb IsNot Nothing Then xlWb.Close(False)
            If xlapp IsNot Nothing Then xlapp.Quit()
        Finally
            ExcelWrapper.ExcelRCO(xlapp)


        End Try
    End Sub
    ''' <summary>
    ''' rtdPush job: a new workbook of live RTD formulas, one per instrument and field. The job holds
    ''' "instruments" (codes) and "fields" (field ids of the terminal's RTD server "Ontrade.RTD"): the
    ''' fields run across the first row, the instruments down the first column. Excel is started if
    ''' none runs, and shown in front.
    ''' </summary>
    Private Sub WriteExcelfile(ByRef jRtd As JObject)
        Dim instruments As List(Of String) = jRtd.GetValue("instruments").Select(Function(x) x.ToString).ToList()
        Dim fields As List(Of String) = jRtd.GetValue("fields").Select(Function(x) x.ToString).ToList()
        Dim xlapp As Microsoft.Office.Interop.Excel.Application = Nothing
        Try
            xlapp = ExcelWrapper.OpenExcel(True)
            If IsNothing(xlapp) Then
                Exit Sub
            End If
            Dim xlWb As Microsoft.Office.Interop.Excel.Workbook = xlapp.Workbooks.Add()
            Dim xlSheet As Microsoft.Office.Interop.Excel.Worksheet = xlWb.Worksheets(1)
            ' With fields ["BID","ASK"] and instruments ["X"], B1 holds BID, C1 holds ASK and A2
            ' holds X, while B2 gets an RTD formula for ("X","BID") and C2 one for ("X","ASK").
            For c As Integer = 0 To fields.Count - 1
                xlSheet.Cells(1, c + 2).Value = fields(c)
            Next
            For r As Integer = 0 To instruments.Count - 1
                xlSheet.Cells(r + 2, 1).Value = instruments(r)
                For c As Integer = 0 To fields.Count - 1
                    xlSheet.Cells(r + 2, c + 2).Formula = $"=RTD(""Ontrade.RTD"","""",""{instruments(r)}"",""{fields(c)}"")"
                Next
            Next
            ExcelWrapper.ShowExcelInstance(xlapp)
            BringExcelWindowToFront(xlapp)
        Catch ex As Exception
            Log.Error("Error WriteExcelfile : ", ex)
        Finally
            ExcelWrapper.ExcelRCO(xlapp)
        End Try
    End Sub

    Private Function checkVersion(ByRef str As String) As Boolean
        Dim AddinVersion As Version = Nothing

        If Version.TryParse(str, AddinVersion) Then
            Return AddinVersion.CompareTo(My.Application.Info.Version) <= 0
        Else
            Return False
        End If
    End Function
End Module
