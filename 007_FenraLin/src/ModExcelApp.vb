' Drives Excel through COM interop on behalf of jobs and the tray application: running workbook
' macros after data arrives, checking for and reloading the .xla add-in, and filling a template
' copy with a list of company codes. Most routines take an Excel instance from ExcelComExt or
' ExcelWrapper, wait briefly if Excel is busy editing, act, and then hand the instance to
' ExcelWrapper.ExcelRCO. The job-driven macro runners and the add-in check take the shared
' myExcelLock first, so their COM calls run one at a time.
Imports Lantetix.Excel.Common.Utils
Imports System.Web
Imports log4net
Imports System.Runtime.InteropServices
Imports System.Net.WebRequestMethods
Imports Microsoft.Office.Interop

Module ModExcelApp
    Private ReadOnly Log As ILog = LogManager.GetLogger("ModExcelApp")
    ''' <summary>
    ''' Process name without the ".exe" extension, as Process.GetProcessesByName expects it.
    ''' </summary>
    Public Const EXCEL_APPLICATION As String = "EXCEL"
    Private Const ERROR_MSG As String = "Excel is not installed or need to be repaired - Please try to repair Excel or contact Lantetix Analytics"

    ''' <summary>
    ''' Shared monitor for the job-driven Excel calls. SyncLock is re-entrant on the same thread, so
    ''' TriggerExcel can call TriggerMacro while holding it without deadlocking.
    ''' </summary>
    Public myExcelLock As Object = New Object

    ''' <summary>
    ''' Finds the Excel instance from the job's window handle and file, then runs GetNewCsv, the
    ''' workbook's PostTreatment macro and any job post-treatment macro. The OK counter rises only
    ''' when a pass reaches the end; an exception raises the failed counter; if Excel stays busy for
    ''' all three tries, neither counter changes.
    ''' </summary>
    Public Sub TriggerExcel(ByRef MyJob As ClsJob, Optional ByVal WorkBookName As String = "")
        SyncLock myExcelLock
            Dim MyExcel As Microsoft.Office.Interop.Excel.Application = ExcelComExt.GetExcelFromhWnd(CInt(CLng(MyJob.hWnd)), MyJob.File)

            Dim i As Integer = 0
            If IsNothing(MyExcel) Then
                Return
            End If
            Try
                ' Up to three checks with a 200 ms sleep after each busy one, so a busy Excel is
                ' waited on for about 600 ms before giving up silently.
                For i = 1 To 3 'step 1 : try 3 times
                    If Not ExcelWrapper.IsExcelEditing(MyExcel) Then
                        ExcelWrapper.Run(MyExcel, "GetNewCsv")
                        If WorkBookName <> "" Then
                            ' Quoting the workbook name lets names with spaces resolve, e.g. 'My
                            ' Book.xlsm'!PostTreatment.
                            ExcelWrapper.Run(MyExcel, "'" + WorkBookName + "'!PostTreatment")
                        End If
                        ' The job macro runs only when a workbook name was passed. A bare name
                        ' such as "Refresh" becomes 'Report.xlsm'!Refresh for a job file
                        ' Report.xlsm, while a name already holding "!" is used unchanged.
                        If MyJob.PostTreatmantXlMacro <> "" And WorkBookName <> "" Then
                            Dim MacroToRun As String = MyJob.PostTreatmantXlMacro
                            If Not MyJob.PostTreatmantXlMacro.Contains("!") Then
                                MacroToRun = "'" & MyJob.File & "'!" & MyJob.PostTreatmantXlMacro
                            End If
                            TriggerMacro(MyJob, MacroToRun)
                        End If
                        ExcelWrapper.StatisicNumberOfExcelOK += 1
                        Exit For
                    Else
                        ModInit.Sleep(200)
                    End If

                Next i
            Catch ex As Exception
                ExcelWrapper.StatisicNumberOfExcelFailed += 1
            Finally
                ' Released in Finally so the reference is dropped on success, failure or an early
                ' Exit For.
                ExcelWrapper.ExcelRCO(MyExcel)
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Runs one macro in the job's Excel instance with the same three-try busy wait as
    ''' TriggerExcel. It looks up its own instance from the job's window handle and releases only
    ''' that instance, so a caller's reference is left alone. Failures are logged, not rethrown.
    ''' </summary>
    Public Sub TriggerMacro(ByRef MyJob As ClsJob, ByVal MacroName As String)
        Dim MyExcel As Microsoft.Office.Interop.Excel.Application
        Dim ExcelOpenedHere As Boolean = False

        SyncLock myExcelLock
            If IsNothing(MyExcel) Then
                MyExcel = ExcelComExt.GetExcelFromhWnd(CInt(CLng(MyJob.hWnd)), MyJob.File)
                If MyExcel Is Nothing Then Return
                ExcelOpenedHere = True
            End If

            Dim i As Integer = 0
            If IsNothing(MyExcel) Then
                Return
            End If
            Try
                For i = 1 To 3 'step 1 : try 3 times
                    If Not ExcelWrapper.IsExcelEditing(MyExcel) Then
                        ExcelWrapper.Run(MyExcel, MacroName)
                        Exit For
                    Else
                        ModInit.Sleep(200)
                    End If

                Next i
            Catch ex As Exception
                Log.Error("TriggerMacro() Cannot launch Macrco: " & MacroName, ex)
            Finally
                If ExcelOpenedHere Then
                    ExcelWrapper.ExcelRCO(MyExcel)
                End If

            End Try
        End SyncLock
    End Sub
    ''' <summary>
    ''' Runs the end-of-job macros. In "CL" mode, compared without regard to case, nothing runs
    ''' until CodeLookUpEndJob is set. A sync command picks the end-sync or cancel-end-sync macro by
    ''' its success flag, and the post-treatment macro runs after it.
    ''' </summary>
    Public Sub LaunchPostMarco(myJob As ClsJob)
        Dim MyLaunchPostMacro As Boolean = True

        If myJob.Mode.EqualsIgnoreCase("CL") And Not myJob.CodeLookUpEndJob Then
            MyLaunchPostMacro = False
        End If
        If MyLaunchPostMacro Then
            If myJob.syncCommand Then
                If myJob.syncCommandSuccess Then
                    TriggerMacro(myJob, "Inf_ReceivingEndSync")
                Else
                    TriggerMacro(myJob, "Inf_ReceivingCancelEndSync")
                End If
            End If
            If myJob.PostTreatmantXlMacro <> "" Then
                ' As in GetNewCsv, a name without "!" is qualified with the job's file.
                TriggerMacro(myJob, If(myJob.PostTreatmantXlMacro.Contains("!"), myJob.PostTreatmantXlMacro, "'" + myJob.File + "'!" + myJob.PostTreatmantXlMacro))
            End If
        End If
    End Sub

    Friend Sub TriggerResetFunction()
        ExcelWrapper.TriggerXllCommand("ResetFunction")
    End Sub

    Friend Sub TriggerRefreshDefaultValues()
        ExcelWrapper.TriggerXllCommand("RefreshDefaultValues")
    End Sub

    ''' <summary>
    ''' Reports whether the .xla add-in is installed by scanning AddIns and then AddIns2 for a name
    ''' containing "EfFull.xla" in any letter case. The first match's Installed flag is returned. No
    ''' match, a busy Excel or an error gives False. Returning from inside the loops still runs the
    ''' Finally release.
    ''' </summary>
    Public Function IsXlaInstalled() As Boolean
        Dim MyExcel As Microsoft.Office.Interop.Excel.Application = ExcelWrapper.OpenExcel(False)
        If IsNothing(MyExcel) Then Return False
        Try
            Dim objAddin As Microsoft.Office.Interop.Excel.AddIn
            Dim intLoop As Integer, intCount As Integer
            SyncLock myExcelLock
                If Not ExcelWrapper.IsExcelEditing(MyExcel) Then
                    intCount = MyExcel.AddIns.Count
                    ' COM collections are 1-based, hence the loop from 1 to Count.
                    For intLoop = 1 To intCount
                        objAddin = MyExcel.AddIns(intLoop)
                        If UCase(objAddin.Name).Contains(UCase("EfFull.xla")) Then
                            Return objAddin.Installed
                        End If
                    Next intLoop
                    intCount = MyExcel.AddIns2.Count
                    For intLoop = 1 To intCount
                        objAddin = MyExcel.AddIns2(intLoop)
                        If UCase(objAddin.Name).Contains(UCase("EfFull.xla")) Then
                            Return objAddin.Installed
                        End If
                    Next intLoop
                End If
            End SyncLock
        Catch ex As Exception
            Log.Info("IsXlaInstalled", ex)
        Finally
            ExcelWrapper.ExcelRCO(MyExcel)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Asks Excel for its workbook count only when a process named EXCEL is already running. With
    ''' no such process, or no instance returned, the answer is False.
    ''' </summary>
    Friend Function HasOpenWorkBook() As Boolean
        Dim hasCount As Boolean = False
        Dim mArray() As Process
        mArray = Process.GetProcessesByName(EXCEL_APPLICATION)
        If mArray.Any Then
            Dim MyExcel As Microsoft.Office.Interop.Excel.Application = ExcelWrapper.OpenExcel(False)
            hasCount = Not IsNothing(MyExcel) AndAlso MyExcel.Workbooks.Count > 0
            ExcelWrapper.ExcelRCO(MyExcel)
        End If
        Return hasCount
    End Function

    ''' <summary>
    ''' Makes sure the add-in is loaded from EFFULL_FULLPATH. If it is absent it is opened. If it is
    ''' loaded from a path that CheckEffFullPath rejects, the user is notified and the stale copy is
    ''' closed and reopened. A final check only logs if loading still failed, while exceptions show
    ''' a message box.
    ''' </summary>
    Public Sub OpenEfFull()
        Log.Debug("Open EfFull")
        Dim MyExcel As Microsoft.Office.Interop.Excel.Application
        Try
            MyExcel = ExcelWrapper.OpenExcel(True)
            If IsNothing(MyExcel) Then Return

            Log.Info("OpenEfFull: before ShowExcelInstance")
            ExcelWrapper.ShowExcelInstance(MyExcel)

            If Not ExcelWrapper.CheckIfXlaLoaded(MyExcel) Then
                Log.Info("OpenEfFull: Not XlaLoaded -> before opening EfFull")
                MyExcel.Workbooks.Open(EFFULL_FULLPATH)
            Else
                Log.Info("OpenEfFull: XlaLoaded -> before opening EfFull")
                Dim lanteTixAddIn As Microsoft.Office.Interop.Excel.Workbook = ExcelWrapper.GetEffFullXla(MyExcel)
                Log.Info($"OpenEfFull: XlaLoaded -> {lanteTixAddIn.FullName}")
                If Not ExcelWrapper.CheckEffFullPath(lanteTixAddIn.FullName) Then
                    ModNotifyIco.ShowNotifyMessage("The Excel Engine are going to reload the synchronized Add-in.", 3000)
                    CloseEfFull(MyExcel)
                    MyExcel.Workbooks.Open(EFFULL_FULLPATH)
                End If
            End If

            If Not ExcelWrapper.CheckIfXlaLoaded(MyExcel) Then
                Log.Error("OpenEfFull: Fail to open XLA ")
            End If
        Catch ex As Exception
            Log.Error("OpenEfFull: ", ex)
            FormMain.InvoqueIfMessageBox("It was not possible to load the synchronized Add-in." & vbCrLf & "Please, check the log file or contact Lantetix Analytics", System.Windows.MessageBoxButton.OK, "", Nothing, True)
        Finally
            ExcelWrapper.ExcelRCO(MyExcel)
        End Try
    End Sub

    ''' <summary>
    ''' Unloads stale add-in copies. It collects matching add-ins during the scan and closes them
    ''' afterwards, so AddIns2 is not changed while it is being indexed. Because of ElseIf, an
    ''' add-in matching the first rule is never treated as the second kind.
    ''' </summary>
    Private Sub CloseEfFull(oXL As Microsoft.Office.Interop.Excel.Application)
        Try
            Dim resetFunction As Boolean = False
            Dim toClose As New List(Of Microsoft.Office.Interop.Excel.AddIn)
            For a = 1 To oXL.AddIns2.Count
                Dim addIN As Microsoft.Office.Interop.Excel.AddIn = oXL.AddIns2(a)
                If IsLanteTixAddIn(addIN.Name) AndAlso Not ExcelWrapper.CheckEffFullPath(addIN.FullName) Then
                    toClose.Add(addIN)
                ElseIf addIN.Name.ContainsIgnoreCase("MiriNia") Then
                    addIN.Installed = False
                    resetFunction = True
                End If
            Next
            If resetFunction Then DisconnectXLL(oXL)
            If toClose.Any Then
                For a = 0 To toClose.Count - 1
                    ' Each add-in has its own Try, so one that cannot be closed is logged and the
                    ' rest are still closed.
                    Try
                        Dim addIN As Microsoft.Office.Interop.Excel.AddIn = toClose(a)
                        addIN.Installed = False
                        Dim WK As Microsoft.Office.Interop.Excel.Workbook = oXL.Workbooks(addIN.Name)
                        WK.Close()
                        Marshal.ReleaseComObject(WK)
                        Marshal.ReleaseComObject(addIN)
                    Catch
                        Log.Warn($"It was not possible to close the Add-in: {toClose(a).Name}")
                    End Try
                Next
                ' Set only when at least one stale copy was queued for closing, even if every
                ' close failed.
                UserProfile.LoadAddInHasChanged = True
                UserProfile.LoadAddIn = True
            End If
        Catch ex As Exception
            Log.Error("CloseEfFull", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Disconnects every COM add-in whose description matches exactly, then runs the add-in's
    ''' UnloadAddin macro and refreshes the COM add-in list. Any failure is only logged as a
    ''' warning.
    ''' </summary>
    Private Sub DisconnectXLL(oXL As Microsoft.Office.Interop.Excel.Application)
        Try
            For Each cai As Microsoft.Office.Core.COMAddIn In oXL.COMAddIns
                If cai.Description.Equals("Lantetix Functions Module") Then
                    cai.Connect = False
                    Marshal.ReleaseComObject(cai)
                End If
            Next
            oXL.Run("EfFull.xla!UnloadAddin")
            oXL.COMAddIns.Update()
        Catch ex As Exception
            Log.Warn("DisconnectXLL", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The prefix check ignores case but the extension check does not: "EfFull.xla" and
    ''' "efTools.xlam" match, while "EFX.XLA" does not.
    ''' </summary>
    Private Function IsLanteTixAddIn(name As String) As Boolean
        Return name.StartsWith("Ef", StringComparison.InvariantCultureIgnoreCase) AndAlso name.Contains(".xla")
    End Function

    ''' <summary>
    ''' Opens the model workbook for the template, saves it under a random numeric prefix and, if a
    ''' list name is given, writes the list's company codes down one column from the model's range,
    ''' then asks the add-in to update the active workbook.
    ''' </summary>
    Public Sub openTemplate(ByRef myJob As ClsJob, ByRef myTemplate As String, ByVal myListName As String)
        Dim item As ClsModelItem = GetModelLibraryCol()(myTemplate)

        Dim iFileNum As Integer
        Dim templateSaved As Boolean = False
        Dim MyExcel As Microsoft.Office.Interop.Excel.Application = ExcelComExt.GetExcelFromhWnd(CInt(CLng(myJob.hWnd)), Nothing)
        If IsNothing(MyExcel) Then
            Return
        End If

        If Not ExcelWrapper.IsExcelEditing(MyExcel) Then
            Try
                ' Rnd() is in [0, 1), so the prefix runs from 0 to 99999999; e.g. 0.4213 gives
                ' 42130000 and a name like 42130000_Model.xlsx.
                iFileNum = Int(Rnd() * 100000000)


                Dim myWorkBook As Microsoft.Office.Interop.Excel.Workbook = MyExcel.Workbooks.Open(GetModelPath(item), 0)
                ' Alerts are off so SaveAs does not prompt. Finally turns them back on even when
                ' the open or the save throws.
                MyExcel.DisplayAlerts = False
                myWorkBook.SaveAs(iFileNum & "_" & item.ModelName)
                templateSaved = True
            Catch ex As Exception
                Log.Error("openTemplate", ex)
            Finally
                MyExcel.DisplayAlerts = True
            End Try

            Try

                ' The list is written only when the copy was opened and saved, the model has a sheet
                ' and a range and a list name is given.
                If templateSaved And Not IsNothing(item.ModelSheet) And Not IsNothing(item.ModelRange) Then

                    ' Application.Worksheets resolves against the active workbook, which here is
                    ' the copy just opened and saved.
                    Dim oSheet As Microsoft.Office.Interop.Excel.Worksheet = MyExcel.Worksheets(item.ModelSheet)
                    ' Je fixe une cellule de repère qui est la cellule juste au dessous du titre des tickers de comparaison = peer-groups....
                    Dim CompList1 As Microsoft.Office.Interop.Excel.Range = oSheet.Range(item.ModelRange)
                    If Not IsNothing(myListName) Then
                        Dim Col As Collection = GetMyListsConstituantsNew(myListName)
                        ' On ecrit son contenu
                        Dim Plage1 As Microsoft.Office.Interop.Excel.Range = oSheet.Range(CompList1, CompList1.Offset(Col.Count - 1, 0))
                        ' A two-dimensional (n, 1) array lets Value2 fill the whole column range
                        ' in one COM call. With 3 companies and a model range of B5, Plage1 is
                        ' B5:B7.
                        Dim myArray(Col.Count - 1, 0) As Object
                        Dim i As Integer = 0
                        For Each MyCompany As ClsCompany In Col
                            myArray(i, 0) = MyCompany.Code
                            i += 1
                        Next

                        'La zone du tableau passe dans les cellules d'un seul coup
                        Plage1.Value2 = myArray

                        ' Je lance la synchro sur mon onglet qui est l'onglet actif
                        Try
                            ' Errors from the update macro are logged here, so they do not reach
                            ' the outer handler.
                            MyExcel.Run("EfFull.xla!EF_DispatchMacro", "XL_UpdateActiveWb")
                        Catch ex As Exception
                            Log.Error("xlApp.Run", ex)
                        End Try
                    End If
                End If

            Catch ex As Exception
                Log.Error("openTemplate", ex)
            End Try
        End If

        ExcelWrapper.ExcelRCO(MyExcel)
    End Sub

End Module
