<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormEstimates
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormEstimates))
        Me.cmdok = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.CHKFY01 = New System.Windows.Forms.CheckBox()
        Me.CHKFY3 = New System.Windows.Forms.CheckBox()
        Me.CHKFY2 = New System.Windows.Forms.CheckBox()
        Me.CHKFY1 = New System.Windows.Forms.CheckBox()
        Me.CHKFY0 = New System.Windows.Forms.CheckBox()
        Me.cmdcancel = New System.Windows.Forms.Button()
        Me.txtkey = New System.Windows.Forms.TextBox()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdok
        '
        Me.cmdok.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdok.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdok.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdok.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdok.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdok.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdok.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdok.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdok.Location = New System.Drawing.Point(171, 154)
        Me.cmdok.Name = "cmdok"
        Me.cmdok.Size = New System.Drawing.Size(88, 35)
        Me.cmdok.TabIndex = 1
        Me.cmdok.Text = "&Ok"
        Me.cmdok.UseVisualStyleBackColor = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CHKFY01)
        Me.GroupBox1.Controls.Add(Me.CHKFY3)
        Me.GroupBox1.Controls.Add(Me.CHKFY2)
        Me.GroupBox1.Controls.Add(Me.CHKFY1)
        Me.GroupBox1.Controls.Add(Me.CHKFY0)
        Me.GroupBox1.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.ForeColor = System.Drawing.Color.White
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(247, 136)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Estimates Period"
        '
        'CHKFY01
        '
        Me.CHKFY01.AutoSize = True
        Me.CHKFY01.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHKFY01.Location = New System.Drawing.Point(18, 21)
        Me.CHKFY01.Name = "CHKFY01"
        Me.CHKFY01.Size = New System.Drawing.Size(173, 18)
        Me.CHKFY01.TabIndex = 4
        Me.CHKFY01.Text = "FY&-1 - Current Fiscal Year - 1"
        Me.CHKFY01.UseVisualStyleBackColor = True
        '
        'CHKFY3
        '
        Me.CHKFY3.AutoSize = True
        Me.CHKFY3.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHKFY3.Location = New System.Drawing.Point(18, 111)
        Me.CHKFY3.Name = "CHKFY3"
        Me.CHKFY3.Size = New System.Drawing.Size(172, 18)
        Me.CHKFY3.TabIndex = 3
        Me.CHKFY3.Text = "FY&3 - Current Fiscal Year + 3"
        Me.CHKFY3.UseVisualStyleBackColor = True
        '
        'CHKFY2
        '
        Me.CHKFY2.AutoSize = True
        Me.CHKFY2.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHKFY2.Location = New System.Drawing.Point(18, 90)
        Me.CHKFY2.Name = "CHKFY2"
        Me.CHKFY2.Size = New System.Drawing.Size(172, 18)
        Me.CHKFY2.TabIndex = 2
        Me.CHKFY2.Text = "FY&2 - Current Fiscal Year + 2"
        Me.CHKFY2.UseVisualStyleBackColor = True
        '
        'CHKFY1
        '
        Me.CHKFY1.AutoSize = True
        Me.CHKFY1.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHKFY1.Location = New System.Drawing.Point(18, 67)
        Me.CHKFY1.Name = "CHKFY1"
        Me.CHKFY1.Size = New System.Drawing.Size(172, 18)
        Me.CHKFY1.TabIndex = 1
        Me.CHKFY1.Text = "FY&1 - Current Fiscal Year + 1"
        Me.CHKFY1.UseVisualStyleBackColor = True
        '
        'CHKFY0
        '
        Me.CHKFY0.AutoSize = True
        Me.CHKFY0.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHKFY0.Location = New System.Drawing.Point(18, 44)
        Me.CHKFY0.Name = "CHKFY0"
        Me.CHKFY0.Size = New System.Drawing.Size(154, 18)
        Me.CHKFY0.TabIndex = 0
        Me.CHKFY0.Text = "FY&0 - Current Fiscal Year"
        Me.CHKFY0.UseVisualStyleBackColor = True
        '
        'cmdcancel
        '
        Me.cmdcancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdcancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdcancel.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdcancel.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdcancel.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdcancel.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdcancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdcancel.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdcancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdcancel.Location = New System.Drawing.Point(77, 154)
        Me.cmdcancel.Name = "cmdcancel"
        Me.cmdcancel.Size = New System.Drawing.Size(88, 35)
        Me.cmdcancel.TabIndex = 2
        Me.cmdcancel.Text = "&Cancel"
        Me.cmdcancel.UseVisualStyleBackColor = False
        '
        'txtkey
        '
        Me.txtkey.Location = New System.Drawing.Point(161, 132)
        Me.txtkey.Name = "txtkey"
        Me.txtkey.Size = New System.Drawing.Size(83, 21)
        Me.txtkey.TabIndex = 8
        Me.txtkey.Visible = False
        '
        'FormEstimates
        '
        Me.AcceptButton = Me.cmdok
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(2, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.CancelButton = Me.cmdcancel
        Me.ClientSize = New System.Drawing.Size(271, 198)
        Me.Controls.Add(Me.cmdcancel)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdok)
        Me.Controls.Add(Me.txtkey)
        Me.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormEstimates"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Estimates"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cmdok As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CHKFY2 As System.Windows.Forms.CheckBox
    Friend WithEvents CHKFY1 As System.Windows.Forms.CheckBox
    Friend WithEvents CHKFY0 As System.Windows.Forms.CheckBox
    Friend WithEvents CHKFY3 As System.Windows.Forms.CheckBox
    Friend WithEvents cmdcancel As System.Windows.Forms.Button
    Friend WithEvents txtkey As System.Windows.Forms.TextBox
    Friend WithEvents CHKFY01 As System.Windows.Forms.CheckBox
End Class
