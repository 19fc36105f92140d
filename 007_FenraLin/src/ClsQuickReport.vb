Option Strict Off
Option Explicit On
Imports Lantetix.Excel.Common
Imports Lantetix.Excel.Common.Business
Imports log4net
Imports System.Globalization
Imports System.Windows
Imports System.IO
Imports System.Dynamic


Public Class ClsQuickReport

    Private Shared ReadOnly Log As ILog = LogManager.GetLogger("ClsQuickReport")
    '---------------------------------------------------------------------------------------------------------------------
    ' INPUT snapshot VARIABLES
    '---------------------------------------------------------------------------------------------------------------------

    Public QrCompanyListAll As Collection   ' Collection of companies to request, ALL companies even if duplicate
    Public QrCompanyListUnique As Collection ' Collection of companies to request, UNIQUE companies

    Public EfcodeReceivedList, YearDataCollection, InterimDataCollection, SingleDataCollection As Collection  ' Collections of companies returned by :IBS_SearchEfCode
    'Here we store codes not exact matched by IBS_searchEfCode for borderRow info display (yellow ...)
    Public CodeCompaniesChanged As Collection

    'Here we store all fields information 
    Public DataInfo As ClsDataInfo
    'Here we store fields to request, ALL fields even if duplicate
    Public QrFieldListAll As Collection
    'Here we store fields to request, UNIQUE fields
    Public QrFieldListUnique As Collection

    Public QrColumnsList As Collection     ' liste colonnes companies et periodCodes
    Public QrRowsList As Collection        ' liste lignes companies/Instruments et fieldId
    Public QrDatasList As Collection       ' liste des datas

    'Here we store fields options : Currency, GlobalScale,Label,StQuote,PromptMode,ZeroDash) 
    Public QrOptions As ClsQrOption

    '---------------------------------------------------------------------------------------------------------------------
    '                                  VARIABLES specifiques a EXCEL
    '---------------------------------------------------------------------------------------------------------------------

    Public mySID As ClsSID ' snapshot ID en input
    Public OutputHeader(0, 0) As Object
    Public OutputTable(0, 0) As Object
    Public OutputTable2(0, 0) As Object
    Public OutputDatas(0, 0) As Object 'Contains only datas
    Public OutputTSComment(0, 0) As Object 'Contains only comment of the datas
    Public OutputHeadCol(0, 0) As Object 'Contains only columns
    Public OutputHeadRow(0, 0) As Object 'Contains only rows

    'ErrorTime
    Public StartTime As DateTime

    ''' <summary>
    ''' Replaces both company lists with the codes in InEfCodeList. Both lists are emptied before
    ''' the limit check, so when the limit is exceeded they stay empty.
    ''' </summary>
    Public Sub UpdateComapniesListCol(ByRef InEfCodeList As Collection)
        ' 1- check if no of companies not exceeded
        ' 2- update the collection QrCompanyListAll
        QrCompanyListAll = New Collection
        QrCompanyListUnique = New Collection

        ' The company limit depends on QrOptions.NoLimitCompSize, so options must exist before the
        ' check.
        If IsNothing(QrOptions) Then
            QrOptions = New ClsQrOption
        End If

        UserProfile.CheckConnection()

        ' The limit counts every entry, duplicates included, not only the unique codes.
        If InEfCodeList.Count > UserProfile.MaxCompaniesInPG(QrOptions.NoLimitCompSize) Then

            FormMain.InvoqueIfMessageBox("You have selected '" & InEfCodeList.Count & "' companies / instruments codes." & vbCrLf &
                                         "You cannot use more than '" & UserProfile.MaxCompaniesInPG(QrOptions.NoLimitCompSize) & "' companies / instruments in a Quick Report.")
            Throw New ClsSydatixException(ClsSydatixException.ErrId.NbCompaniesExceeded)
        End If

        Dim EfCodes
        ' Items that are not String are skipped without notice. Duplicates still go into
        ' QrCompanyListAll, and only the first one goes into QrCompanyListUnique.
        For Each EfCodes In InEfCodeList
            If TypeOf EfCodes Is String Then
                QrCompanyListAll.Add(EfCodes)
                If Not QrCompanyListUnique.Contains(EfCodes) Then
                    ' The code is also used as its key, so Contains above is a key lookup.
                    ' Collection keys ignore case, so two codes that differ only in case count as
                    ' one unique company.
                    QrCompanyListUnique.Add(EfCodes, EfCodes)
                End If
            End If
        Next EfCodes

    End Sub

    ''' <summary>
    ''' Appends one code to both company lists and creates the lists if they do not exist yet.
    ''' QrOptions must already be set, because the limit reads it.
    ''' </summary>
    Private Sub AddOneCompany(ByVal myCode As String)
        If IsNothing(QrCompanyListAll) Then QrCompanyListAll = New Collection
        If IsNothing(QrCompanyListUnique) Then QrCompanyListUnique = New Collection
        '#Gui : Verification of the number of company selected when adding a new company in the Edit SelectionList
        If myCode <> "" AndAlso QrCompanyListAll.Count >= UserProfile.MaxCompaniesInPG(QrOptions.NoLimitCompSize) Then
            Throw New ClsSydatixException(ClsSydatixException.ErrId.NbCompaniesExceeded)
        End If
        ' An empty code is ignored and does not count against the limit.
        If myCode <> "" Then
            QrCompanyListAll.Add(myCode)
            If Not QrCompanyListUnique.Contains(myCode) Then
                QrCompanyListUnique.Add(myCode, myCode)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the field and company lists are reset. QrOptions and the row, column and data lists
    ''' keep their contents.
    ''' </summary>
    Public Sub ResetCollection()
        QrFieldListAll = New Collection
        QrFieldListUnique = New Collection
        QrCompanyListAll = New Collection
        QrCompanyListUnique = New Collection
    End Sub

    Public Sub SetOption(ByVal myOptionString As String)
        ' A new ClsQrOption is created so that options from an earlier string do not carry into
        ' this one.
        QrOptions = New ClsQrOption 'Reset
        QrOptions.SetGeneralOption(myOptionString)

    End Sub

    ''' <summary>
    ''' Only myId reaches ClsFieldInfo. myPeriod and myRefresh are not read here. The result is
    ''' False only when the ClsFieldInfo constructor throws.
    ''' </summary>
    Public Function SetField(ByVal myId As String, ByRef myPeriod As String,
                             ByRef myRefresh As String) As Boolean
        If IsNothing(QrFieldListAll) Then QrFieldListAll = New Collection
        If IsNothing(QrFieldListUnique) Then QrFieldListUnique = New Collection

        Try
            Dim myField As New ClsFieldInfo(Me, "", myId) ' -> AddField (ou replace !!!)-> AddFieldFromAf
        Catch ex As Exception
            Return False
        End Try
        Return True

    End Function

    Public Function GetData() As Boolean 'RND ##### -> Utiliser le IDS pour le QR  
        'RND Utiliser un seul objet ClsIDDS Dans la boucle d'update a inclure dans BOF

        Dim nbRowValue As Integer
        Dim nbColValue As Integer

        'fill the rangeTable with fields name, ID , refresh, Code efcode, data values
        '=========================================================================

        StartTime = Now
        If CancelPending Then Throw New ClsSydatixException(ClsSydatixException.ErrId.QueryCancelled)
        ' ExpandFieldID must run before LoadData and before the counts below. It replaces each
        ' list with entries that carry myField and myPeriod, and it drops entries with no code and
        ' no field.
        ExpandFieldID(QrColumnsList)
        ExpandFieldID(QrRowsList)
        Call LoadData(Me, mySID)
        If CancelPending Then Throw New ClsSydatixException(ClsSydatixException.ErrId.QueryCancelled)

        ' Only formats 1 to 6 and 100 build output arrays. Any other format leaves OutputDatas and
        ' the header arrays as they were.
        If QrOptions.QrFormatReport = 1 Or QrOptions.QrFormatReport = 2 Or
            QrOptions.QrFormatReport = 3 Or QrOptions.QrFormatReport = 4 Or
            QrOptions.QrFormatReport = 5 Or QrOptions.QrFormatReport = 6 Or
            QrOptions.QrFormatReport = 100 Then

            nbRowValue = QrRowsList.Count
            nbColValue = QrColumnsList.Count

            ' ReDim clears both arrays, so every cell is Nothing and FillOutputDatas fills all of
            ' them. For example, 3 rows and 5 columns give indexes 0..2 by 0..4.
            ReDim OutputDatas(nbRowValue - 1, nbColValue - 1)  'OutputDatas
            ReDim OutputTSComment(nbRowValue - 1, nbColValue - 1)  'OutputDatas

            FillOutputDatas()
            FillOutputHeader()
        End If

        ResetCur()

        Return True

    End Function

    ''' <summary>
    ''' Replaces QrCompanyListUnique with this single code, added without a key. QrCompanyListAll is
    ''' not touched. An invalid code returns False and leaves the list empty.
    ''' </summary>
    Public Function WVB_IDS_SetOneCpy(ByVal wvb_id As String) As Boolean
        'founction used in IDS_WVB_GetStockList
        WVB_IDS_SetOneCpy = False
        '---------------------------------------------------
        ' 1- take a list of EfCode and update CfCodeListAll
        ' 2- update the collection CfCodeListAll
        '       - no of companies not exceeded
        '       - doublons not added (rmv as object  : done)
        '-----------------------------------------------------
        QrCompanyListUnique = New Collection

        If Not EfIsValidEfCode(wvb_id) Then
            ' invalid EfCode
            ' Must be filtered before
        Else
            QrCompanyListUnique.Add(wvb_id)
            WVB_IDS_SetOneCpy = True
        End If

    End Function

    Public Function OutputWrite(ByRef myJob As ClsJob) As Boolean
        Dim iRow As Integer
        Dim iCol As Integer
        Dim str As String = ""
        Dim separator As String = ""
        ' Two separators are in play. This one joins the key/value pairs on the option line, and
        ' myJob.OutputListSeparator joins the grid cells.
        separator = ModCommon.setSeparator(myJob.File, myJob.Sheet)

        If myJob.Outputfile = "" Or IsNothing(separator) Then
            Return False
        End If

        ' The result keeps the leading backslash. For example, "C:\dir\rep.csv" gives "\rep.csv",
        ' so appending it to a folder path needs no extra "\". Outputfile must contain a "\",
        ' because Mid does not accept a start position of 0.
        Dim fileName As String = Mid(myJob.Outputfile, InStrRev(myJob.Outputfile, "\"))  'Isole le nom: (1 2004 ou 2 2004 )
        ' This assumes a four-character extension such as ".csv". "\rep.csv" becomes "\rep_2.csv",
        ' the name of the comment file.
        Dim fileName2 As String = Left(fileName, Len(fileName) - 4) & "_2.csv"
        fileName = AppFolder.getFolder(AppFolder.folderTags.indir) & fileName
        Dim fileName2FullPath = AppFolder.getFolder(AppFolder.folderTags.indir) & fileName2

        ' Every later write appends, so leftover files from an earlier run must be removed first,
        ' or old rows would stay ahead of the new ones.
        If My.Computer.FileSystem.FileExists(fileName) Then
            My.Computer.FileSystem.DeleteFile(fileName)
        End If
        If My.Computer.FileSystem.FileExists(fileName2FullPath) Then
            My.Computer.FileSystem.DeleteFile(fileName2FullPath)
        End If


        Try

            ' Each key is followed by its value, and every element ends with the separator. The
            ' flags added below follow the same key, separator, value, separator pattern.
            str = ModCommon.addElement(separator, New List(Of String) From {"type", "QR", "path", myJob.Path,
                                       "file", myJob.File, "sheet", myJob.Sheet, "cell", myJob.Cell, "typeRequest", myJob.typeRequest, "typeRequest", myJob.typeRequest})
            If QrOptions.QRFormatOutput Then str = str & "formatoutput" & separator & "yes" & separator
            If QrOptions.QRTranspose Then str = str & "transpose" & separator & "yes" & separator
            '--------------------------------------------------------
            'update calcmode in jaltarel javascript side in IBS_InitIniParams function ( initialisation of xls param)
            '--------------------------------------------------------
            If Not UserProfile.DisplayUpdate Then str = str & "DisplayUpdate" & separator & "no" & separator
            If UserProfile.GetSwitchRtoF() Then str = str & "SWITCHRTOF" & separator & "yes" & separator Else str = str & "SWITCHRTOF" & separator & "no" & separator
            If UserProfile.CalcModeAuto Then str = str & "calcmode" & separator & "auto" & separator Else str = str & "calcmode" & separator & "manual" & separator

            '--------------------------------------------------------
            ' update calcmode in javascrit side in IBS_InitIniParams function ( initialisation of xls param)
            '--------------------------------------------------------
            If myJob.newReport Then str = str & "newReport" & separator & "TRUE" & separator

            ' The option line ends here. Header rows 0 to 3 come next, then the table, then header
            ' row 4.
            str = str & vbCrLf
            'qr_header
            For iRow = 0 To 3
                ' OutputHeader must have at least five rows, because rows 0 to 3 are written here
                ' and row 4 after the table.
                For iCol = 0 To UBound(OutputHeader, 2)
                    ' set the surounding '"' necessary to separte any date already splitted by the parameter "Date separator"
                    ' exemple date 01/12/2015  if excel date separator are "/"
                    If TypeOf OutputHeader(iRow, iCol) Is String Then
                        ' The quotes are written back into the array cell, so after this call
                        ' OutputHeader holds the quoted values.
                        OutputHeader(iRow, iCol) = """" & OutputHeader(iRow, iCol) & """"
                    End If
                    If iCol = 0 Then  ' No coma once at the begining of the line
                        str = str & OutputHeader(iRow, iCol)
                    Else
                        str = str & myJob.OutputListSeparator & OutputHeader(iRow, iCol)
                    End If
                Next iCol
                str = str & vbCrLf
            Next iRow

            'qr_table
            For iRow = 0 To UBound(OutputTable, 1)
                For iCol = 0 To UBound(OutputTable, 2)
                    ' Dates go through myJob.ConvertDate, strings are HTML-encoded and quoted, and
                    ' Doubles use the invariant culture so the decimal mark is always ".". Any
                    ' other type is written with its default string form.
                    If TypeOf OutputTable(iRow, iCol) Is Date Then
                        OutputTable(iRow, iCol) = myJob.ConvertDate(OutputTable(iRow, iCol))
                    Else
                        If TypeOf OutputTable(iRow, iCol) Is String Then
                            ' set the surounding '"' necessary to separte any string already contains a coma Or point comma (RIC for instance)
                            OutputTable(iRow, iCol) = """" & System.Net.WebUtility.HtmlEncode(CStr(OutputTable(iRow, iCol))) & """"
                        Else
                            If TypeOf OutputTable(iRow, iCol) Is Double Then
                                OutputTable(iRow, iCol) = Convert.ToString(OutputTable(iRow, iCol), CultureInfo.InvariantCulture)
                            End If
                        End If
                    End If

                    If iCol = 0 Then  ' No coma once at the begining of the line
                        str = str & OutputTable(iRow, iCol)
                    Else
                        str = str & myJob.OutputListSeparator & OutputTable(iRow, iCol)
                    End If
                Next iCol
                str = str & vbCrLf
                ' Every 3900 chars: appendToFile
                If Len(str) > 3900 Then
                    ' The buffer is flushed to disk once it passes 3900 characters, so the string
                    ' does not grow with the whole table. The remainder is written after row 4 is
                    ' added.
                    My.Computer.FileSystem.WriteAllText(fileName, str, True)
                    str = ""
                End If
            Next iRow

            'QR update rows

            'qr_addrows (instrument title)
            For iCol = 0 To UBound(OutputHeader, 2)
                If iCol = 0 Then  ' No coma once at the begining of the line
                    ' Header row 4 is written without quotes, unlike rows 0 to 3.
                    str = str & OutputHeader(4, iCol)
                Else
                    str = str & myJob.OutputListSeparator & OutputHeader(4, iCol)
                End If
            Next iCol
            str = str & vbCrLf
            ' This final append also flushes any table rows still held in the buffer.
            My.Computer.FileSystem.WriteAllText(fileName, str, True)

            'if add ts comment 
            If QrOptions.AddTSComment Then
                str = ""
                For iRow = 0 To UBound(OutputTable2, 1)
                    For iCol = 0 To UBound(OutputTable2, 2)
                        If iCol = 0 Then  ' No coma once at the begining of the line
                            str = str & OutputTable2(iRow, iCol)
                        Else
                            str = str & myJob.OutputListSeparator & OutputTable2(iRow, iCol)
                        End If
                    Next iCol
                    str = str & vbCrLf
                    ' Every 3900 chars: appendToFile
                    If Len(str) > 3900 Then
                        My.Computer.FileSystem.WriteAllText(fileName2FullPath, str, True)
                        str = ""
                    End If
                Next iRow
                My.Computer.FileSystem.WriteAllText(fileName2FullPath, str, True)
            End If

            ' The copy has to happen before the move, because the move takes the file out of the
            ' input folder.
            CopyToIndirOld(fileName)
            MoveFileToFolder(myJob.Outputfile, AppFolder.folderTags.indirTmp)

            If QrOptions.AddTSComment = True Then
                ' fileName2 still starts with "\", so this places it in the same folder as
                ' Outputfile.
                fileName2 = Left(myJob.Outputfile, InStrRev(myJob.Outputfile, "\") - 1) & fileName2
                MoveFileToFolder(fileName2, AppFolder.folderTags.indirTmp)
            End If

        Catch ioEx As IOException
            ' IOException and SecurityException are caught ahead of Exception, because the most
            ' general handler must come last. All three are rethrown as ClsSydatixException with the
            ' codes 9123, 9124 and 9125.
            Throw New ClsSydatixException("9123 : IO Exception" & ioEx.Message)
        Catch secu As Security.SecurityException
            Throw New ClsSydatixException("9124 : SecurityException Exception" & secu.Message)
        Catch ex As Exception
            Throw New ClsSydatixException("9125 : " & ex.Message)
        End Try

        ' This runs only when the whole write succeeded, because every failure above is rethrown.
        TriggerExcel(myJob)

        Log.Info("CSV File generated [" & myJob.Outputfile & "] " & vbCrLf & vbTab & iRow & "lines - " & iCol & "columns")

        Return True

    End Function

    ''' <summary>
    ''' Writes only header rows 0 to 3, straight to myJob.Outputfile, and overwrites it. Unlike
    ''' OutputWrite there is no table, no comment file and no copy or move.
    ''' </summary>
    Public Function OutputWriteAddField(ByRef myJob As ClsJob, ByRef FromEditQR As Boolean) As Boolean
        Dim iRow As Integer
        Dim iCol As Integer
        Dim str As String = ""
        Dim separator As String = ""
        separator = ModCommon.setSeparator(myJob.File, myJob.Sheet)

        If myJob.Outputfile = "" Or IsNothing(separator) Then
            Return False
        End If

        Try

            ' CStr of a Boolean writes "True" or "False".
            str = ModCommon.addElement(separator, New List(Of String) From {"type", "AF", "path", myJob.Path,
                         "file", myJob.File, "sheet", myJob.Sheet, "cell", myJob.Cell, "fromeditqr", CStr(FromEditQR)})

            str = str & vbCrLf

            For iRow = 0 To 3
                For iCol = 0 To UBound(OutputHeader, 2)
                    ' set the surounding '"' necessary to separte any date already splitted by the parameter "Date separator"
                    ' exemple date 01/12/2015  if excel date separator are "/"
                    If TypeOf OutputHeader(iRow, iCol) Is String Then
                        OutputHeader(iRow, iCol) = """" & OutputHeader(iRow, iCol) & """"
                    End If
                    If iCol = 0 Then  ' No coma once at the begining of the line
                        str = str & OutputHeader(iRow, iCol)
                    Else
                        str = str & myJob.OutputListSeparator & OutputHeader(iRow, iCol)
                    End If
                Next iCol
                str = str & vbCrLf
            Next iRow
            My.Computer.FileSystem.WriteAllText(myJob.Outputfile, str, False)

            ' TriggerExcel is inside the Try here, so its failures are also logged and rethrown as
            ' ClsSydatixException.
            TriggerExcel(myJob)

            Log.Info("CSV File generated [" & myJob.Outputfile & "] " & vbCrLf & vbTab & iRow & "lines - " & iCol & "columns")

            Return True
        Catch ex As Exception
            Log.Error("OutputWriteAddField", ex)
            Dim error_string As String = "cannot write if file [" & myJob.Outputfile & "]."
            Throw New ClsSydatixException(error_string & vbCrLf & ex.Message)
        End Try
    End Function

    Public Sub AddFields(ByRef myJob As ClsJob, ByRef FromEditQr As Boolean)
        'RND #Bug : IL faut effacer la collection
        '------------------------------------------
        If Not IsNothing(QrFieldListAll) Then QrFieldListAll.Clear()

        FillCollection(myJob)
        ' The bounds are upper indexes: 5 rows, and the field count plus 2 columns. For example, 3
        ' fields give OutputHeader(4, 4), which is a 5 by 5 array.
        ReDim OutputHeader(4, QrFieldListAll.Count + 1)
        OutputWriteAddField(myJob, FromEditQr)

        Mod_WebQuery.SendLogToServer("EXCEL_AddFieldsToTemplate_2.0", QrFieldListAll.Count & " fields", "")
    End Sub

    ''' <summary>
    ''' Loads fields from each wizard row. A failure inside a row is swallowed, so that row adds
    ''' nothing and the loop continues with the next one.
    ''' </summary>
    Public Sub FillCollection(ByRef myJob As ClsJob)

        Dim FieldsLimit, iField2, NbFields, nbFieldToAdd As Long

        '===== Reinit des kollections QR
        '-----------------------------------

        For iRow As Integer = 0 To TheQRWizard.ItemsSelection.Items.Count - 1 ' fieldId

            Dim periodCode As String
            Dim id As String
            Try
                ' A Collection in the Tag means the row has several periods. Any other value is
                ' handled as one id string in the Else branch.
                If TypeOf (TheQRWizard.ItemsSelection.Items(iRow).SubItems(2).Tag) Is Collection Then

                    Dim peri As Collection = TheQRWizard.ItemsSelection.Items(iRow).SubItems(2).Tag

                    ' These are the worksheet column counts: 256 before Excel 12, and 16384 from
                    ' Excel 12 on.
                    If myJob.ExcelVersion < 12 Then   'If excel < 2007
                        'Limit the number of field to the excel2003 limitation
                        FieldsLimit = 256
                    Else
                        'Limit the number of field to the excel2007-2010-2013 limitation
                        FieldsLimit = 16384
                    End If

                    ' Periods are cut so they fit between myJob.Col and the last column. For
                    ' example, Col 250 with 10 periods under the 256 limit keeps 6 periods.
                    If (peri.Count > (FieldsLimit - myJob.Col)) Then
                        nbFieldToAdd = (FieldsLimit - myJob.Col)
                    Else
                        nbFieldToAdd = peri.Count
                    End If
                    NbFields = nbFieldToAdd
                    For iField2 = 1 To NbFields
                        periodCode = ""
                        'set if the period code already exists
                        Try
                            ' The index lookup fails when the SubItems(3) Tag has fewer items or
                            ' is not indexable. In that case periodCode stays "".
                            periodCode = TheQRWizard.ItemsSelection.Items(iRow).SubItems(3).Tag(iField2)

                        Catch ex As Exception

                        End Try

                        ' A "/" marks a time series. If it also holds "#", the code itself is
                        ' passed as the period, otherwise "TimeSeries" is passed.
                        If InStr(peri.Item(iField2).ToString, "/") > 0 Then
                            ' ts period
                            'RND Bouts de Codes francais depuis le WS : ajouter une table de correspondance 
                            If peri.Item(iField2).ToString.Contains("#") Then
                                Call SetField(peri(iField2), peri(iField2), periodCode)
                            Else
                                Call SetField(peri(iField2), "TimeSeries", periodCode)
                            End If
                        Else
                            Call SetField(TheQRWizard.ItemsSelection.Items(iRow).Name, peri(iField2), periodCode)
                        End If
                    Next
                Else
                    ' ----- if loop existing code refresh period-----
                    id = ""
                    periodCode = ""
                    '==============================================================
                    'RND Besoin d'un lookup pour changer les noms (quel buts ???)
                    ' Si le nom d'un Field d'xxx est xxx il faut mettre a jour.(Dictionaire)
                    'RND Doit rentrer dans un zonne Name num
                    '==============================================================
                    id = TheQRWizard.ItemsSelection.Items(iRow).SubItems(2).Tag
                    ' The "/" test below decides whether id is a time-series code or a period for
                    ' the row's Name.
                    periodCode = TheQRWizard.ItemsSelection.Items(iRow).SubItems(3).Tag
                    'RND on reprend quoi ???? nom dans la lib ou field Provider ???
                    If InStr(id, "/") > 0 Then
                        ' ts period
                        Call SetField(id, "TimeSeries", periodCode)
                    Else
                        Call SetField(TheQRWizard.ItemsSelection.Items(iRow).Name, id, periodCode)
                    End If

                End If
            Catch ex As Exception
            End Try


        Next iRow ' fieldId

    End Sub

    ''' <summary>
    ''' Fills OutputHeadCol column posCol and OutputHeadRow row posRow for one pair of column and
    ''' row headers. The column header (myHeader1) takes priority for the code, the field and the
    ''' period.
    ''' </summary>
    Private Sub FillOutputHead(ByRef myHeader1 As QR_STRUCT, ByRef myHeader2 As QR_STRUCT, ByRef posRow As Integer, ByRef posCol As Integer) 'header = row + col

        Dim myCode As String
        Dim myField As ClsFieldInfo
        Dim myPeriod As ClsPeriodInfo

        'Do company part
        'myHeader1 sert a determiner le nom de la company
        'Par deefaut if y aune company a gauche
        If Not IsNothing(myHeader1.EfCode) Or Not IsNothing(myHeader1.NativeCode) Then
            If String.IsNullOrWhiteSpace(myHeader1.EfCode) Then
                myCode = myHeader1.NativeCode
            Else
                myCode = myHeader1.EfCode
            End If
        Else
            If String.IsNullOrWhiteSpace(myHeader2.EfCode) Then
                myCode = myHeader2.NativeCode
            Else
                myCode = myHeader2.EfCode
            End If
        End If

        'Here we need to maintain one collection myfield and myperiod
        If Not IsNothing(myHeader1.myField) Then
            myField = myHeader1.myField
        Else
            myField = myHeader2.myField
        End If

        If Not IsNothing(myHeader1.myPeriod) Then
            myPeriod = myHeader1.myPeriod
        Else
            myPeriod = myHeader2.myPeriod
        End If

        'if only field without period
        If QrOptions.QrFormatReport = 3 Then
            myPeriod = myHeader2.myPeriod
        End If

        ' This is called for every row and column pair, so each lookup runs rows times columns
        ' times. Column headers are rewritten for every row, and the last row wins.
        Dim name_id As Array = GetCompanyNameAndEfCode(Me, myCode)

        If QrOptions.QrFormatReport = 1 Or QrOptions.QrFormatReport = 100 Then  ' columns = company  lines =fieldID
            'Do all after company part
            OutputHeadCol(0, posCol) = getFieldName(myField)
            OutputHeadCol(1, posCol) = getFieldId(myField)
            OutputHeadCol(2, posCol) = getFieldPeriod(myField, myPeriod)
            OutputHeadCol(3, posCol) = getFieldRefresh(myPeriod)
            OutputHeadCol(4, posCol) = getFieldOutputFormat(myField)

            'Reinit header row
            OutputHeadRow(posRow, 0) = name_id(0)
            OutputHeadRow(posRow, 1) = name_id(1)

        ElseIf QrOptions.QrFormatReport = 2 Then    'colums is fieldID
            '--- for each loop
            OutputHeadCol(0, posCol) = name_id(0)
            OutputHeadCol(1, posCol) = name_id(1)
            ' In format 2 the period and refresh of a column are set only while the cell is empty
            ' or "0000". The first row that gives a value keeps it.
            If (OutputHeadCol(2, posCol) Is Nothing) OrElse OutputHeadCol(2, posCol).Equals("") OrElse OutputHeadCol(2, posCol).Equals("0000") Then
                OutputHeadCol(2, posCol) = getFieldPeriod(myField, myPeriod)
                OutputHeadCol(3, posCol) = getFieldRefresh(myPeriod)
            End If


            'reinit header = row
            OutputHeadRow(posRow, 0) = getFieldId(myField)
            OutputHeadRow(posRow, 1) = getFieldName(myField)
            OutputHeadRow(posRow, 2) = getFieldOutputFormat(myField)

        ElseIf QrOptions.QrFormatReport = 3 Then    'columns company + fieldID row periodCode + refresh
            'Do all after company part
            OutputHeadCol(0, posCol) = name_id(0)
            OutputHeadCol(1, posCol) = name_id(1)

            'reinit header = row
            OutputHeadRow(posRow, 0) = getFieldId(myField)
            OutputHeadRow(posRow, 1) = getFieldName(myField)
            OutputHeadRow(posRow, 2) = getFieldPeriod(myField, myPeriod)
            OutputHeadRow(posRow, 3) = getFieldRefresh(myPeriod)
            OutputHeadRow(posRow, 4) = getFieldOutputFormat(myField)
        ElseIf QrOptions.QrFormatReport = 4 Then    'columns periode  row = company + fieldID
            OutputHeadCol(0, posCol) = name_id(0)
            OutputHeadCol(1, posCol) = name_id(1)
            'Do all after company part
            OutputHeadCol(2, posCol) = getFieldName(myField)
            OutputHeadCol(3, posCol) = getFieldId(myField)
            OutputHeadCol(4, posCol) = getFieldOutputFormat(myField)
            'reinit header = row
            OutputHeadRow(posRow, 0) = getFieldPeriod(myField, myPeriod)
            OutputHeadRow(posRow, 1) = getFieldRefresh(myPeriod)

        ElseIf QrOptions.QrFormatReport = 5 Then    'columns = fieldID   row PeriodCode & Refresh Company
            'Do all after 
            OutputHeadCol(0, posCol) = getFieldName(myField)
            OutputHeadCol(1, posCol) = getFieldId(myField)
            OutputHeadCol(2, posCol) = getFieldOutputFormat(myField)
            'Reinit header = row
            OutputHeadRow(posRow, 0) = name_id(0)
            OutputHeadRow(posRow, 1) = name_id(1)
            OutputHeadRow(posRow, 2) = getFieldPeriod(myField, myPeriod)
            OutputHeadRow(posRow, 3) = getFieldRefresh(myPeriod)

        ElseIf QrOptions.QrFormatReport = 6 Then    'columns = PeriodCode & Refresh
            'Do all after company part
            OutputHeadCol(0, posCol) = getFieldPeriod(myField, myPeriod)
            OutputHeadCol(1, posCol) = getFieldRefresh(myPeriod)

            'reinit header = row
            OutputHeadRow(posRow, 0) = name_id(0)
            OutputHeadRow(posRow, 1) = name_id(1)
            OutputHeadRow(posRow, 2) = getFieldId(myField)
            OutputHeadRow(posRow, 3) = getFieldName(myField)
            OutputHeadRow(posRow, 4) = getFieldOutputFormat(myField)
        End If
    End Sub


    ''' <summary>
    ''' Replaces myList with a new Collection that has no keys. Entries with no EfCode, no
    ''' NativeCode and no FieldID are dropped. Keyed Contains lookups made on the old list do not
    ''' work on the new one.
    ''' </summary>
    Public Sub ExpandFieldID(ByRef myList As Collection)
        Dim i As Integer
        Dim myHeader1 As QR_STRUCT
        Dim myHeader2 As QR_STRUCT
        Dim col As New Collection
        If IsNothing(myList) Then
            Exit Sub
        End If

        For i = 1 To myList.Count
            myHeader1 = New QR_STRUCT
            myHeader2 = CType(myList(i), QR_STRUCT)

            If String.IsNullOrWhiteSpace(myHeader2.EfCode) And
                String.IsNullOrWhiteSpace(myHeader2.NativeCode) And
                String.IsNullOrWhiteSpace(myHeader2.FieldID) Then
                'SubItems item is empty.... do nothing just ignore it?
            Else

                '----------------------------------------------------------------------------------------------------
                ' RULES to display time series in Quick Report for one Company
                ' If possible, some effort is always made to split tswith their codes. If both field and period codes contains a "/", the Time series will be splitten in FieldCode and PeriodCode
                ' That means that a Time Series could disappear if a code wihtout "/" was deleted or a field/period item was added
                ' 1.IsRef
                '       argument "/" in fieldId and period code
                '       return true if not "/" on the right side of the fieldId (geo,time,currency)
                ' 2. second part a "/" in periodCode OR fieldId, make expand id
                '        (else nothing to expand)
                '       return 2 fields
                ' 3. rule not return a fiedId with (UBOUND(myId,2) = 1) Only one part of the TS id is added if not possible to expand itnto two fields
                ' otherwise we neven know what to call the single code with a  '/' and no other... it cannot be anohtetr field and it cannot be a period or a company
                '--------------------------------------------------------------------------------------------------------------------------------------
                myHeader1 = myHeader2

                If Not String.IsNullOrWhiteSpace(myHeader2.FieldID) Then
                    myHeader1.myField = New ClsFieldInfo()
                    myHeader1.myField = New ClsFieldInfo(Me, "", myHeader2.FieldID)
                    ' A time-series FieldID without "#" is also used as the period code, so
                    ' ClsPeriodInfo is built from it.
                    If (myHeader2.FieldID.Contains("/") And myHeader2.FieldID.Contains("#") = False) Then
                        'Si on a de la time series  on met la perid -> PeriodCode
                        myHeader2.PeriodCode = myHeader2.FieldID
                    End If
                End If

                ' Every kept entry gets a ClsPeriodInfo, built with "" as the period code when
                ' none is set.
                If Not IsNothing(myHeader2.PeriodCode) Then
                    myHeader1.myPeriod = New ClsPeriodInfo()
                    If IsNothing(myHeader2.Refresh) Then
                        myHeader1.Refresh = ""
                    End If
                    myHeader1.myPeriod = New ClsPeriodInfo(Me, myHeader2.PeriodCode, myHeader2.Refresh)
                Else
                    myHeader1.myPeriod = New ClsPeriodInfo()
                    If IsNothing(myHeader2.Refresh) Then
                        myHeader1.Refresh = ""
                    End If
                    myHeader1.myPeriod = New ClsPeriodInfo(Me, "", myHeader2.Refresh)
                End If
                myHeader2 = myHeader1
                col.Add(myHeader2)
            End If
        Next i
        myList = col
    End Sub

    Private Sub FillOutputDatas()

        'Lors du getDatas
        'Lors de la reecriture de donnees a l'update
        'Voir si pour UpdateDatas, on peut pas simplement ecrire OutputDatas puis OutputTable
        'UpdateData fait deux choses
        '1)= correspond a Set1Field
        '2)= recopie ces datas dans outTable, ce qui provoque le losange dans le spreadsheet

        ' fillOutputDatas remplit OutputDatas, la matrice DES DONNEES uniquement.
        ' cette matrice est remplie à partir de la collection QrDatasList
        ' les Datas information sont deplacees de QrDatasList dans trois matrices.
        ' OutputDatas, les donnees elles memes ,
        ' OutputTSComment le commentaire d'une TS.
        ' match_data, un flag qui prend la valeur true ou false quand une donnee ne peut être affectée à OutputDatas

        Dim iRow, iCol As Integer

        For iRow = 1 To QrRowsList.Count
            For iCol = 1 To QrColumnsList.Count
                ' Only empty cells are filled. After the ReDim in GetData that means every cell.
                ' The collections start at 1 and the arrays at 0, hence the -1.
                If OutputDatas(iRow - 1, iCol - 1) Is Nothing Then
                    ' OutputTSComment and the 0-based indexes are passed along with the data cell.
                    OutputDatas(iRow - 1, iCol - 1) = Set1Field_Bis(Me, CType(QrColumnsList(iCol), QR_STRUCT), CType(QrRowsList(iRow), QR_STRUCT), OutputTSComment, iRow - 1, iCol - 1)
                End If
            Next iCol
        Next iRow

    End Sub

    ''' <summary>
    ''' Sizes the header arrays and fills them from every pair of rows and columns.
    ''' </summary>
    Private Sub FillOutputHeader()
        Dim nbHeaderRows As Integer
        Dim nbHeaderCols As Integer

        'Depending of the format(1,2,3,4,5,6) of the report ->header will either contains
        'Only a single column and multiple row (1,4,5,6), or a single row and multiple column (3),
        'Or multiple row and columns (2)

        If QrOptions.QrFormatReport = 1 Or QrOptions.QrFormatReport = 100 Then
            nbHeaderRows = 4
            nbHeaderCols = 1
        ElseIf QrOptions.QrFormatReport = 2 Then
            nbHeaderRows = 3
            nbHeaderCols = 2
        ElseIf QrOptions.QrFormatReport = 3 Then
            nbHeaderRows = 1
            nbHeaderCols = 4
        ElseIf QrOptions.QrFormatReport = 4 Then
            nbHeaderRows = 4
            nbHeaderCols = 1
        ElseIf QrOptions.QrFormatReport = 5 Then
            'For Instruments the headrow will contain PeriodCode/Refresh
            nbHeaderRows = 2
            nbHeaderCols = 3
        ElseIf QrOptions.QrFormatReport = 6 Then
            nbHeaderRows = 1
            nbHeaderCols = 4
        End If

        ' the number of columns of OutputHead(n * n) is the number of fields i made a resize
        ' OutputHeadCol matrice de n lignes de 1 colonnes.
        ' OutputHeadRow matrice de n coloonnes et 1 ligne.
        ReDim OutputHeadCol(nbHeaderRows, QrColumnsList.Count - 1)
        ReDim OutputHeadRow(QrRowsList.Count - 1, nbHeaderCols)

        Dim iRow, iCol As Integer
        For iRow = 0 To QrRowsList.Count - 1
            For iCol = 0 To QrColumnsList.Count - 1
                'QRStruct holds the current contents of the collections of companies\items\fieldid\Period\Refresh
                'Collection with 1 based elements
                Dim header1 As ModMain.QR_STRUCT = CType(QrColumnsList(iCol + 1), QR_STRUCT)
                'Collection with 1 based elements
                Dim header2 As ModMain.QR_STRUCT = CType(QrRowsList(iRow + 1), QR_STRUCT)
                FillOutputHead(header1, header2, iRow, iCol)
            Next iCol
        Next iRow

    End Sub

    Private Function getFieldName(myfield As ClsFieldInfo) As String
        If myfield.DisplayName <> "" Then
            Return myfield.DisplayName
        Else
            Return myfield.FieldName
        End If
    End Function

    Private Function getFieldId(myfield As ClsFieldInfo) As String
        Return myfield.InFieldIdStr
    End Function

    ''' <summary>
    ''' Returns the text for a period header. Some branches return numbers, which the function's
    ''' String return type turns into text.
    ''' </summary>
    Private Function getFieldPeriod(myField As ClsFieldInfo, myPeriod As ClsPeriodInfo) As String

        Dim period_code As String = ""

        ' For a field with a negative Status, the raw period code is returned without any
        ' conversion.
        If myField.Status < 0 Then
            Return myPeriod.PeriodCode
        End If

        If myField.DicoEntry.IsYearDependent = 2 Then

            If Len(myPeriod.PeriodCode) = 3 And
                Left(UCase(myPeriod.PeriodCode), 2) = "FY" Then
                'cas des period code FY1 FY2 FY3 --> les years than become 2018 2019 or 2020 const by this app : no need to avaluate if CY or NY...( for quarters : need to avaluate if 2015Q1 ->Q1 2016 or Current year)
                'RND Check (pour les longs le bon header) Piste possible à l'appel de GetInterimPeriodListForOneCompany
                'quick Report avec QUOTES doit donner trois annees F et non NTM
                If myPeriod.IsDymanicPeriod Then
                    myPeriod.OutPeriodCode = myPeriod.YYearSelected
                Else
                    myPeriod.OutPeriodCode = myPeriod.InPeriodCode
                End If

            Else
                If myPeriod.IsDymanicPeriod Then
                    myPeriod.OutPeriodCode = myPeriod.YYearSelected
                Else
                    myPeriod.OutPeriodCode = myPeriod.InPeriodCode
                End If
            End If
            ' An empty PeriodCode gives "#Invalid Period", even though OutPeriodCode was set
            ' above.
            If myPeriod.PeriodCode.Equals("") Then
                Return "#Invalid Period"
            Else
                Return myPeriod.OutPeriodCode
            End If

        ElseIf myField.DicoEntry.IsYearDependent = 4 And
               (UCase(myField.DicoEntry.CurrencyConvSource) = "FAC" Or
                UCase(myField.DicoEntry.CurrencyConvSource) = "QUO") Then
            'Si header =annees avec un field yearDependent = 4 : Balance Sheet field -pas result ni bargraph- en fieldId=periodCode
            SetFieldHeader(Me, myField, myPeriod)
            ' When YYearSelected is 0, the raw period code is used instead of a year.
            If myPeriod.YYearSelected = 0 Then
                period_code = myPeriod.PeriodCode
            Else
                period_code = myPeriod.YYearSelected
            End If
            If myPeriod.PeriodCode.Equals("") Then
                period_code = "#Invalid Period"
            End If
            Return period_code
        ElseIf myField.DicoEntry.IsYearDependent = 5 Or
         myField.DicoEntry.IsYearDependent = 6 Or
         myField.DicoEntry.IsYearDependent = 7 Then
            'Si header = annees fy0, fy1, fy2 pour des fields de type consensus
            'Donc il faut commencer par bien dissocier les fields de type Consensus Fwd
            'Si bien un consensus fwd
            If myField.FieldName.Contains("Forward") Then
                Dim str_IdFy2 As String = ""

                'le Problème c'est que pour calculer les header col il faut le bon periodCode

                If String.IsNullOrEmpty(myPeriod.InPeriodCode) Then
                    'Forward consensus avec périodCode vide ex: EPS FISCAL YEAR 1 ESTIMATE
                    'donc je prends le field id qui fait partie de BFO

                    str_IdFy2 = myField.InFieldIdStr
                ElseIf myPeriod.UpdateMode.Contains("/") And
                myPeriod.UpdateMode.Contains("#") Then
                    'Forward consensus contenant la période ex: EPS BMP/#FY2
                    'dans ce cas le refresh contient la période
                    'donc je prends le refresh qui fait partie de AFO
                    str_IdFy2 = myPeriod.UpdateMode
                End If

                If str_IdFy2.Contains("/") And
                str_IdFy2.Contains("#") Then
                    'On cherche la première année
                    Dim str_FY As String = Split(str_IdFy2, "/")(1)
                    ' Only the first character after the first "/" is tested. A code that matches
                    ' none of 0, 1, 2 or N falls through and returns period_code, which is still
                    ' "" at that point.
                    str_FY = Mid(str_FY, 1, 1)
                    If str_FY.Contains("0") Then
                        'FY0
                        Return UserProfile.GetFY0
                    ElseIf str_FY.Contains("1") Then
                        'FY1
                        Return UserProfile.GetFY0 + 1
                    ElseIf str_FY.Contains("2") Then
                        'FY2
                        Return UserProfile.GetFY0 + 2
                    ElseIf str_FY.Contains("N") Then
                        'NTM
                        Return "NTM"
                    End If
                Else
                    Return myPeriod.OutPeriodCode
                End If

            Else
                ' Any "0" in OutPeriodCode gives "Current", not only in a code such as "FY0".
                If myPeriod.OutPeriodCode.Contains("0") Then
                    Return "Current"
                Else
                    Return myPeriod.OutPeriodCode
                End If
            End If

            'Si header = mm/yyyy
        Else

            If myPeriod.IsDymanicPeriod Then
                'CY -1 / CY / CY+1
                SetFieldHeader(Me, myField, myPeriod)
                ' In mode 12, from July to December the current year plus YYearOffset is used.
                ' From January to June the previous year is the base. For example, in March of
                ' year Y with offset 1, the result is Y.
                If myPeriod.YPeriodMode = 12 Then
                    'le mode 12 represente CY0
                    If Now.Month > 6 Then
                        Return Now.Year + myPeriod.YYearOffset
                    Else
                        ' nous sommes indecis sur le utilisateur qui veulent voire l'annee prodochaine lorsque nous somes en fin d'annee (Nov / dec) 
                        ' donc pour l'instant on ce limite a voire les annee antrerior ( fin de "ex"er et début du suivant)
                        Return Now.Year - 1 + myPeriod.YYearOffset
                    End If
                Else
                    'Cette ligne est la pour les valeur change Value et percentage Change
                    Return myPeriod.OutPeriodCode
                End If
            Else
                'FY-1 FY0 FY1, FY3 FY4 FY5...

                If myPeriod.PeriodCode.Equals("0") Or
                        myPeriod.PeriodCode.Equals("") Then
                    Return "#Invalid Period"
                Else
                    Return myPeriod.PeriodCode
                End If

            End If
        End If
        Return period_code
    End Function

    ''' <summary>
    ''' Line breaks are turned into "#$" so the refresh text stays in one CSV cell. CRLF is replaced
    ''' first so it becomes one marker, not two. For example, "A" CRLF "B" becomes "A#$B".
    ''' </summary>
    Private Function getFieldRefresh(myPeriod As ClsPeriodInfo) As String
        Dim str As String
        str = myPeriod.UpdateMode
        '#Update
        str = str.Replace(vbCrLf, "#$")
        str = str.Replace(vbLf, "#$")
        str = str.Replace(vbCr, "#$")
        Return str
    End Function

    Private Function getFieldOutputFormat(myfield As ClsFieldInfo) As String
        Dim output As String = ""
        If Not IsNothing(myfield.DicoEntry) Then
            ' A non-zero scale flag forces "L", whatever FieldType says.
            If myfield.DicoEntry.isQRGlobScaleFactApplicable <> 0 Then
                output = "L" 'long in a QR
            Else
                Select Case UCase(myfield.DicoEntry.FieldType)
                    Case "D"
                        output = "D"
                    Case "T"
                        output = "DT"
                    Case "T1"
                        output = "T1"
                    Case "P"
                        output = "P2"
                    Case "P4"
                        output = "P4"
                    Case "S"
                        output = "S"
                    Case "I"
                        output = "L"
                    Case "L"
                        output = "L"
                    Case "F"
                        output = "F4"
                    Case "F2"
                        output = "F2"
                End Select
            End If
        End If

        ' A missing DicoEntry or an unknown FieldType leaves "". It is logged and still returned.
        If output = "" Then
            Log.Warn($"Field without format: {myfield.FieldName}")
        End If

        Return output

    End Function

    ''' <summary>
    ''' Writes the header and data grid built by GetData to a CSV in the input folder, plus a
    ''' comment file when AddTSComment is set. The files are then copied and moved, and Excel is
    ''' triggered.
    ''' </summary>
    Public Function OutputWrite2(ByRef myJob As ClsJob) As Boolean
        Dim iRow As Integer
        Dim iCol As Integer
        Dim iCellNumber As Integer
        Dim str As String = ""
        Dim separator As String = ""

        Dim xlApp As Microsoft.Office.Interop.Excel.Application = Nothing
        separator = ModCommon.setSeparator(myJob.File, myJob.Sheet)

        If myJob.Outputfile = "" Or IsNothing(separator) Then Return False

        'récupération du nom du fichier de sortie sans chemin
        Dim fileName As String = Mid(myJob.Outputfile, InStrRev(myJob.Outputfile, "\"))  'Isole le nom: (1 2004 ou 2 2004 )
        Dim fileName2 As String = Left(fileName, Len(fileName) - 4) & "_2.csv"

        fileName = AppFolder.getFolder(AppFolder.folderTags.indir) & fileName
        Dim fileName2FullPath As String = AppFolder.getFolder(AppFolder.folderTags.indir) & fileName2


        ' Later writes append, so old files must be deleted first. They are deleted even when the
        ' sheet check below ends the call early.
        If My.Computer.FileSystem.FileExists(fileName) Then
            My.Computer.FileSystem.DeleteFile(fileName)
        End If

        If My.Computer.FileSystem.FileExists(fileName2FullPath) Then
            My.Computer.FileSystem.DeleteFile(fileName2FullPath)
        End If

        Try
            ' Check Warning if sheet is delted
            xlApp = Common.Utils.ExcelComExt.GetExcelFromhWnd(CLng(myJob.hWnd), myJob.File)

            ' A missing Excel instance is only reported, and writing goes on. The sheet check
            ' below is skipped when xlApp is Nothing.
            If IsNothing(xlApp) Then
                If ModExtensions.IsNotNothing(myJob.hWnd) Or ModExtensions.IsNotNothing(myJob.File) Then
                    FormMain.InvoqueIfMessageBox("ERROR: Cannot found the correct Excel Application" & vbCrLf &
                                                 "Multiple Excel instances.")
                    EfInternalError(ClsSydatixException.ErrId.AssignExcelHandle, "Automation error : Cannot find proper Excel Handle !", True)
                    Log.Error($"OutputWrite QR: multiple instance on file - {myJob.File} - with hwd - {myJob.hWnd} -.")
                End If
            End If

            ' Only display mode 3 requires the target sheet to exist. Otherwise the write stops
            ' here with no file written.
            If Not IsNothing(xlApp) AndAlso QrOptions.QrDisplay = 3 AndAlso Not Common.Utils.ExcelWrapper.isSheetPresentInWrkb(xlApp, myJob.Sheet) Then
                FormMain.InvoqueIfMessageBox($"The sheet named {myJob.Sheet} has been deleted, the report cannot be written.")
                Log.Error($"OutputWrite QR: sheet named {myJob.Sheet} has been deleted.")
                Return False
            End If
            str = ModCommon.addElement(separator, New List(Of String) From {"type", "QR", "path", myJob.Path,
                         "file", myJob.File, "sheet", myJob.Sheet, "cell", myJob.Cell, "qrformat", CStr(QrOptions.QrFormatReport),
                                                                            "display", CStr(QrOptions.QrDisplay), "typeRequest", myJob.typeRequest})

            If QrOptions.QRFormatOutput Then str = str & "formatoutput" & separator & "yes" & separator

            If QrOptions.QRTranspose Then str = str & "transpose" & separator & "yes" & separator

            '--------------------------------------------------------
            'update calcmode in jaltarel javascript side in IBS_InitIniParams function ( initialisation of xls param)
            '--------------------------------------------------------
            If Not UserProfile.DisplayUpdate Then str = str & "DisplayUpdate" & separator & "no" & separator


            If UserProfile.GetSwitchRtoF() Then str = str & "SWITCHRTOF" & separator & "yes" & separator Else str = str & "SWITCHRTOF" & separator & "no" & separator
            If UserProfile.CalcModeAuto Then str = str & "calcmode" & separator & "auto" & separator Else str = str & "calcmode" & separator & "manual" & separator
            '--------------------------------------------------------
            ' update calcmode in javascrit side in IBS_InitIniParams function ( initialisation of xls param)
            '--------------------------------------------------------
            If myJob.newReport Then str = str & "newReport" & separator & "TRUE" & separator

            str = str & vbCrLf

            ' These are upper indexes. nbHeaderCols + 1 is the number of row-header columns in
            ' front of the data.
            Dim nbHeaderCols As Integer = UBound(OutputHeadRow, 2)
            Dim nbHeaderRows As Integer = UBound(OutputHeadCol, 1)

            ' Each header line starts with a label cell (options, currency, time of update, or
            ' nothing from row 3 on). Then come nbHeaderCols + 1 separators, so the column headers
            ' start above the first data column.
            For iRow = 0 To nbHeaderRows

                'Parcours des header

                If iRow = 0 Then
                    'Fist line
                    'Generates the option string
                    str = str & QrOptions.GetOptionString().Replace(vbCrLf, separator & "$")
                ElseIf iRow = 1 Then
                    'second line
                    If QrOptions.CurrencyToDisplay.Equals("LOCAL") Then
                        str = str & "Currency: Reference"
                    Else
                        Dim cur_label As String = CurrencyItem.GetDisplayText(QrOptions.CurrencyToDisplay)
                        str = str & "Currency: " & QrOptions.CurrencyToDisplay & " - " & cur_label
                    End If
                    ' Only scale factors 1 and 0.001 get a label. Any other factor adds nothing.
                    If QrOptions.QRGlobalScaleFactor = 1 Then
                        str = str & " (thousands)"
                    ElseIf QrOptions.QRGlobalScaleFactor = 0.001 Then
                        str = str & " (millions)"
                    End If
                ElseIf iRow = 2 Then
                    str = str & "Updated: " & FormatDateTime(Date.Now, vbGeneralDate)
                End If

                ' For example, format 1 has OutputHeadRow columns 0..1, so two separators are
                ' added. Each data row has two row-header cells, then a separator before every
                ' value, so both start at the third column.
                For iCellNumber = 0 To nbHeaderCols
                    str = str & myJob.OutputListSeparator
                Next iCellNumber

                'Parcours des colonnes
                For iCol = 0 To UBound(OutputHeadCol, 2)
                    ' set the surounding '"' necessary to separte any date already splitted by the parameter "Date separator"
                    ' exemple date 01/12/2015  if excel date separator are "/"
                    If TypeOf OutputHeadCol(iRow, iCol) Is String Then
                        ' The quotes are stored back into OutputHeadCol, so after the write the
                        ' array holds quoted values.
                        OutputHeadCol(iRow, iCol) = """" & OutputHeadCol(iRow, iCol) & """"
                    End If
                    If iCol = 0 Then  ' No coma once at the begining of the line
                        str = str & OutputHeadCol(iRow, iCol)
                    Else
                        str = str & myJob.OutputListSeparator & OutputHeadCol(iRow, iCol)
                    End If
                Next iCol
                str = str & vbCrLf
            Next iRow

            'Parcours des lignes
            For iRow = 0 To UBound(OutputHeadRow, 1)
                For iCol = 0 To UBound(OutputHeadRow, 2)
                    ' set the surounding '"' necessary to separte any date already splitted by the parameter "Date separator"
                    ' exemple date 01/12/2015  if excel date separator are "/"
                    If TypeOf OutputHeadRow(iRow, iCol) Is String Then
                        OutputHeadRow(iRow, iCol) = """" & OutputHeadRow(iRow, iCol) & """"
                    End If
                    If iCol = 0 Then  ' No coma once at the begining of the line
                        str = str & OutputHeadRow(iRow, iCol)
                    Else
                        str = str & myJob.OutputListSeparator & OutputHeadRow(iRow, iCol)
                    End If
                Next iCol
                '
                For iDataCol As Integer = 0 To UBound(OutputDatas, 2)
                    ' Dates go through myJob.ConvertDate, strings are HTML-encoded and quoted, and
                    ' Doubles use the invariant culture so "." is the decimal mark. OutputDatas
                    ' must have as many rows as OutputHeadRow.
                    If TypeOf OutputDatas(iRow, iDataCol) Is Date Then
                        OutputDatas(iRow, iDataCol) = myJob.ConvertDate(OutputDatas(iRow, iDataCol))
                    Else
                        If TypeOf OutputDatas(iRow, iDataCol) Is String Then
                            ' set the surounding '"' necessary to separte any string already contains a coma Or point comma (RIC for instance)
                            OutputDatas(iRow, iDataCol) = """" & System.Net.WebUtility.HtmlEncode(CStr(OutputDatas(iRow, iDataCol))) & """"
                        Else
                            If TypeOf OutputDatas(iRow, iDataCol) Is Double Then
                                OutputDatas(iRow, iDataCol) = Convert.ToString(OutputDatas(iRow, iDataCol), CultureInfo.InvariantCulture)
                            End If
                        End If
                    End If

                    ' No coma once at beginning of line
                    str = str & myJob.OutputListSeparator & OutputDatas(iRow, iDataCol)
                Next iDataCol

                str = str & vbCrLf

                ' Write every 3900 chars to file to avoir to big strings in memory
                If Len(str) > 3900 Then
                    My.Computer.FileSystem.WriteAllText(fileName, str, True)
                    str = ""
                End If

            Next iRow
            ' This final append flushes the rows left in the buffer after the last 3900-character
            ' flush.
            My.Computer.FileSystem.WriteAllText(fileName, str, True)

            'Ajout d'un nouveau fichier contenant les commentaires de TS
            If QrOptions.AddTSComment = True Then
                str = ""
                For iRow = 0 To UBound(OutputTSComment, 1)
                    For iCol = 0 To UBound(OutputTSComment, 2)
                        If iCol = 0 Then  ' No coma once at the begining of the line
                            str = str & OutputTSComment(iRow, iCol)
                        Else
                            str = str & myJob.OutputListSeparator & OutputTSComment(iRow, iCol)
                        End If
                    Next iCol
                    str = str & vbCrLf
                    ' Write every 3900 chars to file to avoir to big strings in memory
                    If Len(str) > 3900 Then
                        My.Computer.FileSystem.WriteAllText(fileName2FullPath, str, True)
                        str = ""
                    End If
                Next iRow
                My.Computer.FileSystem.WriteAllText(fileName2FullPath, str, True)
            End If

            ' The copy has to happen before the move, because the move takes the file out of the
            ' input folder.
            CopyToIndirOld(fileName)
            MoveFileToFolder(fileName, AppFolder.folderTags.indirTmp)
            If QrOptions.AddTSComment = True Then MoveFileToFolder(fileName2FullPath, AppFolder.folderTags.indirTmp)

        Catch ioEx As IOException
            Throw New ClsSydatixException("9123 : IO Exception" & ioEx.Message)
        Catch secu As Security.SecurityException
            Throw New ClsSydatixException("9124 : SecurityException Exception" & secu.Message)
        Catch ex As Exception
            Throw New ClsSydatixException("9125 : " & ex.Message)
        End Try

        ' Only reached when writing succeeded, because every exception above is rethrown.
        TriggerExcel(myJob)

        Log.Info("CSV File generated [" & myJob.Outputfile & "] " & vbCrLf & vbTab & iRow & "lines - " & iCol & "columns")

        Return True
    End Function

    ''' <summary>
    ''' Rebuilds QrColumnsList and QrRowsList for the current format. Any exception is logged and
    ''' passed on to the caller.
    ''' </summary>
    Public Sub FillQrLists(ByVal efcodeList As Collection, ByVal fieldList As Collection)
        ' Il nous faut trois listes

        QrColumnsList = New Collection
        QrRowsList = New Collection

        Try
            ' lignes=Fields colonnes=companies.
            If QrOptions.QrFormatReport = 1 Then
                ' fieldList
                '===========
                ' TopRow contains FieldId's so we stock that in RowList
                ' In here a field can be a time series with "/" or a TimeSeries that also contain PeriodCode with "/"

                Dim myHeader As ModMain.QR_STRUCT

                ' Format 1: fields become columns and company codes become rows.
                For Each myHeader In fieldList
                    QrColumnsList.Add(myHeader)
                Next

                ' EfCodeList
                '=============
                ' If we're in this condition TOW = false so we have to stor the efcodeList in the rows (lignes)
                ' colonne A contains efCode's so we stock that in RowList
                Dim myEfCode As String
                Dim myRow As ModMain.QR_STRUCT
                For Each myEfCode In efcodeList
                    myRow = New ModMain.QR_STRUCT
                    myRow.EfCode = myEfCode
                    QrRowsList.Add(myRow)
                Next


            ElseIf QrOptions.QrFormatReport = 2 Then
                ' Colonnes = companies et row  fieldList (field et période).
                ' efcodeList = premiere colonne
                ' fieldList Rows, 
                For myRow = 1 To fieldList.Count
                    Dim myHeader As New ModMain.QR_STRUCT
                    myHeader.FieldID = fieldList.Item(myRow).FieldID
                    ' Rows are keyed by FieldID and columns by PeriodCode, so repeats are dropped
                    ' and the first one wins. Every column uses only the first company code, so an
                    ' empty efcodeList stops the build.
                    If Not QrRowsList.Contains(fieldList.Item(myRow).FieldID) Then
                        QrRowsList.Add(myHeader, fieldList.Item(myRow).FieldID)
                    End If

                    'colums period
                    myHeader = New ModMain.QR_STRUCT
                    myHeader.EfCode = efcodeList.Item(1)
                    myHeader.PeriodCode = fieldList.Item(myRow).PeriodCode
                    myHeader.Refresh = fieldList.Item(myRow).Refresh

                    If Not QrColumnsList.Contains(fieldList.Item(myRow).PeriodCode) Then
                        QrColumnsList.Add(myHeader, fieldList.Item(myRow).PeriodCode)
                    End If
                Next

                'Colonnes = PeriodCode row  fieldList (field et période).
            ElseIf QrOptions.QrFormatReport = 3 Then 'Colonne fieldId, Ligne Period
                Dim myHeader As ModMain.QR_STRUCT
                Dim efcodeL As String

                For Each myHeader In fieldList
                    QrRowsList.Add(myHeader)
                Next

                'Add the Code of the company
                For Each efcodeL In efcodeList
                    myHeader = New ModMain.QR_STRUCT
                    myHeader.EfCode = efcodeL
                    QrColumnsList.Add(myHeader)
                Next

                'columns = periode row = cpy + fieldId
            ElseIf QrOptions.QrFormatReport = 4 Then 'Columns Period Row Field and EfCodeList
                Dim myHeader As ModMain.QR_STRUCT
                'add period
                For myRow = 1 To fieldList.Count
                    ' The same header variable is reused without reset. Rows are keyed as period &
                    ' "_" & refresh, for example "FY1_", so repeated pairs are added only once.
                    myHeader.PeriodCode = fieldList.Item(myRow).PeriodCode

                    'concatenation name+'_'+refresh
                    myHeader.Refresh = fieldList.Item(myRow).Refresh
                    Dim concat As String = fieldList.Item(myRow).PeriodCode & "_" & fieldList.Item(myRow).Refresh

                    If Not QrRowsList.Contains(concat) Then
                        QrRowsList.Add(myHeader, concat)
                    End If
                Next

                'Add efcodeList
                For myRow = 1 To efcodeList.Count
                    Dim myHeader2 As ModMain.QR_STRUCT
                    myHeader2 = New ModMain.QR_STRUCT
                    myHeader2.EfCode = efcodeList(myRow)
                    myHeader2.FieldID = fieldList.Item(myRow).FieldID
                    QrColumnsList.Add(myHeader2)
                Next

            ElseIf QrOptions.QrFormatReport = 5 Then
                ' Format 5 also pairs companies with fields by position, and reads period and
                ' refresh from the field at the same index.
                For j = 1 To efcodeList.Count
                    Dim myHeader As ModMain.QR_STRUCT
                    myHeader = New ModMain.QR_STRUCT
                    myHeader.EfCode = efcodeList(j)
                    myHeader.PeriodCode = fieldList.Item(j).PeriodCode
                    myHeader.Refresh = fieldList.Item(j).Refresh
                    QrRowsList.Add(myHeader)
                Next

                For j = 1 To fieldList.Count
                    Dim myHeader2 As ModMain.QR_STRUCT = New ModMain.QR_STRUCT
                    myHeader2.FieldID = fieldList.Item(j).FieldID
                    ' Columns are keyed by FieldID, so a field that repeats is added only once.
                    If Not QrColumnsList.Contains(fieldList.Item(j).FieldID) Then
                        QrColumnsList.Add(myHeader2, fieldList.Item(j).FieldID)
                    End If
                Next
            ElseIf QrOptions.QrFormatReport = 6 Then

                'On met le periodCode dans la column
                For j = 1 To fieldList.Count
                    Dim myHeader As ModMain.QR_STRUCT = New ModMain.QR_STRUCT
                    myHeader.PeriodCode = fieldList.Item(j).PeriodCode
                    myHeader.Refresh = fieldList.Item(j).Refresh
                    QrColumnsList.Add(myHeader)
                Next

                ' Format 6 pairs companies with fields by position in the rows, and puts every
                ' period in the columns, repeats included.
                Dim myHeader2 As ModMain.QR_STRUCT
                For j = 1 To efcodeList.Count
                    myHeader2 = New ModMain.QR_STRUCT
                    myHeader2.EfCode = efcodeList(j)
                    myHeader2.FieldID = fieldList.Item(j).FieldID
                    QrRowsList.Add(myHeader2)
                Next

            End If
        Catch ex As Exception
            Log.Error("FillQrLists", ex)
            Throw
        End Try

    End Sub


    ''' <summary>
    ''' Registers each entry's company. A valid EfCode is used as it is. A Lantetix code is swapped
    ''' for the first code that the search returns, when that code is not empty and differs. Codes
    ''' that are neither are not registered.
    ''' </summary>
    Public Sub convertLantetixCode(ByRef QrStruclCol As Collection)
        For iDatas As Integer = 1 To QrStruclCol.Count
            Dim qrDatas As ModMain.QR_STRUCT = CType(QrStruclCol(iDatas), QR_STRUCT)
            If IsNothing(qrDatas.EfCode) Then Continue For
            If EfIsValidEfCode(qrDatas.EfCode) Then
                ' no extension in Infin list in vba.... skipping is quite basic and without looking for already existing code 
                ' and messaging changes to end user. Continue for
                AddOneCompany(qrDatas.EfCode)
            ElseIf IDPUtils.IsLantetixCode(qrDatas.EfCode) Then
                ' Convert the lantetix code to efcode

                Dim coll As Collection = SearchJaltarelInstrument(qrDatas.EfCode)
                Dim efcode1 As String = String.Empty
                If Not coll Is Nothing AndAlso coll.Count > 0 Then
                    Dim myCompany As ClsCompany = CType(coll(1), ClsCompany)
                    efcode1 = myCompany.Code
                End If

                If qrDatas.EfCode <> efcode1 And efcode1 <> "" Then
                    ' The original code stays in NativeCode, so FillOutputHead can fall back on it
                    ' when EfCode is blank.
                    qrDatas.NativeCode = qrDatas.EfCode 'Stock the actual lantetix code for borderrow display in excel 
                    qrDatas.EfCode = efcode1
                    ' The entry is removed and added back at the same index, so the updated copy
                    ' replaces the old one without changing the order. Any key the entry had is
                    ' lost.
                    QrStruclCol.Remove(iDatas)
                    If iDatas = 1 Then
                        QrStruclCol.Add(qrDatas, before:=1)
                    Else
                        QrStruclCol.Add(qrDatas, after:=iDatas - 1)
                    End If
                End If
                ' When the search finds nothing, the original code is registered unchanged.
                AddOneCompany(qrDatas.EfCode)

            End If

        Next


    End Sub
    ''' <summary>
    ''' Adds codes not yet in QrCompanyListUnique, and stops at once if that list has never been
    ''' created. Each add still goes through the company limit in AddOneCompany.
    ''' </summary>
    Public Sub CheckForNewCompanies(ByVal CodeCol As Collection)
        If IsNothing(QrCompanyListUnique) Then
            Exit Sub
        End If

        For Each Code As String In CodeCol
            If Not QrCompanyListUnique.Contains(Code) Then
                AddOneCompany(Code)
            End If
        Next

    End Sub

End Class
