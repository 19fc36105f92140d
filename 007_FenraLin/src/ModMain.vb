' Receives jobs from the add-in, sends each to the right handler by mode or command, and keeps one
' shared instance of each form. JobExecute is the entry point for each ClsJob: it registers the
' workbook window handle, checks the internet status, then passes "CD" command jobs to
' HandleCommand or runs the data job that matches the mode. The ActiveJob counter is raised and
' lowered around every job. It stops the progress indicator when it falls to zero and sets the
' tray icon's busy state in RefreshNotifyIconStatus. Other routines move input files to the
' archive folder, run list downloads on their own thread and shut the process down.
Imports Lantetix.Excel.Common.Utils
Imports Lantetix.Excel.Common.Business
Imports Lantetix.Excel.Common.Enum
Imports System.Threading
Imports System.Xml
Imports log4net
Imports Newtonsoft.Json
Imports System.ComponentModel
Imports System.Globalization

Module ModMain

#Region " Variable"

    ''' <summary>
    ''' Shared logger for the module; every catch below that logs writes through it.
    ''' </summary>
    Private ReadOnly Log As ILog = LogManager.GetLogger("ModMain")

    ''' <summary>
    ''' Holds one quick-report cell's codes as strings plus the resolved field and period objects.
    ''' Copying the Structure copies the strings, but the two object fields still point at the same
    ''' ClsFieldInfo and ClsPeriodInfo instances.
    ''' </summary>
    Public Structure QR_STRUCT
        Dim FieldID As String
        Dim PeriodCode As String
        Dim Refresh As String
        Dim EfCode As String
        Dim NativeCode As String
        Dim myField As ClsFieldInfo
        Dim myPeriod As ClsPeriodInfo
    End Structure

    ''' <summary>
    ''' Holds the same codes as QR_STRUCT without the resolved objects, plus the column and row
    ''' position of the data.
    ''' </summary>
    Public Structure QR_STRUC_DATA
        Dim FieldID As String
        Dim PeriodCode As String
        Dim Refresh As String
        Dim EfCode As String
        Dim colDataPos As Integer
        Dim rowDataPos As Integer
    End Structure

    ''' <summary>
    ''' Returns True only when more than one form is open and at least one of them is not named in
    ''' FormSet. Example: open forms FormMain and FormAbout give True; FormMain and
    ''' FormProgressBarCircle give False.
    ''' </summary>
    Public Function HasOpenFormsToActivate() As Boolean
        If (System.Windows.Forms.Application.OpenForms.Count > 1) Then
            For Each form As Form In System.Windows.Forms.Application.OpenForms
                If Not FormSet.Contains(form.Name) Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Built from the default instances' names when the module initializes. HashSet(Of String) uses
    ''' the default case-sensitive comparer, so a form's Name must match exactly.
    ''' </summary>
    Public ReadOnly FormSet As New System.Collections.Generic.HashSet(Of String) From {
        FormMain.Name,
        FormGenerateEfCode.Name,
        FormProgressBarCircle.Name
        }

    ''' <summary>
    ''' The parameter is untyped. The test compares the last Len(myFormName) characters of each open
    ''' form's name, so "Main" also matches "FormMain". The first match in OpenForms order is
    ''' returned, or Nothing if none matches.
    ''' </summary>
    Public Function GetFormByName(myFormName) As Form
        Dim myNumChar As Integer = Len(myFormName)
        For Each form As Form In System.Windows.Forms.Application.OpenForms
            If Right(form.Name, myNumChar) = myFormName Then
                Return form
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Backing fields for the lazily created singletons below; a field left at or set back to
    ''' Nothing is rebuilt on the next read of its property.
    ''' </summary>
    Private _QrForm As FormQuickReportWizard
    Private _TsForm As FormTSWizard
    Private _GlobalSettings As GlobalSettings

    ''' <summary>
    ''' The getter builds a wizard with no job only when none exists. NEW_QR in HandleCommand
    ''' replaces it through the setter with one built from the job.
    ''' </summary>
    Public Property TheQRWizard As FormQuickReportWizard
        Get
            If IsNothing(_QrForm) Then _QrForm = New FormQuickReportWizard(Nothing, Nothing)
            Return _QrForm
        End Get
        Set(value As FormQuickReportWizard)
            _QrForm = value
        End Set
    End Property

    ''' <summary>
    ''' Same lazy pattern; NEW_TS swaps in a wizard built from the job and gives it its own
    ''' time-series and option objects.
    ''' </summary>
    Public Property TheTSWizard As FormTSWizard
        Get
            If IsNothing(_TsForm) Then _TsForm = New FormTSWizard(Nothing)
            Return _TsForm
        End Get
        Set(value As FormTSWizard)
            _TsForm = value
        End Set
    End Property

    ''' <summary>
    ''' Created on first read, so callers never get Nothing unless Nothing was stored and nothing
    ''' has read the property since.
    ''' </summary>
    Public Property myGlobalSettings As GlobalSettings
        Get
            If IsNothing(_GlobalSettings) Then _GlobalSettings = New GlobalSettings()
            Return _GlobalSettings
        End Get
        Set(value As GlobalSettings)
            _GlobalSettings = value
        End Set
    End Property

    Private _EditQr As FormEditQr
    Public Property TheEditQR As FormEditQr
        Get
            If IsNothing(_EditQr) Then _EditQr = New FormEditQr()
            Return _EditQr
        End Get
        Set(value As FormEditQr)
            _EditQr = value
        End Set
    End Property

    Private _EditTS As FormTS
    Public Property TheEditTS As FormTS
        Get
            If IsNothing(_EditTS) Then _EditTS = New FormTS()
            Return _EditTS
        End Get
        Set(value As FormTS)
            _EditTS = value
        End Set
    End Property

    Private _AddField As FormFieldWizard
    Public Property TheAddField As FormFieldWizard
        Get
            If IsNothing(_AddField) Then _AddField = New FormFieldWizard()
            Return _AddField
        End Get
        Set(value As FormFieldWizard)
            _AddField = value
        End Set
    End Property

    ''' <summary>
    ''' Shared progress form; ModCircleBar and FormSet refer to this form type.
    ''' </summary>
    Private _FormProgressBarCircle As FormProgressBarCircle
    Public Property myFormProgressBarCircle As FormProgressBarCircle
        Get
            If IsNothing(_FormProgressBarCircle) Then _FormProgressBarCircle = New FormProgressBarCircle()
            Return _FormProgressBarCircle
        End Get
        Set(value As FormProgressBarCircle)
            _FormProgressBarCircle = value
        End Set
    End Property

    ''' <summary>
    ''' This field is the only backing field here filled at module initialization rather than on
    ''' first read. The getter still rebuilds it if it is later set to Nothing.
    ''' </summary>
    Private _FormCodeLookUp As FormCodeLookUp = New FormCodeLookUp()
    Public Property TheFormCodeLookUp As FormCodeLookUp
        Get
            If IsNothing(_FormCodeLookUp) Then _FormCodeLookUp = New FormCodeLookUp()
            Return _FormCodeLookUp
        End Get
        Set(value As FormCodeLookUp)
            _FormCodeLookUp = value
        End Set
    End Property

    ''' <summary>
    ''' DownloadList clears this property when the list form is not open, so the next read yields a
    ''' new FormMyLists.
    ''' </summary>
    Private _FormMyList As FormMyLists
    Public Property TheFormMyLists As FormMyLists
        Get
            If IsNothing(_FormMyList) Then _FormMyList = New FormMyLists()
            Return _FormMyList
        End Get
        Set(value As FormMyLists)
            _FormMyList = value
        End Set
    End Property

    Private _FormMyPortfolios As FormMyPortfolios
    Public Property TheFormMyPortfolios As FormMyPortfolios
        Get
            If IsNothing(_FormMyPortfolios) Then _FormMyPortfolios = New FormMyPortfolios()
            Return _FormMyPortfolios
        End Get
        Set(value As FormMyPortfolios)
            _FormMyPortfolios = value
        End Set
    End Property

    Private _FormUploadPortfolio As FormUploadPortfolio
    Public Property TheFormUploadPortfolio As FormUploadPortfolio
        Get
            If IsNothing(_FormUploadPortfolio) Then _FormUploadPortfolio = New FormUploadPortfolio()
            Return _FormUploadPortfolio
        End Get
        Set(value As FormUploadPortfolio)
            _FormUploadPortfolio = value
        End Set
    End Property

    Private _FormListIndex As FormListIndex
    Public Property TheFormListIndex As FormListIndex
        Get
            If IsNothing(_FormListIndex) Then _FormListIndex = New FormListIndex()
            Return _FormListIndex
        End Get
        Set(value As FormListIndex)
            _FormListIndex = value
        End Set
    End Property

    Private _FormUploadList As FormUploadList
    Public Property TheFormUploadList As FormUploadList
        Get
            If IsNothing(_FormUploadList) Then _FormUploadList = New FormUploadList()
            Return _FormUploadList
        End Get
        Set(value As FormUploadList)
            _FormUploadList = value
        End Set
    End Property

    Private _FormListDefaultPeergroup As FormListDefaultPeergroup
    Public Property TheFormListDefaultPeergroup As FormListDefaultPeergroup
        Get
            If IsNothing(_FormListDefaultPeergroup) Then _FormListDefaultPeergroup = New FormListDefaultPeergroup()
            Return _FormListDefaultPeergroup
        End Get
        Set(value As FormListDefaultPeergroup)
            _FormListDefaultPeergroup = value
        End Set
    End Property

    Private _FormModelLibrary As FormModelLibrary
    Public Property TheFormModelLibrary As FormModelLibrary
        Get
            If IsNothing(_FormModelLibrary) Then _FormModelLibrary = New FormModelLibrary()
            Return _FormModelLibrary
        End Get
        Set(value As FormModelLibrary)
            _FormModelLibrary = value
        End Set
    End Property

    Private _FormChains As FormChainList
    Public Property TheFormChains As FormChainList
        Get
            If IsNothing(_FormChains) Then _FormChains = New FormChainList()
            Return _FormChains
        End Get
        Set(value As FormChainList)
            _FormChains = value
        End Set
    End Property

#End Region

#Region " Process Command "

    Public CancelPending As Boolean
    Public CurrentWorkBookID As Integer = 0

    ''' <summary>
    ''' Counts the jobs now inside JobExecute. Any value set below 1 is stored as 0 and stops the
    ''' progress bar. Example: with two jobs running the count is 2; the first to finish leaves 1
    ''' and the bar keeps going; the second leaves 0 and StopProgressBar(Nothing) runs.
    ''' </summary>
    Public Property ActiveJob() As Integer
        Get
            Return _activeJob
        End Get
        Set(ByVal value As Integer)
            _activeJob = value
            If _activeJob < 1 Then
                _activeJob = 0
                ModCircleBar.StopProgressBar(Nothing)
            End If
        End Set
    End Property
    Private _activeJob As Integer = 0

    ''' <summary>
    ''' One ClsGenerateEfCode is shared by every "GN" job, so any state it keeps carries over from
    ''' one such job to the next.
    ''' </summary>
    Private myGN As New ClsGenerateEfCode

    ''' <summary>
    ''' Runs one job end to end. The outer Try/Finally pairs the increment below with a decrement,
    ''' so every exit path, including each Exit Sub, lowers ActiveJob again.
    ''' </summary>
    Public Sub JobExecute(myJob As ClsJob)

        ' Done before the Try so that the Finally decrement never runs without a matching
        ' increment.
        ActiveJob += 1
        Try
            Try
                ' Add WB HWND to Array
                ModWB.HWND_Add(myJob.hWnd)

                'Check internet connection
                If (Mod_WebQuery.InternetStatus = -1 Or Mod_WebQuery.InternetStatus = 0) Then
                    'refresh internet status
                    ModSettings.RefreshInternetStatus()
                End If

                ' After the refresh, a status of -1 still lets SHOWLOGIN and CLOSEXLA through, so
                ' the user can log in and a closing workbook can remove its handle. Every other
                ' job shows the offline message and stops here. RefreshNotifyIconStatus treats -1
                ' as offline.
                If (Mod_WebQuery.InternetStatus = -1 AndAlso (UCase(myJob.Command) <> "SHOWLOGIN" And UCase(myJob.Command) <> "CLOSEXLA")) Then
                    FormMain.InvoqueIfMessageBox(Mod_WebQuery.GetQueryError(-1), System.Windows.MessageBoxButton.OK, "https://help.example/excel-add-in/latest/", Nothing, False)
                    Exit Sub
                End If
                ' Command jobs finish in this block and never reach CheckConnection or the mode
                ' dispatch below.
                If myJob.Mode = "CD" Then
                    ' Exceptions from command handling stop here and are not rethrown, so the
                    ' outer handlers never see them. A ClsSydatixException shows as a tray
                    ' notification for 3000 ms. Anything else is only logged.
                    Try

                        HandleCommand(myJob)
                    Catch e As ClsSydatixException
                        ModCircleBar.StopProgressBar(Nothing)
                        ModNotifyIco.ShowNotifyError(e.Message, 3000)
                    Catch ex As Exception
                        ModCircleBar.StopProgressBar(Nothing)
                        Log.Error("HandleCommand (ClsSydatixException)", ex)

                    End Try
                    Exit Sub
                End If
                ' Before Refresh, Check Connexion Status
                ModInit.UserProfile.CheckConnection()

                ' QR and TS jobs run inside their own Try. Any exception they raise, including
                ' ClsSydatixException, becomes a silent OutputCancel and never reaches the outer
                ' handlers.
                Try
                    Select Case myJob.Mode
                        Case "QR"
                            myJob.MainQRThread()
                        Case "TS"
                            myJob.MainTSThread()
                    End Select
                Catch ex As Exception
                    myJob.OutputCancel("", False)
                End Try

                ' Second dispatch for the remaining modes. The empty "QR", "TS" case keeps those
                ' two from reaching Case Else. Any unlisted mode reports internal error 5322.
                Select Case myJob.Mode
                    Case "QR", "TS" ' run by the Select above
                    Case "PG"
                        ModPeerGroup.HandleDownloadTable(myJob)
                    Case "GN"
                        myJob.MainGNThread(myGN)
                    Case "EDIT_QR"
                        ' In EDIT_QR, when the RegEfFull IPT check is true, the user sees the
                        ' notification instead of the edit thread.
                        If (RegEfFull.isLantetixIPT()) Then
                            ModSettings.Lantetix_IPT_Notification()
                        Else
                            myJob.MainEditQRThread()
                        End If
                    Case "EDIT_TS"
                        myJob.MainEditTSThread()
                    Case "CL"
                        myJob.CodeLookup()
                    Case "DL"
                        ModUpdate.DownloadModel(myJob)
                    Case Else
                        ModCommon.EfInternalError(5322, "", True)
                End Select

            Catch clsSydatixEx As ClsSydatixException
                ' Reached by errors such as a failed CheckConnection or a failure in the PG, GN,
                ' EDIT or DL handlers. The progress bar is stopped for this job first.
                Log.Error("JobExecute (ClsSydatixException)", clsSydatixEx)
                ModCircleBar.StopProgressBar(myJob)
                ' An empty Outputfile means no output was written, so internal error 3221 is
                ' reported.
                If (myJob.Outputfile = "") Then ' We Try to write a nulls output file 2nd Chance.
                    ModCommon.EfInternalError(3221, "Writing Outfile, second chance", False)
                End If
                ' Only these output-writing modes cancel their output. Other modes such as PG, GN,
                ' CL and DL are only logged. A message not marked for display is replaced by the
                ' default one. Example: a QR job whose CheckConnection throws a non-display error
                ' has its output cancelled with the default text.
                If (myJob.Mode = "QR" Or myJob.Mode = "TS" Or myJob.Mode = "WB" Or myJob.Mode = "EDIT_TS" Or myJob.Mode = "EDIT_QR") Then
                    If (Not clsSydatixEx.DisplayError) Then
                        clsSydatixEx = New ClsSydatixException(ClsSydatixException.ErrId.DefaultValue)
                    End If
                    myJob.OutputCancel(clsSydatixEx.Message, True)
                End If
            Catch ex As Exception
                Log.Error("JobExecute", ex)
                ' Any other exception is reported with its message and stack trace joined by a new
                ' line.
                ModCommon.EfInternalError(123465789, ex.Message & vbNewLine & ex.StackTrace, True)
            End Try
        Finally
            ' Runs on every path. When this drops the count to 0, the ActiveJob setter stops the
            ' progress bar.
            ActiveJob -= 1
        End Try

    End Sub

    ''' <summary>
    ''' Command names are matched in upper case, so case does not matter. The outer Select handles
    ''' application commands and its Case Else holds a second Select for data and form commands.
    ''' Exceptions thrown here reach the "CD" handler in JobExecute.
    ''' </summary>
    Public Sub HandleCommand(myJob As ClsJob)
        ' Built from the job before dispatch, whatever the command.
        Dim TS As New ClsTimeSeries(myJob)
        Select Case UCase(myJob.Command)
            Case "CHECKFORUPDATE"
                CheckForUpdate()
            Case "SHOWLOGIN"
                ' Opens the global settings form on its Login tab; SHOWOPTIONS and SHOWSETTINGS
                ' below open other tabs of the same form.
                ModInit.myMainForm.InvoqueActivateOrOpenForm("GlobalSettings", ModEnumHelper.TabSettings.Login, False)
            Case "CLOSEXLA"
                If (Not IsNothing(myJob)) Then
                    ModWB.HWND_Remove(myJob.hWnd)
                End If
            Case "CALCMODE"
                ' The dialog shows when the EfShowCalcMode setting is exactly "YES" or empty.
                ' Equals is case-sensitive, so "yes" skips it. ShowDialog blocks until the dialog
                ' closes, and then the progress bar restarts for this job.
                If (RegEfFull.GetSettingValue("EfShowCalcMode").Equals("YES") Or RegEfFull.GetSettingValue("EfShowCalcMode").Equals("")) Then
                    ModBackGroundTasks.TestShowDialogOk()
                    FormCalcMode.ShowDialog()
                    ModCircleBar.StartProgressBar(myJob)
                End If
            ' An empty Case accepts the command as a no-op so it never falls through to the
            ' unknown-command error; the other empty Cases below work the same way.
            Case "CHECKUPDATE"
            Case "SHOWABOUT"
                ' When CheckFormOpen reports the form already open, nothing more is done.
                ' Otherwise it is opened by name, the same pattern the form commands below follow.
                If (FormMain.CheckFormOpen(FormAbout)) Then
                Else
                    ModInit.myMainForm.InvoqueActivateOrOpenForm(FormAbout.Name, Nothing, False)
                End If
            Case "SHOWHELP"
                System.Diagnostics.Process.Start("https://help.example/excel-add-in/latest/")
            Case "SHOWFUNCTIONS"
                System.Diagnostics.Process.Start("https://help.example/excel-add-in/latest/?contentKey=110")
            Case "SHOWSERVICESTATUS"
                System.Diagnostics.Process.Start("https://status.example/")
            Case "SHOWOPTIONS"
                ModInit.myMainForm.InvoqueActivateOrOpenForm("GlobalSettings", ModEnumHelper.TabSettings.DataEngine, False)
            Case "SHOWSETTINGS"
                ModInit.myMainForm.InvoqueActivateOrOpenForm("GlobalSettings", ModEnumHelper.TabSettings.FunctionsModule, False)
            Case "REPORTDEBUG"
                ' Sending the debug report runs on its own thread and is not awaited, so the
                ' command returns at once. Exceptions inside MailToSupport are outside
                ' JobExecute's handlers.
                Dim threadMailtoSupport As New Thread(Sub() ModSendDebugMail.MailToSupport(myJob))
                threadMailtoSupport.Name = "MailToSupport"
                threadMailtoSupport.SetApartmentState(ApartmentState.STA) ' Mandatory to activate Sendkeys and Clipboard getdatafromobject.
                threadMailtoSupport.Start()
            Case Else
                Select Case UCase(myJob.Command)
                    Case "DOWNLOAD_TABLE"
                        ModPeerGroup.HandleDownloadTable(myJob)
                    Case "DOWNLOADUSERPEERGROUP"
                        Mod_Derecated.GetAndWriteUserList(myJob)
                    ' The first two command names behave the same and pass True as the last
                    ' argument. DOWNLOADDEFAULTPEERGROUP3 passes False.
                    Case "DOWNLOADDEFAULTPEERGROUP", "DOWNLOADDEFAULTPEERGROUP2"
                        ModPeerGroup.GetAndWriteDefPGConstituants(myJob, myJob.EfCodeList, myJob.myOptionString, True)
                    Case "DOWNLOADDEFAULTPEERGROUP3"
                        ModPeerGroup.GetAndWriteDefPGConstituants(myJob, myJob.EfCodeList, myJob.myOptionString, False)
                    Case "DOWNLOADINDEXCOMPONANT"
                        Mod_Derecated.GetAndWriteIndexConstituants(myJob)
                    Case "DOWNLOADTABLE"
                        Mod_Derecated.GetAndWriteTables(myJob, myJob.myOptionString)
                    ' DownloadCompanies is set on the instance TheFormMyLists returns at that
                    ' moment, and that same instance is handed to DownloadList.
                    Case "DOWNLOADMYLIST", "NEWLIST"
                        TheFormMyLists.DownloadCompanies = True
                        DownloadList(myJob, TheFormMyLists)
                    Case "DOWNLOADMYPORTFOLIO"
                        DownloadPortfolios(myJob, TheFormMyPortfolios)
                    Case "LISTINDEX"
                        DownloadList(myJob, TheFormListIndex)
                    Case "LISTPEERGROUP"
                        DownloadList(myJob, TheFormListDefaultPeergroup)
                    Case "SHOWNEWS"
                        Dim packageVersion As String = ModSettings.getPackageVersion()
                        ModSettings.PromptReleaseNotes(packageVersion)
                    Case "UPLOADLIST"
                        If (RegEfFull.isLantetixIPT()) Then
                            ModSettings.Lantetix_IPT_Notification()
                            Exit Sub
                        End If
                        ' Codes rejected by GetValidCompanyCodes block the upload. Example: 10
                        ' codes with 8 valid give a message reporting 2 invalid codes, and the
                        ' upload form does not open. It opens only when every code is valid.
                        Dim countEfCodeList = myJob.EfCodeList.Count
                        Dim validEfCodeList = ModPeerGroup.GetValidCompanyCodes(myJob.EfCodeList)
                        If (countEfCodeList > validEfCodeList.Count) Then
                            Dim message As String = String.Format("The list you're trying to upload contains {0} invalid Company Code.{1}Please use only Company Code to upload a list.", countEfCodeList - validEfCodeList.Count, vbNewLine)
                            FormMain.InvoqueIfMessageBox(message, System.Windows.MessageBoxButton.OK, "", Nothing, False)
                        Else
                            ModInit.myMainForm.InvoqueActivateOrOpenForm(TheFormUploadList.Name, myJob, False)
                        End If
                    Case "EDITQR"
                        If (FormMain.CheckFormOpen(TheEditQR)) Then
                        Else
                            FormMain.InvoqueActivateOrOpenForm(TheEditQR.Name, myJob, False)
                        End If
                    Case "ADDFIELDS", "ADDFIELDS_MENU"
                    Case "NEWQRFROMLIST", "NEWQRFROMPG", "NEWQRFROMINDEX"
                    Case "NEW_QR"
                        ' If the wizard is not already open, the job is marked as a new report
                        ' that is not being edited. A new wizard built from that job replaces the
                        ' singleton before it is opened by name.
                        If (FormMain.CheckFormOpen(TheQRWizard)) Then
                        Else
                            If (RegEfFull.isLantetixIPT()) Then
                                ModSettings.Lantetix_IPT_Notification()
                            Else
                                myJob.newReport = True
                                myJob.OnEdit = False
                                TheQRWizard = New FormQuickReportWizard(myJob, Nothing)
                                ModInit.myMainForm.InvoqueActivateOrOpenForm(TheQRWizard.Name, Nothing, False)
                            End If
                        End If
                    Case "NEW_TS"
                        If (FormMain.CheckFormOpen(TheTSWizard)) Then
                        Else
                            ' Each new time-series wizard gets a fresh option object and a
                            ' ClsTimeSeries built from the job, replacing whatever the previous
                            ' wizard held.
                            Dim myTSoption As New ClsTSOPtion
                            myJob.newReport = True
                            myJob.OnEdit = False
                            TheTSWizard = New FormTSWizard(myJob)
                            TheTSWizard.myTs = New ClsTimeSeries(myJob)
                            TheTSWizard.myTsOption = myTSoption
                            ModInit.myMainForm.InvoqueActivateOrOpenForm(TheTSWizard.Name, Nothing, False)
                        End If
                    Case "NEWTSINACTIVECELL", "NEWTSFROMPG", "NEWTSFROMINDEX"
                    Case "EDITTS"
                        If (FormMain.CheckFormOpen(TheEditTS)) Then
                        Else
                            FormMain.InvoqueActivateOrOpenForm(TheEditTS.Name, myJob, False)
                        End If
                    Case "SHOWKB"
                        System.Diagnostics.Process.Start("https://help.example/analytics-platform/latest/")
                    Case "SHOWMODELLIBRARY"
                        ' Unlike most cases, this one leaves with Return; the job is attached to
                        ' the library form before it opens.
                        If (RegEfFull.isLantetixIPT()) Then
                            ModSettings.Lantetix_IPT_Notification()
                            Return
                        End If
                        If (FormMain.CheckFormOpen(TheFormModelLibrary)) Then
                        Else
                            TheFormModelLibrary.myJob = myJob
                            ModInit.myMainForm.InvoqueActivateOrOpenForm(TheFormModelLibrary.Name, myJob, False)
                        End If
                    Case "SHOWCHAINS"
                        If (FormMain.CheckFormOpen(TheFormChains)) Then
                        Else
                            TheFormChains.myJob = myJob
                            ModInit.myMainForm.InvoqueActivateOrOpenForm(TheFormChains.Name, myJob, False)
                        End If
                    Case "TRIGERMODELPOSTTREATMENT"

                    Case "ENDREFRESHACTIVEWB"
                    Case "REFRESHACTIVEWB"
                    ' An unknown command reports internal error 5324 and then throws a
                    ' ClsSydatixException, which the JobExecute command handler shows as a tray
                    ' notification.
                    Case Else
                        ModCommon.EfInternalError(5324, "", True)
                        Throw New ClsSydatixException(False, "5324 XML : Unknown Command.")
                End Select
        End Select
    End Sub


#End Region

#Region " Check for __updates "

    ''' <summary>
    ''' Runs only when the user profile asks for an update check at startup and AppFolder reports
    ''' that exe mode. AppUpdateAsync(False) runs on a thread-pool task that is not awaited, so the
    ''' caller returns at once and no exception from the task is seen here.
    ''' </summary>
    Public Sub CheckForUpdate()
        If (ModInit.UserProfile.CheckUpdateAtStartUp And AppFolder.ContextExeMode = AppFolder.ExeMode.Squirrel) Then
            Dim checkUpdates As New Task(Sub()
                                             Program.AppUpdateAsync(False)
                                         End Sub)
            checkUpdates.Start()
        End If

    End Sub

