Imports Lantetix.Excel.Common.Utils
Imports log4net

''' <summary>
''' Direct output of the jobs with DirectExcelUpdate (code look-up, list and table downloads): the
''' result is written into the job's own cells instead of a .csv file for GetNewCsv.
''' </summary>
Module ModXlUpdateCells
    Private ReadOnly Log As ILog = LogManager.GetLogger("ModXlUpdateCells")

    ''' <summary>
    ''' Writes the 2-D table (rows, columns) from the job's cell down and right, in the job's sheet and
    ''' workbook of the Excel found by the job's window handle, then runs the job's end macros through
    ''' LaunchPostMarco (which holds them back until the last name of a code look-up). A table that
    ''' could not be written marks the job as failed.
    ''' </summary>
    Public Sub ExcelUpdateCell(ByRef myJob As ClsJob, ByVal myTable As Object)
        Dim written As Boolean = False
        SyncLock myExcelLock
            Dim xlApp As Microsoft.Office.Interop.Excel.Application = Nothing
            Try
                xlApp = ExcelComExt.GetExcelFromhWnd(CInt(CLng(myJob.hWnd)), myJob.File)
                If IsNothing(xlApp) Then
                    Log.Error($"ExcelUpdateCell: no Excel with the window {myJob.hWnd} and the file {myJob.File}")
                Else
                    ' Up to three attempts, 200 ms apart, while the user is editing a cell.
                    For i As Integer = 1 To 3
                        If Not ExcelWrapper.IsExcelEditing(xlApp) Then
                            Dim xlSheet As Microsoft.Office.Interop.Excel.Worksheet = xlApp.Workbooks(myJob.File).Worksheets(myJob.Sheet)
                            xlSheet.Range(myJob.Cell).Resize(myTable.GetLength(0), myTable.GetLength(1)).Value2 = myTable
                            written = True
                            Exit For
                        End If
                        ModInit.Sleep(200)
                    Next
                End If
            Catch ex As Exception
                Log.Error("ExcelUpdateCell", ex)
            Finally
                ExcelWrapper.ExcelRCO(xlApp)
            End Try
        End SyncLock

        If Not written Then myJob.syncCommandSuccess = False
        LaunchPostMarco(myJob)
    End Sub

End Module
