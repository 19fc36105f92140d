''' <summary>
''' Period dialog of the precalculated fields (multiples and ratios with a Current/Forward,
''' Current/Last-Annual or Current/LTM period). The caller sets txtkey to the field id, enables
''' GBPeriod and GBND, and reads MultiplesPeriod, MultiplesKeyPeriod and MultiplesRefresh from its own
''' MyPeriod once the dialog returns OK.
''' </summary>
Public Class FormChampsPrecalcules

    Public myJob As ClsJob

    ''' <summary>
    ''' The callers reuse one instance, so the placement runs on every show, not only at Load.
    ''' </summary>
    Private Sub FormChampsPrecalcules_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then OnOpenWindows(Me, myJob, True)
    End Sub

    ''' <summary>
    ''' Builds one key per forecast year ticked, in the form "FieldId/year#month#netdebt", which is
    ''' the precalculated period code that ClsPeriodInfo reads. A disabled group gives "-1" for its
    ''' part. Example: field 1234, FY1, 3 months and annual net debt give "1234/1#3#A".
    ''' </summary>
    Private Sub cmdok_Click(sender As Object, e As EventArgs) Handles cmdok.Click
        Dim years As New Collection
        Dim labels As New List(Of String)

        If GBPeriod.Enabled Then
            If CHKFY0.Checked Then years.Add("0") : labels.Add("FY0")
            If CHKFY1.Checked Then years.Add("1") : labels.Add("FY1")
            If CHKFY2.Checked Then years.Add("2") : labels.Add("FY2")
            If CHKNTM.Checked Then years.Add("N") : labels.Add("NTM")
            If years.Count = 0 Then
                Beep()
                Exit Sub
            End If
        Else
            years.Add("-1")
        End If

        Dim monthCode As String = "C"
        Dim monthLabel As String = "CURRENT"
        If RB1Month.Checked Then
            monthCode = "1" : monthLabel = "1-MONTH"
        ElseIf RB3Month.Checked Then
            monthCode = "3" : monthLabel = "3-MONTH"
        ElseIf RB6Month.Checked Then
            monthCode = "6" : monthLabel = "6-MONTH"
        ElseIf RB12Month.Checked Then
            monthCode = "12" : monthLabel = "12-MONTH"
        End If

        Dim netDebtCode As String = "-1"
        Dim periodText As String = "CURRENT"
        If labels.Count > 0 Then periodText &= " - " & String.Join(", ", labels)
        periodText &= " - " & monthLabel
        If GBND.Enabled Then
            netDebtCode = If(RBInterim.Checked, "I", "A")
            periodText &= " - " & If(RBInterim.Checked, "INTERIM", "ANNUAL")
        End If

        Dim keys As New Collection
        For Each y As String In years
            keys.Add(txtkey.Text & "/" & y & "#" & monthCode & "#" & netDebtCode)
        Next

        SetParentPeriod(periodText, keys)
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub cmdcancel_Click(sender As Object, e As EventArgs) Handles cmdcancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Writes the period into the MyPeriod of the wizard that opened the dialog: the open Quick
    ''' Report wizard, which hands its job over, or else the open field wizard. The keys are also
    ''' the refresh keys, as the Quick Report wizard reads them.
    ''' </summary>
    Private Sub SetParentPeriod(periodText As String, keys As Collection)
        Dim qrWizard As FormQuickReportWizard = Nothing
        Dim fieldWizard As FormFieldWizard = Nothing
        For Each f As Form In Application.OpenForms
            If Not f.Visible Then Continue For
            If TypeOf f Is FormQuickReportWizard Then qrWizard = DirectCast(f, FormQuickReportWizard)
            If TypeOf f Is FormFieldWizard Then fieldWizard = DirectCast(f, FormFieldWizard)
        Next

        If Not IsNothing(qrWizard) AndAlso (IsNothing(fieldWizard) OrElse qrWizard.myJob Is myJob) Then
            qrWizard.MyPeriod.MultiplesPeriod = periodText
            qrWizard.MyPeriod.MultiplesKeyPeriod = keys
            qrWizard.MyPeriod.MultiplesRefresh = keys
        ElseIf Not IsNothing(fieldWizard) Then
            fieldWizard.MyPeriod.MultiplesPeriod = periodText
            fieldWizard.MyPeriod.MultiplesKeyPeriod = keys
            fieldWizard.MyPeriod.MultiplesRefresh = keys
        End If
    End Sub

End Class
