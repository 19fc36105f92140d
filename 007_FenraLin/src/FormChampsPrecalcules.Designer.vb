<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormChampsPrecalcules
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblFieldSelected = New System.Windows.Forms.Label()
        Me.txtkey = New System.Windows.Forms.TextBox()
        Me.GBPeriod = New System.Windows.Forms.GroupBox()
        Me.CHKFY0 = New System.Windows.Forms.CheckBox()
        Me.CHKFY1 = New System.Windows.Forms.CheckBox()
        Me.CHKFY2 = New System.Windows.Forms.CheckBox()
        Me.CHKNTM = New System.Windows.Forms.CheckBox()
        Me.GBMonth = New System.Windows.Forms.GroupBox()
        Me.RBCurrent = New System.Windows.Forms.RadioButton()
        Me.RB1Month = New System.Windows.Forms.RadioButton()
        Me.RB3Month = New System.Windows.Forms.RadioButton()
        Me.RB6Month = New System.Windows.Forms.RadioButton()
        Me.RB12Month = New System.Windows.Forms.RadioButton()
        Me.GBND = New System.Windows.Forms.GroupBox()
        Me.RBAnnual = New System.Windows.Forms.RadioButton()
        Me.RBInterim = New System.Windows.Forms.RadioButton()
        Me.cmdok = New System.Windows.Forms.Button()
        Me.cmdcancel = New System.Windows.Forms.Button()
        Me.GBPeriod.SuspendLayout()
        Me.GBMonth.SuspendLayout()
        Me.GBND.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblFieldSelected
        '
        Me.lblFieldSelected.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFieldSelected.ForeColor = System.Drawing.Color.White
        Me.lblFieldSelected.Location = New System.Drawing.Point(12, 9)
        Me.lblFieldSelected.Name = "lblFieldSelected"
        Me.lblFieldSelected.Size = New System.Drawing.Size(360, 20)
        Me.lblFieldSelected.TabIndex = 0
        Me.lblFieldSelected.Text = "Field Selected : "
        '
        'txtkey
        '
        Me.txtkey.Location = New System.Drawing.Point(280, 9)
        Me.txtkey.Name = "txtkey"
        Me.txtkey.Size = New System.Drawing.Size(83, 21)
        Me.txtkey.TabIndex = 1
        Me.txtkey.Visible = False
        '
        'GBPeriod
        '
        Me.GBPeriod.Controls.Add(Me.CHKFY0)
        Me.GBPeriod.Controls.Add(Me.CHKFY1)
        Me.GBPeriod.Controls.Add(Me.CHKFY2)
        Me.GBPeriod.Controls.Add(Me.CHKNTM)
        Me.GBPeriod.ForeColor = System.Drawing.Color.White
        Me.GBPeriod.Location = New System.Drawing.Point(12, 35)
        Me.GBPeriod.Name = "GBPeriod"
        Me.GBPeriod.Size = New System.Drawing.Size(360, 70)
        Me.GBPeriod.TabIndex = 2
        Me.GBPeriod.TabStop = False
        Me.GBPeriod.Text = "Forecast Period"
        '
        'CHKFY0
        '
        Me.CHKFY0.AutoSize = True
        Me.CHKFY0.Location = New System.Drawing.Point(12, 20)
        Me.CHKFY0.Name = "CHKFY0"
        Me.CHKFY0.TabIndex = 0
        Me.CHKFY0.Text = "FY0"
        '
        'CHKFY1
        '
        Me.CHKFY1.AutoSize = True
        Me.CHKFY1.Checked = True
        Me.CHKFY1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHKFY1.Location = New System.Drawing.Point(90, 20)
        Me.CHKFY1.Name = "CHKFY1"
        Me.CHKFY1.TabIndex = 1
        Me.CHKFY1.Text = "FY1"
        '
        'CHKFY2
        '
        Me.CHKFY2.AutoSize = True
        Me.CHKFY2.Location = New System.Drawing.Point(168, 20)
        Me.CHKFY2.Name = "CHKFY2"
        Me.CHKFY2.TabIndex = 2
        Me.CHKFY2.Text = "FY2"
        '
        'CHKNTM
        '
        Me.CHKNTM.AutoSize = True
        Me.CHKNTM.Location = New System.Drawing.Point(12, 44)
        Me.CHKNTM.Name = "CHKNTM"
        Me.CHKNTM.TabIndex = 3
        Me.CHKNTM.Text = "NTM - Next Twelve Months"
        '
        'GBMonth
        '
        Me.GBMonth.Controls.Add(Me.RBCurrent)
        Me.GBMonth.Controls.Add(Me.RB1Month)
        Me.GBMonth.Controls.Add(Me.RB3Month)
        Me.GBMonth.Controls.Add(Me.RB6Month)
        Me.GBMonth.Controls.Add(Me.RB12Month)
        Me.GBMonth.ForeColor = System.Drawing.Color.White
        Me.GBMonth.Location = New System.Drawing.Point(12, 111)
        Me.GBMonth.Name = "GBMonth"
        Me.GBMonth.Size = New System.Drawing.Size(360, 70)
        Me.GBMonth.TabIndex = 3
        Me.GBMonth.TabStop = False
        Me.GBMonth.Text = "Market Data"
        '
        'RBCurrent
        '
        Me.RBCurrent.AutoSize = True
        Me.RBCurrent.Checked = True
        Me.RBCurrent.Location = New System.Drawing.Point(12, 20)
        Me.RBCurrent.Name = "RBCurrent"
        Me.RBCurrent.TabIndex = 0
        Me.RBCurrent.TabStop = True
        Me.RBCurrent.Text = "Current"
        '
        'RB1Month
        '
        Me.RB1Month.AutoSize = True
        Me.RB1Month.Location = New System.Drawing.Point(90, 20)
        Me.RB1Month.Name = "RB1Month"
        Me.RB1Month.TabIndex = 1
        Me.RB1Month.Text = "1 Month"
        '
        'RB3Month
        '
        Me.RB3Month.AutoSize = True
        Me.RB3Month.Location = New System.Drawing.Point(168, 20)
        Me.RB3Month.Name = "RB3Month"
        Me.RB3Month.TabIndex = 2
        Me.RB3Month.Text = "3 Months"
        '
        'RB6Month
        '
        Me.RB6Month.AutoSize = True
        Me.RB6Month.Location = New System.Drawing.Point(12, 44)
        Me.RB6Month.Name = "RB6Month"
        Me.RB6Month.TabIndex = 3
        Me.RB6Month.Text = "6 Months"
        '
        'RB12Month
        '
        Me.RB12Month.AutoSize = True
        Me.RB12Month.Location = New System.Drawing.Point(90, 44)
        Me.RB12Month.Name = "RB12Month"
        Me.RB12Month.TabIndex = 4
        Me.RB12Month.Text = "12 Months"
        '
        'GBND
        '
        Me.GBND.Controls.Add(Me.RBAnnual)
        Me.GBND.Controls.Add(Me.RBInterim)
        Me.GBND.ForeColor = System.Drawing.Color.White
        Me.GBND.Location = New System.Drawing.Point(12, 187)
        Me.GBND.Name = "GBND"
        Me.GBND.Size = New System.Drawing.Size(360, 48)
        Me.GBND.TabIndex = 4
        Me.GBND.TabStop = False
        Me.GBND.Text = "Net Debt"
        '
        'RBAnnual
        '
        Me.RBAnnual.AutoSize = True
        Me.RBAnnual.Checked = True
        Me.RBAnnual.Location = New System.Drawing.Point(12, 20)
        Me.RBAnnual.Name = "RBAnnual"
        Me.RBAnnual.TabIndex = 0
        Me.RBAnnual.TabStop = True
        Me.RBAnnual.Text = "Last Annual"
        '
        'RBInterim
        '
        Me.RBInterim.AutoSize = True
        Me.RBInterim.Location = New System.Drawing.Point(168, 20)
        Me.RBInterim.Name = "RBInterim"
        Me.RBInterim.TabIndex = 1
        Me.RBInterim.Text = "Last Interim"
        '
        'cmdok
        '
        Me.cmdok.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdok.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdok.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdok.ForeColor = System.Drawing.Color.Black
        Me.cmdok.Location = New System.Drawing.Point(302, 245)
        Me.cmdok.Name = "cmdok"
        Me.cmdok.Size = New System.Drawing.Size(70, 29)
        Me.cmdok.TabIndex = 5
        Me.cmdok.Text = "&OK"
        Me.cmdok.UseVisualStyleBackColor = False
        '
        'cmdcancel
        '
        Me.cmdcancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdcancel.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdcancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdcancel.ForeColor = System.Drawing.Color.Black
        Me.cmdcancel.Location = New System.Drawing.Point(226, 245)
        Me.cmdcancel.Name = "cmdcancel"
        Me.cmdcancel.Size = New System.Drawing.Size(70, 29)
        Me.cmdcancel.TabIndex = 6
        Me.cmdcancel.Text = "&Cancel"
        Me.cmdcancel.UseVisualStyleBackColor = False
        '
        'FormChampsPrecalcules
        '
        Me.AcceptButton = Me.cmdok
        Me.CancelButton = Me.cmdcancel
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(2, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(384, 286)
        Me.Controls.Add(Me.lblFieldSelected)
        Me.Controls.Add(Me.txtkey)
        Me.Controls.Add(Me.GBPeriod)
        Me.Controls.Add(Me.GBMonth)
        Me.Controls.Add(Me.GBND)
        Me.Controls.Add(Me.cmdok)
        Me.Controls.Add(Me.cmdcancel)
        Me.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.White
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormChampsPrecalcules"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Precalculated Field Period"
        Me.GBPeriod.ResumeLayout(False)
        Me.GBPeriod.PerformLayout()
        Me.GBMonth.ResumeLayout(False)
        Me.GBMonth.PerformLayout()
        Me.GBND.ResumeLayout(False)
        Me.GBND.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblFieldSelected As System.Windows.Forms.Label
    Friend WithEvents txtkey As System.Windows.Forms.TextBox
    Friend WithEvents GBPeriod As System.Windows.Forms.GroupBox
    Friend WithEvents CHKFY0 As System.Windows.Forms.CheckBox
    Friend WithEvents CHKFY1 As System.Windows.Forms.CheckBox
    Friend WithEvents CHKFY2 As System.Windows.Forms.CheckBox
    Friend WithEvents CHKNTM As System.Windows.Forms.CheckBox
    Friend WithEvents GBMonth As System.Windows.Forms.GroupBox
    Friend WithEvents RBCurrent As System.Windows.Forms.RadioButton
    Friend WithEvents RB1Month As System.Windows.Forms.RadioButton
    Friend WithEvents RB3Month As System.Windows.Forms.RadioButton
    Friend WithEvents RB6Month As System.Windows.Forms.RadioButton
    Friend WithEvents RB12Month As System.Windows.Forms.RadioButton
    Friend WithEvents GBND As System.Windows.Forms.GroupBox
    Friend WithEvents RBAnnual As System.Windows.Forms.RadioButton
    Friend WithEvents RBInterim As System.Windows.Forms.RadioButton
    Friend WithEvents cmdok As System.Windows.Forms.Button
    Friend WithEvents cmdcancel As System.Windows.Forms.Button
End Class
