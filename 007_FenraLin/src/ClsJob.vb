' Holds the settings of one job launched from a workbook cell (mode, file, sheet, cell, option
' string, column and row lists) and runs it. Each Main method reads myOptionString, ColumnsList,
' RowsList or EfCodeList, so the caller must fill them first. MainQRThread turns the lists into a
' deduplicated field list and a company list, then hands them to a ClsQuickReport that fetches and
' writes data. The edit methods open wizard forms with OnEdit set, and the time-series methods
' drive ClsTimeSeries. MainGNThread shows the code-generation dialog. OutputCancel writes a cancel
' or error file next to Outputfile and triggers Excel.
Imports System.Globalization
Imports System.Threading
Imports log4net
Imports Newtonsoft.Json.Linq
Imports Lantetix.Excel.Common.Business

Public Class ClsJob
    Private Shared ReadOnly Log As ILog = LogManager.GetLogger("ClsJob")

    ''' <summary>
    ''' Enumération des différents format possible
    ''' </summary>
    Public Enum OutputDateFmt
        XL1900
        ISO
        SystemDate
    End Enum

    ''' <summary>
    ''' Aliases share the values of the base members, so RowBased, Narrow and Code are all 1, and
    ''' ColBased, Wide and All are all 3; no code can tell the aliases apart.
    ''' </summary>
    Public Enum OutputLayout
        None
        Code
        Name
        All
        ' Names of the download jobs' defaults: codes alone in one column, or every column.
        RowBased = Code
        ColBased = All
        Narrow = Code
        Wide = All
    End Enum

    'Commun
    Public Mode As String
    Public StartTime As DateTime
    Public hWnd As String
    Public HWndHiddenXls As String
    Public ExcelVersion As Integer
    Public File As String
    Public Path As String
    Public Sheet As String
    Public Cell As String 'cellule de lancement
    Public Col As Integer 'numero de col d'ëxécution du job
    'QR
    Public SetTitle As Boolean
    ''' <summary>
    ''' Only SetDateFmt changes this value, and ConvertDate reads it; a job left untouched outputs
    ''' ISO.
    ''' </summary>
    Private OutputDateFormat As OutputDateFmt = OutputDateFmt.ISO
    Public PostTreatmantXlMacro As String
    Public typeRequest As String 'NEW
    Public newReport As Boolean 'NEW
    Public DirectExcelUpdate As Boolean
    Public Timeout As Integer
    'TimeSeries
    Public NbTronc As Integer
    Public callBack As String

    Public Outputfile As String = ""
    ''' <summary>
    ''' The constructor pushes this value into the settings store, so every new job resets the
    ''' stored list separator to "@".
    ''' </summary>
    Public OutputListSeparator As String = "@"
    Public OutputDecimalSeparator As String

    'Refresh
    Public Command As String 'New
    Public syncCommand As Boolean
    Public syncCommandSuccess As Boolean 'New
    Public CodeLookUpEndJob As Boolean
    Public InstrumentType As String 'NEW EfColdLookupId
    Public interativeCommand As Boolean 'New
    'Wide Company Format
    Public WideCompanyFmt As OutputLayout
    Public Table As String 'NEW Used for Thomson Reuters
    ''' <summary>
    ''' A Collection added to without keys, so the same code can appear more than once when it is on
    ''' both a column and a row.
    ''' </summary>
    Public EfCodeList As New Collection
    Public EfCodeDldOnly As Boolean

    Public ColumnsList As New Collection
    Public RowsList As New Collection
    Public myOptionString As String = ""
    'Screening E&C Report or Generate Look Up Code
    Public PortfolioName As String
    Public PortfolioFile As JObject
    Public Canceled As Boolean
    Public Counter As Integer
    Public WorkBookID As Integer
    Public DownloadFile As String
    Public OnEdit As Boolean = False

    ''' <summary>
    ''' myCounter is ByRef, so the caller's counter advances and each job takes the next number: a
    ''' counter of 4 gives this job Counter 5 and leaves the caller with 5. The decimal separator is
    ''' taken from the current culture at construction time.
    ''' </summary>
    Sub New(ByRef myCounter As Integer, myMode As String)
        RegEfFull.SetSettingValue("EfSettingsListSeparator", Me.OutputListSeparator)
        Me.OutputDecimalSeparator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        Me.StartTime = Now

        Me.SetTitle = True

        myCounter = myCounter + 1
        Me.Counter = myCounter
        Me.Mode = myMode
        Me.WorkBookID = 0
        Me.Canceled = False
        Me.DownloadFile = ""

        Me.newReport = False
        Me.syncCommand = False
        Me.interativeCommand = True
        Me.WideCompanyFmt = OutputLayout.None
        Me.syncCommand = False
        Me.syncCommandSuccess = True
        Me.CodeLookUpEndJob = False
        Me.DirectExcelUpdate = True
        Me.Timeout = 0
    End Sub

    Public Sub MainQRThread()
        ' On IPT setups the job only shows the notification and returns without building a report.
        If RegEfFull.isLantetixIPT() Then
            Lantetix_IPT_Notification()
            Return
        End If

        Dim QrUpdate = New ClsQuickReport()
        QrUpdate.SetOption(Me.myOptionString)

        ' Only formats 1 to 6 and 100 are accepted; any other value throws before any list or data
        ' work starts.
        If QrUpdate.QrOptions.QrFormatReport <> 1 _
            AndAlso QrUpdate.QrOptions.QrFormatReport <> 2 _
            AndAlso QrUpdate.QrOptions.QrFormatReport <> 3 _
            AndAlso QrUpdate.QrOptions.QrFormatReport <> 4 _
            AndAlso QrUpdate.QrOptions.QrFormatReport <> 5 _
            AndAlso QrUpdate.QrOptions.QrFormatReport <> 6 _
            AndAlso QrUpdate.QrOptions.QrFormatReport <> 100 Then
            Throw New Exception("ERROR : Unknown format of QuickReport")
        End If

        ' The code list is rebuilt from scratch so it holds only codes found on this run's columns
        ' and rows.
        Me.EfCodeList = New Collection
        QrUpdate.ResetCollection()
        Dim myColumn As QR_STRUCT
        For Each myColumn In ColumnsList
            Try
                If Not IsNothing(myColumn.EfCode) Then
                    Me.EfCodeList.Add(myColumn.EfCode)
                End If
                ' A column is skipped for field purposes only when both FieldID and Refresh are
                ' Nothing.
                If Not (IsNothing(myColumn.FieldID) AndAlso IsNothing(myColumn.Refresh)) Then
                    If Not IsNothing(myColumn.Refresh) Then
                        Try
                            ' A Refresh holding "/" replaces FieldID unless FieldID already
                            ' carries "#". Replace starts at position 1 with no count, so every
                            ' case-sensitive "TODAY" becomes "Today". Line feeds and spaces are
                            ' trimmed, so "TODAY/-1Y" plus a trailing line feed gives "Today/-1Y".
                            If myColumn.Refresh.Contains("/") _
                                AndAlso (IsNothing(myColumn.FieldID) OrElse Not myColumn.FieldID.Contains("#")) Then
                                Dim temporaryString As String
                                temporaryString = Replace(myColumn.Refresh, "TODAY", "Today", 1)
                                myColumn.FieldID = Trim(temporaryString.Trim(ChrW(10)))
                            ElseIf (myColumn.Refresh.Contains("/") OrElse myColumn.PeriodCode.Contains("/")) _
                            AndAlso ModVirtualFields.isLTM(myColumn.FieldID) Then
                                myColumn.FieldID = Trim(myColumn.Refresh.Trim(ChrW(10)))
                            End If
                        Catch ex As Exception

                            ' The Catch re-runs simpler tests. A Refresh with both "/" and "#" is
                            ' copied raw, a FieldID with "/" and "#" is copied into PeriodCode,
                            ' and otherwise a Refresh with "/" gets the same TODAY rewrite as
                            ' above.
                            If myColumn.Refresh.Contains("/") AndAlso myColumn.Refresh.Contains("#") Then
                                myColumn.FieldID = Trim(myColumn.Refresh.Trim(ChrW(10)))
                            ElseIf myColumn.FieldID.Contains("/") AndAlso Not IsNothing(myColumn.FieldID) _
                            AndAlso myColumn.FieldID.Contains("#") Then
                                myColumn.PeriodCode = myColumn.FieldID
                            ElseIf myColumn.Refresh.Contains("/") Then
                                Dim temporaryString As String
                                temporaryString = Replace(myColumn.Refresh, "TODAY", "Today", 1)
                                myColumn.FieldID = Trim(temporaryString.Trim(ChrW(10)))
                            End If
                        End Try

                    Else
                        ' With no Refresh, a Nothing PeriodCode is set to "" so the Contains call
                        ' cannot fail. A period with "/" then replaces FieldID unless the field is
                        ' LTM.
                        If IsNothing(myColumn.PeriodCode) Then
                            myColumn.PeriodCode = ""
                        End If
                        If myColumn.PeriodCode.Contains("/") AndAlso Not ModVirtualFields.isLTM(myColumn.FieldID) Then
                            myColumn.FieldID = myColumn.PeriodCode
                        End If
                    End If
                    If Not IsNothing(myColumn.FieldID) Then


                        'check for LTM or QTR and add to fieldID
                        If Not IsNothing(myColumn.PeriodCode) AndAlso myColumn.PeriodCode.Contains("/") _
                            AndAlso ModVirtualFields.isLTM(myColumn.FieldID) Then
                            myColumn.FieldID = Trim(myColumn.PeriodCode.Trim(ChrW(10)))
                        End If
                        ' QrFieldListUnique is keyed by FieldID, and Collection.Add throws on a
                        ' duplicate key, so the Contains check keeps each field once.
                        If Not QrUpdate.QrFieldListUnique.Contains(myColumn.FieldID) Then
                            QrUpdate.QrFieldListUnique.Add(myColumn.FieldID, myColumn.FieldID)
                        End If
                    End If
                End If
            Catch ex As Exception
                ' A failure on one column is logged and the loop moves on to the next column.
                Log.Error("Error on : " & myColumn.FieldID, ex)
            End Try
        Next

        ' For formats 1 and 100 with lists active, RowsList is replaced by the companies of one
        ' source, tried in order: stored peer-group list, index, default peer group.
        If QrUpdate.QrOptions.QrFormatReport = 100 OrElse QrUpdate.QrOptions.QrFormatReport = 1 Then
            If QrUpdate.QrOptions.QRListActivated = True Then
                If Not QrUpdate.QrOptions.QRListPeerGroup.Equals("") Then
                    '-get a list of lists name
                    Dim MyStoredListArray As Array = GetMyLists()
                    '-check if the selected list name corresponds to a defined list
                    If checkIsInArray(MyStoredListArray, QrUpdate.QrOptions.QRListPeerGroup, 1) = True Then
                        '-get a collection of companies
                        Dim MyCoList As Collection = GetMyListsConstituantsNew(QrUpdate.QrOptions.QRListPeerGroup)
                        'convert code list into list of qr struct
                        RowsList.Clear()

                        For Each MyL As ClsCompany In MyCoList
                            Dim MyStruct As New QR_STRUCT
                            MyStruct.EfCode = MyL.Code
                            RowsList.Add(MyStruct)
                        Next
                    Else
                        QrUpdate.QrOptions.QRListActivated = False
                    End If
                ElseIf Not QrUpdate.QrOptions.QRListIndex.Equals("") Then
                    Dim MyIndex As Array = GetMyIndexConstituants(QrUpdate.QrOptions.QRListIndex)
                    RowsList.Clear()
                    ' The index array is two-dimensional; each row's company code is read from
                    ' column 0.
                    For cnt As Integer = 0 To MyIndex.GetLength(0) - 1
                        Dim MyStruct As New QR_STRUCT
                        Dim MyCode As String = MyIndex(cnt, 0).ToString
                        MyStruct.EfCode = MyCode
                        RowsList.Add(MyStruct)
                    Next
                ElseIf Not QrUpdate.QrOptions.QRListDefaultPG.Equals("") Then
                    ' The default is "International"; the first flag found true, in the order
                    ' International, Regional, Domestic, decides the group.
                    Dim mySelectedPG As String = "International"
                    If QrUpdate.QrOptions.InternationalPG Then
                        mySelectedPG = "International"
                    ElseIf QrUpdate.QrOptions.RegionalPG Then
                        mySelectedPG = "Regional"
                    ElseIf QrUpdate.QrOptions.DomesticPG Then
                        mySelectedPG = "Domestic"
                    End If

                    Dim MyIndex As Collection = GetDefPGNew(QrUpdate.QrOptions.QRListDefaultPG, mySelectedPG)
                    RowsList.Clear()
                    For Each MyCoEntry As ClsCompany In MyIndex
                        Dim MyStruct As New QR_STRUCT
                        Dim MyCode As String = MyCoEntry.Code
                        MyStruct.EfCode = MyCode
                        RowsList.Add(MyStruct)
                    Next
                End If
            End If

        End If

        ' Rows add their codes and fields like columns, but only the Refresh "/" rewrite applies.
        ' A failure there is logged as a warning, and the unchanged FieldID is still added.
        Dim myRow As QR_STRUCT
        For Each myRow In RowsList
            If Not IsNothing(myRow.EfCode) Then
                Me.EfCodeList.Add(myRow.EfCode)
            End If
            If Not IsNothing(myRow.FieldID) Then
                Try
                    If Not IsNothing(myRow.Refresh) AndAlso myRow.Refresh.Contains("/") _
                                    AndAlso Not myRow.FieldID.Contains("#") Then
                        Dim temporaryString As String
                        temporaryString = Replace(myRow.Refresh, "TODAY", "Today", 1)
                        myRow.FieldID = Trim(temporaryString.Trim(ChrW(10)))
                    End If
                Catch ex As Exception
                    Log.Warn("RowsList", ex)
                End Try
                If Not QrUpdate.QrFieldListUnique.Contains(myRow.FieldID) Then
                    QrUpdate.QrFieldListUnique.Add(myRow.FieldID, myRow.FieldID)
                End If
            End If
        Next

        ' Codes are converted in place, and the same collections are then handed to the report
        ' object, so it sees the converted entries.
        QrUpdate.convertLantetixCode(ColumnsList)
        QrUpdate.convertLantetixCode(RowsList)
        QrUpdate.QrColumnsList = Me.ColumnsList
        QrUpdate.QrRowsList = Me.RowsList

        ' Company codes are checked before GetData so the fetch works on the checked list.
        QrUpdate.CheckForNewCompanies(Me.EfCodeList)
        QrUpdate.GetData()
        If QrUpdate.QrOptions.QrFormatReport = 1 Or QrUpdate.QrOptions.QrFormatReport = 2 Or
        QrUpdate.QrOptions.QrFormatReport = 3 Or QrUpdate.QrOptions.QrFormatReport = 4 Or
        QrUpdate.QrOptions.QrFormatReport = 5 Or QrUpdate.QrOptions.QrFormatReport = 6 Or
        QrUpdate.QrOptions.QrFormatReport = 100 _
        Then
            QrUpdate.OutputWrite2(Me)
        Else
            QrUpdate.OutputWrite(Me)
        End If

        ' Usage is reported as the report's total field and company counts, gathered after the
        ' data was written.
        SendLogToServer("EXCEL_QRUpdateActive_2.0",
                  QrUpdate.QrFieldListAll.Count & " fields",
                  QrUpdate.QrCompanyListAll.Count & " companies")
    End Sub

    Public Sub MainEditQRThread()
        ' If the wizard form is already open, nothing is rebuilt and the call returns.
        If (FormMain.CheckFormOpen(TheQRWizard)) Then
            Return
        End If

        Dim QRWizard As New ClsQuickReport()
        QRWizard.SetOption(Me.myOptionString)

        Me.EfCodeList = New Collection
        QRWizard.ResetCollection()
        Dim myColumn As QR_STRUCT
        For Each myColumn In ColumnsList
            If Not IsNothing(myColumn.EfCode) Then
                Me.EfCodeList.Add(myColumn.EfCode)
            End If
            If Not IsNothing(myColumn.FieldID) Then
                If Not IsNothing(myColumn.Refresh) Then
                    Try
                        ' And does not short-circuit, so a Nothing FieldID or Refresh throws. The
                        ' empty Catch swallows it, and the field is still added unchanged.
                        If myColumn.Refresh.Contains("/") And Not myColumn.FieldID.Contains("#") Then
                            Dim temporaryString As String
                            temporaryString = Replace(myColumn.Refresh, "TODAY", "Today", 1)
                            myColumn.FieldID = Trim(temporaryString.Trim(ChrW(10)))
                        End If
                    Catch ex As Exception
                    End Try
                End If
                If Not QRWizard.QrFieldListUnique.Contains(myColumn.FieldID) Then
                    QRWizard.QrFieldListUnique.Add(myColumn.FieldID, myColumn.FieldID)
                End If
            End If
        Next

        For Each myRow As QR_STRUCT In RowsList
            If Not IsNothing(myRow.EfCode) Then
                Me.EfCodeList.Add(myRow.EfCode)
            End If
            If Not IsNothing(myRow.FieldID) Then
                Try
                    ' Here Refresh is not checked for Nothing, so such rows throw inside the Try,
                    ' and their FieldID is added as it stands.
                    If myRow.Refresh.Contains("/") And Not myRow.FieldID.Contains("#") Then
                        Dim temporaryString As String
                        temporaryString = Replace(myRow.Refresh, "TODAY", "Today", 1)
                        myRow.FieldID = Trim(temporaryString.Trim(ChrW(10)))
                    End If
                Catch ex As Exception
                End Try
                If Not QRWizard.QrFieldListUnique.Contains(myRow.FieldID) Then
                    QRWizard.QrFieldListUnique.Add(myRow.FieldID, myRow.FieldID)
                End If
            End If
        Next

        ' The edit path expands field IDs for the wizard instead of converting codes as the
        ' refresh path does.
        QRWizard.ExpandFieldID(ColumnsList)
        QRWizard.ExpandFieldID(RowsList)

        ' OnEdit is set before the wizard gets the job, so the form can tell it is editing an
        ' existing report.
        Me.OnEdit = True
        TheQRWizard = New FormQuickReportWizard(Me, QRWizard.QrOptions)
        Application.EnableVisualStyles()
        myMainForm.InvoqueActivateOrOpenForm(TheQRWizard.Name, Me, False)
    End Sub

    Public Sub MainEditTSThread()
        ' Unlike the quick-report edit, the connection is checked first, and EfCodeList is used as
        ' it stands rather than rebuilt.
        UserProfile.CheckConnection()

        If (FormMain.CheckFormOpen(TheTSWizard)) Then
            Return
        End If

        Dim TSWizard As New ClsTimeSeries(Me)
        TSWizard.SetOption(Me.myOptionString)
        TSWizard.SetEfCode(Me.EfCodeList)
        Me.OnEdit = True
        TheTSWizard = New FormTSWizard(Me)
        ' The form receives both the series object and its options, so edits made in the wizard
        ' act on that same instance.
        TheTSWizard.myTs = TSWizard
        TheTSWizard.myTsOption = TSWizard.TSOptions
        Application.EnableVisualStyles()
        myMainForm.InvoqueActivateOrOpenForm(TheTSWizard.Name, Me, False)
    End Sub

    ''' <summary>
    ''' Shared, so the wizard can finish a job it was given. The progress bar started here is
    ''' stopped at the end on every path, because all exceptions are caught.
    ''' </summary>
    Public Shared Sub EndTsThread(ByVal myJob As ClsJob, ByVal myTS As ClsTimeSeries, ByVal myResult As DialogResult)
        StartProgressBar(myJob)

        ' The job's codes are pushed into the series again before fetching, so the fetch uses the
        ' list as it stands at this point.
        myTS.SetEfCode(myJob.EfCodeList)
        Try
            myTS.GetData()
            myTS.OutputWrite()
            SendLogToServer("EXCEL_TimeSeries_2.0",
                             myTS.TSOptions.QuotesModel & " on " & myJob.EfCodeList.Count & " companies",
                             "")
        Catch ex As ClsSydatixException
            Log.Error("EndTsThread", ex)
            ' Exceptions not meant for display are replaced by the default-id exception, so the
            ' error file carries its generic message instead of the internal one.
            If Not (ex.DisplayError) Then
                ex = New ClsSydatixException(ClsSydatixException.ErrId.DefaultValue)
            End If
            ' isError True makes OutputCancel write the .err file instead of the normal cancel
            ' output.
            myJob.OutputCancel(ex.Message, True)
        Catch ex As Exception
            myJob.OutputCancel(ex.Message, True)
        End Try

        StopProgressBar(Nothing)
    End Sub

    Public Sub CodeLookup()
        Me.SetTitle = False

        ' The result array has one row per code and one column: 3 codes give s(2,0). An empty list
        ' still gets a single cell s(0,0), since the bound cannot be -1 here.
        Dim s(,) As String
        If Me.EfCodeList.Count = 0 Then
            ReDim s(0, 0)
        Else
            ReDim s(Me.EfCodeList.Count - 1, 0)
        End If

        Call ClsSearchEfCode.FindEfCodeQuickLookUp(Me, Me.EfCodeList, s)
    End Sub

    Public Sub MainTSThread()

        ' The plain refresh path has no connection check and no wizard; it fetches and writes
        ' directly from the stored options and codes.
        Dim TSUpdate As New ClsTimeSeries(Me)
        TSUpdate.SetOption(Me.myOptionString)
        '(Formule à l'infini)
        TSUpdate.SetEfCode(Me.EfCodeList)
        TSUpdate.GetData()
        TSUpdate.OutputWrite()

        SendLogToServer("EXCEL_TSRefresh_2.0",
                             EfCodeList.Count & " companies",
                             TSUpdate.TSOptions.QuotesModel)

    End Sub

    Public Sub MainGNThread(ByRef MyGN As ClsGenerateEfCode)
        UserProfile.CheckConnection()

        If RegEfFull.isLantetixIPT() Then
            Lantetix_IPT_Notification()
            Return
        End If
        ' MyGN is ByRef and is created before the empty-list exit, so the caller gets an instance
        ' back even when nothing is generated.
        If IsNothing(MyGN) Then MyGN = New ClsGenerateEfCode

        If Me.EfCodeList.Count = 0 Then
            Exit Sub
        End If

        ' The dialog is configured through shared members before ShowDialog, so these must be set
        ' on every run; InitCompleted is reset for a fresh setup.
        FormGenerateEfCode.InitCompleted = False
        FormGenerateEfCode.InEfCodeList = Me.EfCodeList
        FormGenerateEfCode.myJob = Me
        TestShowDialogOk()
        ' The progress bar starts before the modal dialog opens. On Cancel the bar is stopped and
        ' nothing is written.
        StartProgressBar(Me)
        Dim result As DialogResult = FormGenerateEfCode.ShowDialog()
        If result = DialogResult.OK Then
            MyGN.GenerateEfcode = FormGenerateEfCode.MyEfcode.GenerateEfcode
            MyGN.OutputWriteGN(Me)
            SendLogToServer("EXCEL_GenerateEfCode_2.0",
                            EfCodeList.Count & " companies",
                            "")
        ElseIf result = DialogResult.Cancel Then
            StopProgressBar(Nothing)
        End If
    End Sub


    'Format des dates (Job)
    Public Sub SetDateFmt(ByVal s As String)
        ' Matching trims and upper-cases the input, so " iso " selects ISO. Any unknown string
        ' leaves the current format unchanged.
        Select Case Trim(UCase(s))
            Case "ISO"
                Me.OutputDateFormat = OutputDateFmt.ISO
            Case "XL1900"
                Me.OutputDateFormat = OutputDateFmt.XL1900
            Case "SYSTEM_DATE"
                Me.OutputDateFormat = OutputDateFmt.SystemDate
        End Select
    End Sub

    ''' <summary>
    ''' XL1900 returns the day count from the spreadsheet base day, so the base day gives 0 and the
    ''' next day gives 1. ISO formats only DateTime values, as 8 digits yyyyMMdd, and SystemDate
    ''' uses ToString with the current culture. Values ISO does not handle, and values CDate cannot
    ''' convert (after logging), are returned unchanged.
    ''' </summary>
    Function ConvertDate(ByVal myDate As Object) As Object
        Try
            If Me.OutputDateFormat = OutputDateFmt.XL1900 Then
                Return DateDiff(DateInterval.Day, DateSerial(1899, 12, 30), CDate(myDate))
            ElseIf Me.OutputDateFormat = OutputDateFmt.ISO Then
                If TypeOf myDate Is DateTime Then
                    Return CDate(myDate).ToString("yyyyMMdd")
                End If
            ElseIf Me.OutputDateFormat = OutputDateFmt.SystemDate Then
                Return myDate.ToString
            End If
        Catch ex As Exception
            Log.Warn("ConvertDate", ex)
        End Try
        Return myDate
    End Function

    'Suppression du fichier d'erreur (Job)
    Public Sub deleteErrFile()
        Dim fichErr As String
        ' The last four characters of Outputfile are taken as its extension and replaced, so
        ' "out.csv" gives "out.err".
        fichErr = Left(Outputfile, Len(Outputfile) - 4) & ".err"
        If My.Computer.FileSystem.FileExists(fichErr) Then
            My.Computer.FileSystem.DeleteFile(fichErr)
        End If
    End Sub

    'Sauvegarde du fichier d'annulation (Job)
    Public Function OutputCancel(Optional ByVal CancelMsg As String = "", Optional ByVal isError As Boolean = False) _
    As Boolean
        Dim LineCount As Integer, ColumnsCount As Integer
        Dim myFile As String
        Dim myContent As String = ""
        ' The separator comes from the target workbook and sheet, and the content is a single line
        ' of separator-delimited name/value pairs.
        Dim mySep As String = setSeparator(File, Sheet)
        ' Without an output file there is nowhere to write, and an error report without a message
        ' is not written either; both return False.
        If Me.Outputfile = "" Then Return False

        If isError Then
            If CancelMsg = "" Then Return False

            myFile = Left(Me.Outputfile, Len(Me.Outputfile) - 4) & ".err"
        Else
            myFile = Me.Outputfile
        End If

        Try
            If isError Then
                ' The record opens with the separator, so with ";" an error line starts
                ' ";type;ER", and a cancel line puts the job Mode in place of ER.
                myContent = mySep & "type" & mySep & "ER"
            Else
                myContent = mySep & "type" & mySep & Me.Mode
            End If
            myContent = myContent & addElement(mySep, New List(Of String) From {
                "path", Path, "file", File, "sheet", Sheet,
                "cell", Cell, "cancel", "yes"}, False)
            ' Only cancel files carry typeRequest; error files do not.
            If Not isError Then
                myContent = myContent & "typeRequest" & mySep & typeRequest & mySep
            End If
            If CancelMsg <> "" Then
                myContent = myContent & "Cancelmsg" & mySep & CancelMsg & mySep
            End If
            myContent = myContent & vbCrLf

            ' False overwrites any earlier file at the same path instead of appending.
            My.Computer.FileSystem.WriteAllText(myFile, myContent, False)

            Dim myType As String
            If isError Then
                myType = "ERR"
            Else
                myType = "CSV"
            End If
            Log.Info(myType & " File generated [" & File & "] " & vbCrLf & vbTab &
                     LineCount & "lines - " & ColumnsCount & "columns")

            If (isError) Then CopyToIndirOld(myFile)
            ' Excel is notified after the file exists so it can pick up the written record.
            TriggerExcel(Me, "")
            Return True
        Catch ex As Exception
            Log.Error("OutputCancel", ex)
            ' A failed cancel write is rethrown as a ClsSydatixException, but a failed error write
            ' only returns False. This keeps a failure inside EndTsThread's error handling from
            ' throwing again.
            If Not (isError) Then Throw New ClsSydatixException(ex.Message)
            Return False
        End Try
    End Function

End Class
