<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormProgressBarCircle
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
        Me.components = New System.ComponentModel.Container()
        Me.TimerCircle = New System.Windows.Forms.Timer(Me.components)
        Me.LblAction = New System.Windows.Forms.Label()
        Me.LblTime = New System.Windows.Forms.Label()
        Me.LinkCancel = New System.Windows.Forms.LinkLabel()
        Me.SuspendLayout()
        '
        'TimerCircle
        '
        Me.TimerCircle.Interval = 100
        '
        'LblAction
        '
        Me.LblAction.ForeColor = System.Drawing.Color.White
        Me.LblAction.Location = New System.Drawing.Point(4, 70)
        Me.LblAction.Name = "LblAction"
        Me.LblAction.Size = New System.Drawing.Size(172, 16)
        Me.LblAction.TabIndex = 0
        Me.LblAction.Text = "Processing..."
        Me.LblAction.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LblTime
        '
        Me.LblTime.ForeColor = System.Drawing.Color.White
        Me.LblTime.Location = New System.Drawing.Point(4, 88)
        Me.LblTime.Name = "LblTime"
        Me.LblTime.Size = New System.Drawing.Size(172, 16)
        Me.LblTime.TabIndex = 1
        Me.LblTime.Text = "0 s"
        Me.LblTime.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LinkCancel
        '
        Me.LinkCancel.LinkColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.LinkCancel.Location = New System.Drawing.Point(4, 108)
        Me.LinkCancel.Name = "LinkCancel"
        Me.LinkCancel.Size = New System.Drawing.Size(172, 16)
        Me.LinkCancel.TabIndex = 2
        Me.LinkCancel.TabStop = True
        Me.LinkCancel.Text = "Cancel pending requests"
        Me.LinkCancel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'FormProgressBarCircle
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(2, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(180, 130)
        Me.ControlBox = False
        Me.Controls.Add(Me.LinkCancel)
        Me.Controls.Add(Me.LblTime)
        Me.Controls.Add(Me.LblAction)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormProgressBarCircle"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Lantetix Excel Add-in"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TimerCircle As System.Windows.Forms.Timer
    Friend WithEvents LblAction As System.Windows.Forms.Label
    Friend WithEvents LblTime As System.Windows.Forms.Label
    Friend WithEvents LinkCancel As System.Windows.Forms.LinkLabel
End Class
