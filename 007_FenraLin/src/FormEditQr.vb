Imports System.ComponentModel

''' <summary>
''' EDITQR dialog: edits the general options of an existing Quick Report. OK writes the new option
''' text back as an "EQ" file, which the add-in stores on the report and marks it for refresh;
''' any other close writes a cancel. Set QrOption, MyQr and myJob before Show.
''' </summary>
Public Class FormEditQr
    Public QrOption As ClsQrOption
    Public MyQr As ClsQuickReport
    Public myJob As ClsJob
    Public InitCompleted As Boolean

    ''' <summary>
    ''' Shared because the field wizard sets it through the class name. While True the form keeps
    ''' what the user already chose instead of reloading the controls from QrOption.
    ''' </summary>
    Public Shared FromFieldWizard As Boolean

    Private Sub FormEditQr_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        OnOpenWindows(Me, myJob, True)
        FillCombos()
        If Not FromFieldWizard Then fillGeneralOptions()
    End Sub

    Private Sub FormEditQr_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        ' Only the first activation stops the progress bar and brings the form forward.
        If InitCompleted Then Return
        InitCompleted = True
        StopProgressBar(Nothing)
        Me.Activate()
    End Sub

    ''' <summary>
    ''' Item orders match the texts and indexes the Quick Report wizard uses for the same options.
    ''' Currencies show as "code - name"; the code is the text before " - ".
    ''' </summary>
    Private Sub FillCombos()
        cmbCurrency.Items.Clear()
        If IsNothing(Lantetix.Excel.Common.Business.Currency.currencies) OrElse Lantetix.Excel.Common.Business.Currency.currencies.Count = 0 Then
            Lantetix.Excel.Common.Business.Currency.CreateListCurrency()
        End If
        For Each c As Lantetix.Excel.Common.Business.Currency In Lantetix.Excel.Common.Business.Currency.currencies
            cmbCurrency.Items.Add(c.code & " - " & c.name)
        Next

        cmbDataUnit.Items.Clear()
        cmbDataUnit.Items.AddRange(New Object() {"Thousands", "Millions"})

        ' Index + 1 is the QrDisplayName value: 1 code, 2 name, 3 name and code.
        cmbHeaderContent.Items.Clear()
        cmbHeaderContent.Items.AddRange(New Object() {"Company Code", "Company Name", "Company Name + Code"})

        ' Index 0 is True (comments shown), index 1 False.
        cmbTsComment.Items.Clear()
        cmbTsComment.Items.AddRange(New Object() {"Display cell comment with corresponding date", "No cell comment"})

        CMBMergeEfcode.Items.Clear()
        CMBMergeEfcode.Items.AddRange(New Object() {"Display new code and remove company data", "Display previous code and company data", "Display new code and company data"})

        cmbLastY.Items.Clear()
        cmbLastY.Items.AddRange(New Object() {"Default - Best Field", "WVB", "MorningStar", "S&P", "Lantetix Analytics"})
    End Sub

    ''' <summary>
    ''' The stored LOCAL and LOCINF show as the LOC and REF entries of the currency list.
    ''' </summary>
    Private Sub fillGeneralOptions()
        ' A copy is passed, since the ByRef parameter would write back through the property.
        Dim current As String = QrOption.CurrencyToDisplay
        Dim code As String = ModCurrency.transformLocalCurrencies(current)
        cmbCurrency.SelectedIndex = 0
        For i As Integer = 0 To cmbCurrency.Items.Count - 1
            If cmbCurrency.Items(i).ToString.StartsWith(code & " - ") Then cmbCurrency.SelectedIndex = i
        Next

        cmbDataUnit.SelectedIndex = If(QrOption.QRGlobalScaleFactor = 1, 0, 1)
        txtNAValue.Text = QrOption.QRNAValue
        cmbHeaderContent.SelectedIndex = If(QrOption.QrDisplayName >= 1 AndAlso QrOption.QrDisplayName <= 3, QrOption.QrDisplayName - 1, 1)
        cmbTsComment.SelectedIndex = If(QrOption.AddTSComment, 0, 1)

        Select Case QrOption.QRMergeEfCodeManagement
            Case "DATA" : CMBMergeEfcode.SelectedIndex = 1
            Case "DATAEFCODE" : CMBMergeEfcode.SelectedIndex = 2
            Case Else : CMBMergeEfcode.SelectedIndex = 0
        End Select

        Select Case UCase(QrOption.LastY_Pivot)
            Case "WVB" : cmbLastY.SelectedIndex = 1
            Case "FACTSET", "MORNINGSTAR" : cmbLastY.SelectedIndex = 2
            Case "S&P" : cmbLastY.SelectedIndex = 3
            Case "LANTETIX ANALYTICS", "JALTAREL" : cmbLastY.SelectedIndex = 4
            Case Else : cmbLastY.SelectedIndex = 0
        End Select
    End Sub

    Private Sub setGeneralOptions()
        Dim code As String = Split(cmbCurrency.SelectedItem.ToString, " - ")(0)
        QrOption.CurrencyToDisplay = ModCurrency.transformLocalCurrencies(code)
        QrOption.QRGlobalScaleFactor = If(cmbDataUnit.SelectedIndex = 0, 1, 0.001)
        QrOption.QRNAValue = txtNAValue.Text
        QrOption.QrDisplayName = cmbHeaderContent.SelectedIndex + 1
        QrOption.AddTSComment = (cmbTsComment.SelectedIndex = 0)
        QrOption.QRMergeEfCodeManagement = {"WARNING", "DATA", "DATAEFCODE"}(CMBMergeEfcode.SelectedIndex)
        QrOption.LastY_Pivot = cmbLastY.SelectedItem.ToString
    End Sub

    ''' <summary>
    ''' A failed write falls back to a cancel, so the report does not stay marked as being edited.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        setGeneralOptions()
        MyQr.QrOptions = QrOption
        If Not QrOption.OutputWrite(myJob) Then
            myJob.OutputCancel("", False)
        End If
        Me.DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Close()
    End Sub

    Private Sub FormEditQr_Closing(sender As Object, e As CancelEventArgs) Handles MyBase.Closing
        If Me.DialogResult <> DialogResult.OK Then
            OnClosingForm(Me, myJob, e)
        End If
    End Sub

End Class
