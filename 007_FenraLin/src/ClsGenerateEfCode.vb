Imports Lantetix.Excel.Common
Imports log4net

''' <summary>
''' Writes the selected instrument data as a delimited file and hands it to the spreadsheet. The
''' optional columns come from GenerateEfcode, and the rows come from
''' FormGenerateEfCode.OutputTable.
''' </summary>
Public Class ClsGenerateEfCode

    Public Structure SEARCH_SETTINGS
        Dim CtryCodeSel As Boolean
        Dim StatusSel As Boolean
        Dim ISINSel As Boolean
        Dim TickerSel As Boolean
        Dim RICSel As Boolean
        Dim ConfidenceLevelSel As Boolean
    End Structure

    Public NameCol As Collection
    Public GenerateEfcode As SEARCH_SETTINGS

    Private Shared ReadOnly Log As ILog = LogManager.GetLogger("ClsGenerateEfCode")

    Public Sub New()

    End Sub

    Public Sub SetNames(ByRef myCol As Collection)
        NameCol = myCol
    End Sub

    ''' <summary>
    ''' Returns False without writing anything when there is no output file or setSeparator
    ''' gives Nothing. ClsSydatixException is logged and rethrown. Any other failure is logged and
    ''' rethrown as ClsSydatixException naming the output file. Every write appends, so the
    ''' descriptor line from addElement comes first in what is written.
    ''' </summary>
    Public Function OutputWriteGN(ByRef myJob As ClsJob) As Boolean

        Dim jIndex As Integer
        Dim kIndex As Integer

        Dim myString As String = ""
        Dim MyNodeName As String

        MyNodeName = setSeparator(myJob.File, myJob.Sheet)
        If myJob.Outputfile = "" Or IsNothing(MyNodeName) Then Return False

        Try
            ' When the target cell is on row 1, the titles option is switched off on the form
            ' itself. No header row is then written and SETTILE is "NO".
            If IsFisrtExcelRow(myJob.Cell) Then
                FormGenerateEfCode.chkTitles.Checked = False
            End If
            If FormGenerateEfCode.chkTitles.Checked = False Then
                myString = addElement(MyNodeName, New List(Of String) From {"type", "GN", "path", myJob.Path, "file", myJob.File, "sheet", myJob.Sheet, "cell", myJob.Cell, "SETTILE", "NO"}, False)
                myString = myString & vbCrLf
            Else
                myString = addElement(MyNodeName, New List(Of String) From {"type", "GN", "path", myJob.Path, "file", myJob.File, "sheet", myJob.Sheet, "cell", myJob.Cell, "SETTILE", "YES"}, False)
                myString = myString & vbCrLf
                myString = myString & "EfCode" & myJob.OutputListSeparator
                myString = myString & "Name" & myJob.OutputListSeparator

                If GenerateEfcode.ISINSel = True Then
                    myString = myString & "ISIN" & myJob.OutputListSeparator
                End If
                If GenerateEfcode.CtryCodeSel = True Then
                    myString = myString & "Country Code" & myJob.OutputListSeparator
                End If
                If GenerateEfcode.StatusSel = True Then
                    myString = myString & "Status" & myJob.OutputListSeparator
                End If
                If GenerateEfcode.TickerSel = True Then
                    myString = myString & "Ticker" & myJob.OutputListSeparator
                End If
                If GenerateEfcode.ConfidenceLevelSel = True Then
                    myString = myString & "Confidence Level"
                Else
                    myString = myString.Substring(0, Len(myString) - Len(myJob.OutputListSeparator))
                End If
                myString = myString & vbCrLf
            End If
            'if the user has not selected anything in the chose data list of choose data screen, output table becomes nothing, hence, only write the header

            If IsNothing(FormGenerateEfCode.OutputTable) Then
                myString = myString & vbCrLf
            Else

                For jIndex = 0 To UBound(FormGenerateEfCode.OutputTable, 1)
                    For kIndex = 0 To UBound(FormGenerateEfCode.OutputTable, 2)

                        ' String values are wrapped in double quotes, and the quoted value is
                        ' stored back into OutputTable.
                        If TypeOf (FormGenerateEfCode.OutputTable(jIndex, kIndex)) Is System.String Then
                            FormGenerateEfCode.OutputTable(jIndex, kIndex) = """" & FormGenerateEfCode.OutputTable(jIndex, kIndex) & """"
                        End If
                        'Remove the first semicolon character from the myString variable
                        If kIndex = 0 Then
                            If FormGenerateEfCode.OutputTable(jIndex, kIndex) = "" Then
                                Continue For
                            End If
                            myString = myString & FormGenerateEfCode.OutputTable(jIndex, kIndex)
                        Else
                            If FormGenerateEfCode.OutputTable(jIndex, kIndex) = "" Then
                                Continue For
                            End If
                            myString = myString & myJob.OutputListSeparator & FormGenerateEfCode.OutputTable(jIndex, kIndex)
                        End If
                    Next kIndex
                    myString = myString & vbCrLf
                    ' After each row the buffer is appended to the file once it passes 3900
                    ' characters, so the string never grows with the table size. The final
                    ' write below appends whatever is left, which is only the header when
                    ' there is no table.
                    If Len(myString) > 3900 Then
                        My.Computer.FileSystem.WriteAllText(myJob.Outputfile, myString, True)
                        myString = ""
                    End If
                Next jIndex
            End If
            My.Computer.FileSystem.WriteAllText(myJob.Outputfile, myString, True)

            TriggerExcel(myJob, "")

            ' After the loops each counter sits one past its upper bound, so a 10 x 4 table
            ' logs 10 lines and 4 columns. With no table both stay 0.
            Log.Info("CSV File generated [" & myJob.Outputfile & "] " & vbCrLf &
                     vbTab & CStr(jIndex) & "lines - " & CStr(kIndex) & "columns")

            Return True

        Catch ex As ClsSydatixException
            Log.Error("OutputWriteGN [ClsSydatixException]", ex)
            Throw ex
        Catch ex As Exception
            Log.Error("OutputWriteGN", ex)
            Dim MyMessage As String

            MyMessage = "cannot write in file [" & myJob.Outputfile & "]."
            Throw New ClsSydatixException(MyMessage)
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the row part of the address is 1, so "A1" gives True and "B12"
    ''' gives False.
    ''' </summary>
    Private Function IsFisrtExcelRow(ByVal CellAdress As String) As Boolean

        Dim RowNb As String = ""
        Dim MyChar As String
        Dim CharPos As Integer
        Dim FoundRowNb As Boolean

        Try
            ' The address is read from right to left, collecting digits until the column
            ' letter is reached.
            For CharPos = Len(CellAdress) To 0 Step -1
                MyChar = Mid(CellAdress, CharPos, 1)
                'read cell adress from right to left and pick up the numeric characters
                If IsNumeric(MyChar) Then
                    RowNb = MyChar & RowNb
                Else
                    'if there is a non numeric character(the column letter) then we have the row number so we should exit do while loop
                    Exit For
                End If
            Next
            ' if the first row is a constant then return tru eotherwise return false
            FoundRowNb = (CInt(RowNb) = 1)
        Catch ex As Exception
            ' With no trailing digits, CInt fails on the empty string. The error is logged and
            ' False is returned.
            Log.Error(NameOf(IsFisrtExcelRow), ex)
        End Try
        Return FoundRowNb
    End Function

End Class
