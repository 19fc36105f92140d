<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormCalcMode
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormCalcMode))
        Me.CMDOk = New System.Windows.Forms.Button()
        Me.CmdCancel = New System.Windows.Forms.Button()
        Me.CHKRemChoice = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'CMDOk
        '
        Me.CMDOk.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CMDOk.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CMDOk.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CMDOk.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CMDOk.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CMDOk.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMDOk.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMDOk.Location = New System.Drawing.Point(392, 95)
        Me.CMDOk.Name = "CMDOk"
        Me.CMDOk.Size = New System.Drawing.Size(88, 35)
        Me.CMDOk.TabIndex = 0
        Me.CMDOk.Text = "Yes"
        Me.CMDOk.UseVisualStyleBackColor = False
        '
        'CmdCancel
        '
        Me.CmdCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdCancel.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CmdCancel.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CmdCancel.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CmdCancel.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdCancel.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdCancel.Location = New System.Drawing.Point(298, 95)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.Size = New System.Drawing.Size(88, 35)
        Me.CmdCancel.TabIndex = 1
        Me.CmdCancel.Text = "No"
        Me.CmdCancel.UseVisualStyleBackColor = False
        '
        'CHKRemChoice
        '
        Me.CHKRemChoice.AutoSize = True
        Me.CHKRemChoice.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHKRemChoice.ForeColor = System.Drawing.Color.White
        Me.CHKRemChoice.Location = New System.Drawing.Point(15, 104)
        Me.CHKRemChoice.Name = "CHKRemChoice"
        Me.CHKRemChoice.Size = New System.Drawing.Size(141, 18)
        Me.CHKRemChoice.TabIndex = 2
        Me.CHKRemChoice.Text = "Remember my choice"
        Me.CHKRemChoice.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(12, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(468, 74)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Excel is set on Calculation Mode: Manual. When using the Lantetix Analytics Add-in" &
    ", it is recommended to set Excel on Calculation Mode: Automatic." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Would" &
    " you like to change your calculation mode?"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FormCalcMode
        '
        Me.AcceptButton = Me.CMDOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(2, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.CancelButton = Me.CmdCancel
        Me.ClientSize = New System.Drawing.Size(492, 142)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CHKRemChoice)
        Me.Controls.Add(Me.CmdCancel)
        Me.Controls.Add(Me.CMDOk)
        Me.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormCalcMode"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Calculation Mode"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CMDOk As Button
    Friend WithEvents CmdCancel As Button
    Friend WithEvents CHKRemChoice As CheckBox
    Friend WithEvents Label1 As Label
End Class
