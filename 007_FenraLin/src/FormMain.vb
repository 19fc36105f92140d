' Hosts the tray application from a main form that stays hidden. On load it registers itself as
' the shared main form, refreshes the notify icon and internet status, starts the background work,
' and then minimizes and hides itself. Other code opens windows through InvoqueActivateOrOpenForm,
' which queues ActivateOpenForm on this form's thread so that a form is either brought forward or
' created and shown by name. InvoqueIfMessageBox marshals message boxes the same way but waits for
' the answer. Tray menu handlers open About, settings, help and support mail, and a user close
' only minimizes the form.
Imports System.Windows
Imports INIFileParser
Imports Lantetix.Excel.Common.Utils
Imports Lantetix.Excel.Common.View
Imports log4net

Public Class FormMain
    Private Shared ReadOnly Log As ILog = LogManager.GetLogger("FormMain")

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' myMainForm must be set before anything calls InvoqueActivateOrOpenForm or
        ' InvoqueIfMessageBox, because both marshal their work through it.
        myMainForm = Me

        ' Cleared at start-up; QueryFlush_Click is what sets it to True.
        CancelPending = False
        Log.Info("MainForm_Load")

        'Init Notifyicon
        RefreshNotifyIconStatus()

        'Start BackGrond Tasks
        StartBackGroundTasks()

        RefreshInternetStatus()
        ExcelWrapper.StatisticExcelReset()

        ' The form is minimized and then hidden, so only the notify icon stays visible; any
        ' failure here is only logged.
        Try
            ShowInTaskbar = True
            WindowState = FormWindowState.Minimized

            Hide()
        Catch ex As Exception
            Log.Info(ex)
        End Try

        ' The IE/Skype add-in is turned off for every connection mode except SOCKET_IE_SKYPE.
        If UserProfile.ConnectionMode <> eConnectionMode.SOCKET_IE_SKYPE Then
            DisableIESkypeAddin()
        End If

        ' The worker's DoWork handler only names its own thread.
        bgWorkerXML.RunWorkerAsync()
        Call CheckForUpdate()
        ' Set last, after setup. From here on, touching controls from another thread raises an
        ' exception, which is why callers go through BeginInvoke.
        Control.CheckForIllegalCrossThreadCalls = True
    End Sub

    ''' <summary>
    ''' Returns True only when a form with the same name is found by GetFormByName and is visible,
    ''' and in that case it also queues its activation. A Nothing argument or a hidden form gives
    ''' False, and callers such as About_Click then open a new one.
    ''' </summary>
    Public Function CheckFormOpen(myForm As Form) As Boolean

        If myForm Is Nothing Then
            Return False
        End If

        ' The parameter is replaced by the live instance found by name, so the visibility check
        ' applies to that instance rather than to the object passed in.
        myForm = GetFormByName(myForm.Name)

        If myForm Is Nothing Then
            Return False
        End If

        If myForm.Visible = False Then
            Return False
        End If

        myMainForm.InvoqueActivateOrOpenForm(myForm.Name, Nothing, True)
        Return True
    End Function

    Public Sub InvoqueActivateOrOpenForm(myFormName As String, myJob As Object, Optional ByVal toActivate As Boolean = False)

        Try
            ' Returns at once; ActivateOpenForm runs later on the form's thread. Exceptions from
            ' BeginInvoke are swallowed, so the caller never sees a failure.
            myMainForm.BeginInvoke(New Action(Of String, Object, Boolean)(AddressOf ActivateOpenForm), myFormName, myJob, toActivate)
        Catch ex As Exception

        End Try

    End Sub

    Public Delegate Function myDelegate(ByVal msg As String, buttonStyle As MessageBoxButton, linkHelp As String, buttonContent As String, showErrorLog As Boolean) As MessageReport

    ''' <summary>
    ''' Returns Nothing for users who are not Excel users. On the thread named "Main Thread" the box
    ''' is shown directly. From any other thread, DelegateIfMessageBox is queued on the form's
    ''' thread and the caller blocks until it finishes. Exceptions are swallowed.
    ''' </summary>
    Public Function InvoqueIfMessageBox(msg As String, Optional buttonStyle As MessageBoxButton = MessageBoxButton.OK, Optional linkHelp As String = "", Optional buttonContent As String = Nothing, Optional showErrorLog As Boolean = False) As MessageReport

        Dim res As MessageReport
        If UserProfile.IsExcelUser = False Then
            Return Nothing
        End If

        Try
            If StringExtension.EqualsIgnoreCase(System.Threading.Thread.CurrentThread.Name, "Main Thread") = True Then
                res = New IfMessageBox().ShowMessage(msg, buttonStyle, linkHelp, buttonContent, showErrorLog, False)
            Else
                Dim res1 As IAsyncResult = myMainForm.BeginInvoke(New myDelegate(AddressOf DelegateIfMessageBox), msg, buttonStyle, linkHelp, buttonContent, showErrorLog)
                ' Polls every 10 ms until the queued call completes. This blocks only the calling
                ' thread, so the form's thread stays free to show the box.
                While Not res1.IsCompleted
                    System.Threading.Thread.Sleep(10)
                End While
                ' EndInvoke returns the MessageReport produced by DelegateIfMessageBox as an
                ' Object, which is then cast back.
                Dim res2 As Object = myMainForm.EndInvoke(res1)
                res = CType(res2, MessageReport)
            End If
        Catch ex As Exception

        End Try
        Return res

    End Function

    Public Function DelegateIfMessageBox(msg As String, buttonStyle As MessageBoxButton, linkHelp As String, buttonContent As String, showErrorLog As Boolean) As MessageReport

        Dim res As MessageReport = New IfMessageBox().ShowMessage(msg, buttonStyle, linkHelp, buttonContent, showErrorLog, False)
        Return res

    End Function

    ''' <summary>
    ''' Works in two modes. When ToActivate is True it only brings an existing visible form forward
    ''' and never creates one. Otherwise it picks a branch by name and shows either a WPF window or
    ''' a WinForms form bound to the job.
    ''' </summary>
    Public Sub ActivateOpenForm(myFormName As String, myJob As Object, ToActivate As Boolean)

        If ToActivate = True Then
            ' While a WPF window is open, the progress bar is stopped and nothing is activated.
            If ClsWpfThread.HasOpenWF() = True Then
                StopProgressBar(Nothing)
                Exit Sub
            End If
            ' Names held in FormSet are left alone in activate mode.
            If FormSet.Contains(myFormName) Then
                Exit Sub
            End If
            Dim myFormToActivate As Form = GetFormByName(myFormName)
            If IsNothing(myFormToActivate) Then
                Exit Sub
            End If
            If myFormToActivate.Visible = False Then
                Exit Sub
            End If
            ' A minimized or maximized form is restored to Normal and made top-level before
            ' Activate, so it actually comes to the front.
            If myFormToActivate.WindowState <> FormWindowState.Normal Then
                myFormToActivate.WindowState = FormWindowState.Normal
            End If
            If myFormToActivate.TopLevel = False Then myFormToActivate.TopLevel = True
            StopProgressBar(Nothing)
            myFormToActivate.Activate()
            Exit Sub
        End If

        'Wpf Forms 
        If myFormName = "GlobalSettings" Then
            ClsWpfThread.InvokeActivateOrOpenWPF(myFormName, myJob)
            StopProgressBar(Nothing)
            Exit Sub
        End If

        If myFormName = "TheLaunchTerminalPopup" Then
            ClsWpfThread.InvokeActivateOrOpenWPF(myFormName, myJob)
            StopProgressBar(Nothing)
            Exit Sub
        End If

        'Wf Forms
        If myFormName = "FormProgressBarCircle" Then
            ' The single progress-bar instance is reused: it gets the new job, its pending close
            ' request is cleared, and it is restarted. It is skipped entirely when the profile
            ' hides progress bars.
            If UserProfile.ProgressBarVisible = False Then Exit Sub
            myFormProgressBarCircle.myJob = DirectCast(myJob, ClsJob)
            myFormProgressBarCircle.ChangeRequestClose(False)
            myFormProgressBarCircle.Restart()
            myFormProgressBarCircle.Show()

        ElseIf myFormName = FormAbout.Name Then
            ' Most branches stop the progress bar first so the spinner does not stay over the
            ' newly opened window.
            StopProgressBar(Nothing)
            FormAbout.Show()

        ElseIf myFormName = TheQRWizard.Name Then
            StopProgressBar(Nothing)
            TheQRWizard.Show()

        ElseIf myFormName = TheTSWizard.Name Then
            StopProgressBar(Nothing)
            TheTSWizard.Show()

        ElseIf myFormName = TheFormMyLists.Name Then
            StopProgressBar(Nothing)
            ' List, portfolio, upload, index, peer-group, model-library and chain forms are
            ' recreated on every call with the job attached. About, the wizards, the field wizard
            ' and code lookup reuse an existing instance instead.
            TheFormMyLists = New FormMyLists
            TheFormMyLists.myJob = DirectCast(myJob, ClsJob)
            TheFormMyLists.Show()

        ElseIf myFormName = TheFormMyPortfolios.Name Then
            StopProgressBar(Nothing)
            TheFormMyPortfolios = New FormMyPortfolios
            TheFormMyPortfolios.myJob = DirectCast(myJob, ClsJob)
            TheFormMyPortfolios.Show()

        ElseIf myFormName = TheFormUploadPortfolio.Name Then
            StopProgressBar(Nothing)
            TheFormUploadPortfolio = New FormUploadPortfolio
            ' Reset before Show so that every new upload form starts with InitCompleted set to
            ' False.
            TheFormUploadPortfolio.InitCompleted = False
            TheFormUploadPortfolio.myJob = DirectCast(myJob, ClsJob)
            TheFormUploadPortfolio.Show()

        ElseIf myFormName = FormListIndex.Name Then
            StopProgressBar(Nothing)
            TheFormListIndex = New FormListIndex
            TheFormListIndex.myJob = DirectCast(myJob, ClsJob)
            TheFormListIndex.Show()

        ElseIf myFormName = TheFormUploadList.Name Then
            StopProgressBar(Nothing)
            TheFormUploadList = New FormUploadList
            TheFormUploadList.InitCompleted = False
            TheFormUploadList.myJob = DirectCast(myJob, ClsJob)
            TheFormUploadList.Show()

        ElseIf myFormName = FormListDefaultPeergroup.Name Then
            StopProgressBar(Nothing)
            TheFormListDefaultPeergroup = New FormListDefaultPeergroup
            TheFormListDefaultPeergroup.myJob = DirectCast(myJob, ClsJob)
            TheFormListDefaultPeergroup.Show()

        ElseIf myFormName = FormEditQr.Name Then
            Dim theQr As New ClsQuickReport()
            Dim theQrOption As New ClsQrOption()
            TheEditQR = New FormEditQr()


            'Init the QR Option with OptionString  Exp !r=p;app=b;filter=pp;url=yp
            theQrOption.SetGeneralOption(myJob.myOptionString)
            TheEditQR.QrOption = theQrOption
            TheEditQR.myJob = DirectCast(myJob, ClsJob)
            TheEditQR.MyQr = theQr
            TheEditQR.FromFieldWizard = False
            TheEditQR.InitCompleted = False
            ' In this branch the progress bar is stopped only after the editor is fully
            ' configured.
            StopProgressBar(Nothing)
            TheEditQR.Show()

        ElseIf myFormName = "FormTS" Then
            StopProgressBar(Nothing)

            'TS forms
            Dim tsOption As New ClsTSOPtion
            tsOption.SetGeneralOption(myJob.myOptionString)
            TheEditTS = New FormTS
            TheEditTS.myJob = DirectCast(myJob, ClsJob)
            TheEditTS.TSOptions = tsOption
            TheEditTS.EditTS = True
            TheEditTS.Show()
        ElseIf myFormName = FormFieldWizard.Name Then
            StopProgressBar(Nothing)
            TheAddField.Show()
        ElseIf myFormName = FormModelLibrary.Name Then
            StopProgressBar(Nothing)
            ' The model library collection is loaded before the form is constructed.
            GetModelLibraryCol()
            TheFormModelLibrary = New FormModelLibrary()
            TheFormModelLibrary.myJob = DirectCast(myJob, ClsJob)
            TheFormModelLibrary.Show()

        ElseIf myFormName = FormChainList.Name Then
            StopProgressBar(Nothing)
            TheFormChains = New FormChainList()
            TheFormChains.myJob = DirectCast(myJob, ClsJob)
            TheFormChains.Show()
        ElseIf myFormName = FormCodeLookUp.Name Then
            StopProgressBar(Nothing)
            ' The shared code-lookup instance is reset to InitCompleted False and ModeGuess False
            ' before it is reused for a new job.
            TheFormCodeLookUp.InitCompleted = False
            TheFormCodeLookUp.ModeGuess = False
            TheFormCodeLookUp.myJob = DirectCast(myJob, ClsJob)
            TheFormCodeLookUp.Show()
        End If
    End Sub

    ''' <summary>
    ''' Starts the terminal by creating its COM object late-bound and then waits 2 seconds. If
    ''' creation fails, it logs the error and shows a 3-second tray notice asking the user to start
    ''' the terminal manually. The Finally block releases the object with RCO whenever it was
    ''' created.
    ''' </summary>
    Public Sub InfoUserLaunchTerminal()


        Dim xmlApp As Object = Nothing

        Try

            xmlApp = CreateObject("Ontrade.LantetixApplication")
            ModInit.Sleep(2000)

        Catch ex As Exception
            Log.Error("TestIsPartner", ex)
            ShowNotifyError("Please start manually your Lantetix Professional Terminal, and try again.", 3000)

            Exit Sub
        Finally
            If Not (IsNothing(xmlApp)) Then
                RCO(xmlApp)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Sets CancelPending, then empties XmlFilesQueue by passing each item to ConvertXmlToJOB with
    ''' True. After that it dequeues every job in JobsQueue and marks each one Canceled.
    ''' </summary>
    Public Sub QueryFlush_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        CancelPending = True

        While XmlFilesQueue.Count <> 0
            Log.Debug("----------------------FormMain lock in-------------------------->>> SyncLock RequestList")
            Dim myReceivedData As String = CStr(XmlFilesQueue.Dequeue())
            Log.Debug("<<<<-----------------FormMain lock out----------------------------- SyncLock RequestList")

            ClsXml.ConvertXmlToJOB(myReceivedData, True)
        End While

        Log.Debug("--------------FormMain lock in-------------------------------->>> SyncLock ListJob")

        While JobsQueue.Count <> 0
            Dim JobToCancel As ClsJob = DirectCast(JobsQueue.Dequeue(), ClsJob)
            JobToCancel.Canceled = True
        End While


        Log.Debug("<<<<----------FormMain lock out----------------------------------------------- SyncLock ListJob")

    End Sub

    Private Sub bgWorkerXML_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgWorkerXML.DoWork
        ' The random suffix from RandonT gives each worker thread its own name.
        Program.SetThreadName("BackGroundWorker_" & RandonT.Next)
    End Sub

    ''' <summary>
    ''' Display the About box
    ''' </summary>
    Private Sub About_Click(sender As System.Object, e As System.EventArgs) Handles About.Click, Title.Click

        ' When the About box is already visible, CheckFormOpen has already queued its activation.
        If CheckFormOpen(FormAbout) Then
            Exit Sub
        End If

        myMainForm.InvoqueActivateOrOpenForm(FormAbout.Name, Nothing)

    End Sub

    ''' <summary>
    ''' Display the Setting
    ''' </summary>
    Private Sub Setting_Click(sender As System.Object, e As System.EventArgs) Handles Settings.Click

        ' The settings tab to open is passed as the job argument, so the window opens on the
        ' DataEngine tab.
        myMainForm.InvoqueActivateOrOpenForm(myGlobalSettings.Name, ModEnumHelper.TabSettings.DataEngine)


    End Sub

    ''' <summary>
    ''' Mail log
    ''' </summary>
    Private Sub SendReport_Click(sender As System.Object, e As System.EventArgs) Handles SendReport.Click

        ' MailToSupport runs on its own thread, so the tray menu handler returns immediately.
        ExecuteAction(Sub() MailToSupport(Nothing))

    End Sub

    ''' <summary>
    ''' Open Help Center
    ''' </summary>
    Private Sub OpenHelp_Click(sender As System.Object, e As System.EventArgs) Handles HelpLink.Click

        ' Process.Start with a URL opens it through the shell, which uses the default browser.
        System.Diagnostics.Process.Start("https://helpcenter.example/excel-add-in/latest/")

    End Sub

    ''' <summary>
    ''' Close Lantetix Excel Addin
    ''' </summary>
    Private Sub Close_Click(sender As System.Object, e As System.EventArgs) Handles Close.Click

        CloseApp()

    End Sub

    ''' <summary>
    ''' The new thread is set to STA because COM and UI work on it needs a single-threaded
    ''' apartment. The fixed name identifies it among threads.
    ''' </summary>
    Private Sub ExecuteAction(ByVal start As System.Threading.ThreadStart)

        Dim threadaction As System.Threading.Thread

        threadaction = New System.Threading.Thread(start)
        threadaction.SetApartmentState(System.Threading.ApartmentState.STA)
        threadaction.Name = "myContextThreadAction"
        threadaction.Start()

    End Sub

    Private Sub FormMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Only a user close, such as the X button or Alt+F4, becomes a minimize. Other close
        ' reasons, such as Windows shutdown or an application exit, go through.
        If e.CloseReason = CloseReason.UserClosing Then
            WindowState = FormWindowState.Minimized
            e.Cancel = True
        End If
    End Sub

    Private Sub FormMain_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        Try
            ' Any activation that leaves the form restored minimizes and hides it again, so the
            ' main form never stays on screen.
            If WindowState <> FormWindowState.Minimized Then
                WindowState = FormWindowState.Minimized
                Hide()
            End If
        Catch ex As Exception
            Log.Info(ex)
        End Try

    End Sub


End Class