#End Region

#Region " Download Lists, PeerGroups, User PeerGroups "

    ''' <summary>
    ''' The RegEfFull IPT check blocks this with a notification. If the form is not open, its
    ''' singleton property is set to Nothing so the next read makes a new instance, and the form is
    ''' then opened by the passed form's Name. A form type missing from the Select keeps its
    ''' singleton. The ByRef parameters are never reassigned.
    ''' </summary>
    Public Sub DownloadList(ByRef myJob As ClsJob, ByRef formList As Form)
        If (RegEfFull.isLantetixIPT()) Then
            ModSettings.Lantetix_IPT_Notification()
            Return
        End If
        If (FormMain.CheckFormOpen(formList)) Then
        Else
            Select Case formList.Name
                Case FormListDefaultPeergroup.Name
                    TheFormListDefaultPeergroup = Nothing
                Case FormListIndex.Name
                    TheFormListIndex = Nothing
                Case FormMyLists.Name
                    TheFormMyLists = Nothing
            End Select
            ModInit.myMainForm.InvoqueActivateOrOpenForm(formList.Name, myJob, False)
        End If

    End Sub

    ''' <summary>
    ''' Connects the time-series server first when it is not connected. The form handling matches
    ''' DownloadList, but there is no IPT check.
    ''' </summary>
    Private Sub DownloadPortfolios(ByRef myJob As ClsJob, ByRef myForm As Form)
        If (Not ClsManageLantetixTS.Instance.IsLantetixConnected()) Then
            ClsManageLantetixTS.Instance.ConnectServer(True)
        End If
        If (FormMain.CheckFormOpen(myForm)) Then
        Else
            Select Case myForm.Name
                Case FormListDefaultPeergroup.Name
                    TheFormListDefaultPeergroup = Nothing
                Case FormListIndex.Name
                    TheFormListIndex = Nothing
                Case FormMyPortfolios.Name
                    TheFormMyPortfolios = Nothing
            End Select
            ModInit.myMainForm.InvoqueActivateOrOpenForm(myForm.Name, myJob, False)
        End If

    End Sub

    ' Download List Until End.
    Public Sub LaunchDownloadListEndThead(myJob As ClsJob, typeList As String, listName As String)
        ' The new thread is foreground by default, so the caller returns at once and the download
        ' runs on its own.
        Dim ListThread = New Thread(Sub() DownloadListEndProcess(myJob, typeList, listName))
        ListThread.Name = "Download List Thread "
        ListThread.Start()
    End Sub

    ''' <summary>
    ''' Writes the codes of a downloaded list to the workbook. A layout of None becomes RowBased for
    ''' code-only downloads and ColBased otherwise. The table is then written straight to cells or
    ''' through the output path plus the post macro. Exceptions are only logged, so StopProgressBar
    ''' runs on both paths.
    ''' </summary>
    Private Sub DownloadListEndProcess(myJob As ClsJob, typeList As String, listName As String)
        ModCircleBar.StartProgressBar(myJob)
        Try
            If (myJob.WideCompanyFmt = ClsJob.OutputLayout.None) Then
                myJob.WideCompanyFmt = If(myJob.EfCodeDldOnly, ClsJob.OutputLayout.RowBased, ClsJob.OutputLayout.ColBased)
            End If
            If (myJob.EfCodeDldOnly = True) Then   ' Fix 2626
                ' Code-only downloads are written without a title.
                myJob.SetTitle = False
            End If
            Dim myTable As Object = ModPeerGroup.fillInstrumentsOutputTable(myJob, myJob.EfCodeList, typeList, listName)

            If (myJob.DirectExcelUpdate) Then
                ModXlUpdateCells.ExcelUpdateCell(myJob, myTable)
            Else
                ModPeerGroup.OutputWritePG2(myJob, myTable, "")
                ModExcelApp.LaunchPostMarco(myJob)
            End If

            ' Holds this thread 2000 ms after writing, before the progress bar stops.
            ModInit.Sleep(2000)
        Catch ex As Exception
            Log.Error("DownloadListEndProcess", ex)
        End Try
        ModCircleBar.StopProgressBar(Nothing)
    End Sub

#End Region

#Region " XML file "
    ''' <summary>
    ''' The file name is taken from the last backslash on, backslash included. Example:
    ''' "C:\in\a.xml" gives "\a.xml", which is appended to the archive folder. An archived file of
    ''' the same name is deleted first because MoveFile fails when the target exists. A path with no
    ''' backslash makes Mid throw; this and any other failure is logged and reported.
    ''' </summary>
    Public Sub DeleteAndArchiveIndirFile(inFile As String)
        Dim del As Boolean = True
        Try
            Dim toFile As String = AppFolder.getFolder(AppFolder.folderTags.ArchiveFolder) & Mid(inFile, InStrRev(inFile, "\"))
            If (My.Computer.FileSystem.FileExists(toFile)) Then
                My.Computer.FileSystem.DeleteFile(toFile)
            End If
            My.Computer.FileSystem.MoveFile(inFile, toFile)
        Catch ex As Exception
            Log.Error("CleanXmlFile", ex)
            ModCommon.EfInternalError(4322, ex.Message, True)
        End Try
    End Sub


    ''' <summary>
    ''' Same target rule as DeleteAndArchiveIndirFile, but the source file is copied and kept. There
    ''' is no Try, so failures reach the caller.
    ''' </summary>
    Public Sub CopyToIndirOld(myFile As String)
        Dim del As Boolean = True
        Dim toFile As String = AppFolder.getFolder(AppFolder.folderTags.ArchiveFolder) & Mid(myFile, InStrRev(myFile, "\"))

        If (My.Computer.FileSystem.FileExists(toFile)) Then
            My.Computer.FileSystem.DeleteFile(toFile)
        End If
        My.Computer.FileSystem.CopyFile(myFile, toFile)

    End Sub

    ''' <summary>
    ''' Moves the file into the folder for the given tag, replacing a file of the same name there.
    ''' Failures reach the caller.
    ''' </summary>
    Public Sub MoveFileToFolder(myFile As String, tag As AppFolder.folderTags)
        Dim toFile As String = AppFolder.getFolder(tag) & Mid(myFile, InStrRev(myFile, "\"))

        If (My.Computer.FileSystem.FileExists(toFile)) Then
            My.Computer.FileSystem.DeleteFile(toFile)
        End If
        My.Computer.FileSystem.MoveFile(myFile, toFile)

    End Sub

    ''' <summary>
    ''' Deletes the top-level .xml and then the .json files in the input folder, leaving subfolders
    ''' alone. Each delete has its own Try, so one locked file is logged and skipped without
    ''' stopping the rest.
    ''' </summary>
    Public Sub CleanIndirDirectory()
        For Each fileName As String In My.Computer.FileSystem.GetFiles(AppFolder.getFolder(AppFolder.folderTags.InDirFolder),
                FileIO.SearchOption.SearchTopLevelOnly, "*.xml"
            )
            Try
                My.Computer.FileSystem.DeleteFile(fileName)
            Catch ex As Exception
                Log.Error("CleanIndirDirectory", ex)
            End Try
        Next fileName
        For Each fileName As String In My.Computer.FileSystem.GetFiles(AppFolder.getFolder(AppFolder.folderTags.InDirFolder),
                FileIO.SearchOption.SearchTopLevelOnly, "*.json"
            )
            Try
                My.Computer.FileSystem.DeleteFile(fileName)
            Catch ex As Exception
                Log.Error("CleanIndirDirectory", ex)
            End Try
        Next fileName
    End Sub

#End Region

#Region " Close application "

    ''' <summary>
    ''' Cleanup runs in a fixed order: restore the add-in setting, stop background tasks, remove
    ''' workers, reset socket IDs, stop the socket server, close the browser. An exception skips the
    ''' remaining steps, but logging, disposing the tray icon and Environment.Exit(0) still run.
    ''' Exit ends the process even with foreground threads still running.
    ''' </summary>
    Public Sub CloseApp()
        Try
            If (ModSettings.IESkypeAddinAsBeenDisabled) Then
                ModSettings.EnableIESkypeAddin()
            End If

            ModBackGroundTasks.StopBackGroundTasks()
            ModThreadQueue.DeleteWorkers()
            ' Clean SocketID List
            ModInit.ResetAllSID(False)
            ModInit.StopSocketServer()
            Mod_WebQuery.CloseIe()
        Catch ex As Exception
            Log.Error("CloseApp", ex)
        End Try
        Log.Info("======> FenraLin Application Closed ! <======")
        ModInit.myMainForm.NotifyIcon.Dispose()
        System.Environment.Exit(0)
    End Sub

#End Region

#Region " Refresh Notifyicon"
    ''' <summary>
    ''' Switches between -1 and 0 on each busy refresh, so repeated calls alternate two icons.
    ''' </summary>
    Private IconIdToDisplay As Integer = -1
    ''' <summary>
    ''' Sets the tray icon and text from three states: offline (status -1), busy (ActiveJob &gt; 0),
    ''' and online otherwise. Example: with 2 jobs running and 5 pending queries, the text ends in
    ''' "Busy (5)" and the icon alternates on each call. Errors are logged at Info level.
    ''' </summary>
    Public Sub RefreshNotifyIconStatus()
        Try
            If (Mod_WebQuery.InternetStatus = -1) Then
                ModInit.myMainForm.NotifyIcon.Icon = BitmapExtension.getResourcesIcon("NEW_ICONE_32_E")
                ModInit.myMainForm.NotifyIcon.Text = "Lantetix Excel Add-in - Offline (No internet access!)"
            Else
                If (ActiveJob > 0) Then
                    ModInit.myMainForm.NotifyIcon.Text = "Lantetix Excel Add-in - Busy (" & ModBackGroundTasks.GetNumOfPendingQueries() & ")"
                    If (IconIdToDisplay = -1) Then
                        ModInit.myMainForm.NotifyIcon.Icon = BitmapExtension.getResourcesIcon("app")
                        IconIdToDisplay = 0
                    Else
                        ModInit.myMainForm.NotifyIcon.Icon = BitmapExtension.getResourcesIcon("logo_xl_inverse_ConvertImage")
                        IconIdToDisplay = -1
                    End If
                Else
                    ModInit.myMainForm.NotifyIcon.Icon = BitmapExtension.getResourcesIcon("app")
                    ModInit.myMainForm.NotifyIcon.Text = "Lantetix Excel Add-in - Online"
                End If
            End If
        Catch ex As Exception
            Log.Info(ex)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Only ClsSydatixException is caught here. When DisplayError is False, the user sees the
    ''' default message.
    ''' </summary>
    Public Sub EndQrThread(myJob As ClsJob, ByVal myQr As ClsQuickReport, ByVal myResult As System.Windows.Forms.DialogResult)
        ' GetData has to succeed before OutputWrite2 runs; if either throws, nothing more is
        ' written and the job's output is cancelled with the message. The myResult parameter is
        ' not read here.
        ModCircleBar.StartProgressBar(myJob)
        ' Get Backend Data 
        ' Write Data to the worksheet
        Try
            myQr.GetData()
            myQr.OutputWrite2(myJob)
        Catch ex As ClsSydatixException
            Log.Error("EndQrThread", ex)
            If (Not ex.DisplayError) Then
                ex = New ClsSydatixException(ClsSydatixException.ErrId.DefaultValue)
            End If
            myJob.OutputCancel(ex.Message, True)
        End Try
        ModCircleBar.StopProgressBar(Nothing)
    End Sub

    Public Sub CancelJobThread(myJob As ClsJob)
        ' Cancels the job's output with an empty message and False, the same silent cancel
        ' JobExecute uses when a QR or TS thread fails.
        myJob.OutputCancel("", False)
    End Sub

    ''' <summary>
    ''' If the field wizard is not open, a new one replaces the singleton, marked not initialized,
    ''' given the job and with an empty field list. It is opened before a fresh ClsQuickReport adds
    ''' the fields for the job.
    ''' </summary>
    Public Sub OldAddField(myJob As ClsJob, Optional addField As Boolean = False)

        If (FormMain.CheckFormOpen(TheAddField)) Then
        Else
            Dim myQr As New ClsQuickReport

            TheAddField = New FormFieldWizard
            TheAddField.InitCompleted = False
            TheAddField.myJob = myJob
            TheAddField.lstSelectField.Items.Clear()
            FormMain.InvoqueActivateOrOpenForm(TheAddField.Name, myJob, False)
            myQr.AddFields(myJob, addField)
        End If

    End Sub

    ''' <summary>
    ''' A shared Random seeded once when the module initializes.
    ''' </summary>
    Public RandonT As New System.Random()
    ''' <summary>
    ''' InvariantCulture is read-only. The clone can be changed without touching the shared
    ''' invariant instance.
    ''' </summary>
    Public ciClone As CultureInfo = CType(CultureInfo.InvariantCulture.Clone(), CultureInfo)

    ''' <summary>
    ''' The Quick Report formats 1 to 6 (ClsQrOption.QrFormatReport); ClsQuickReport.FillQrLists
    ''' builds the rows and columns of each.
    ''' </summary>
    Public Enum QR_FORMAT
        ''' <summary>
        ''' Odd values are the column layouts and even values the row layouts of each B, Q and F
        ''' pair.
        ''' </summary>
        QR_B_Column = 1
        QR_B_Row = 2
        QR_Q_column = 3
        QR_Q_Row = 4
        QR_F_Column = 5
        QR_F_Row = 6
    End Enum

End Module
