<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormDefaultPG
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
        Me.LblSearch = New System.Windows.Forms.Label()
        Me.TxtCompany = New System.Windows.Forms.TextBox()
        Me.cmdSearch = New System.Windows.Forms.Button()
        Me.LblCompany = New System.Windows.Forms.Label()
        Me.GroupPeers = New System.Windows.Forms.GroupBox()
        Me.RadioIntl = New System.Windows.Forms.RadioButton()
        Me.RadioReg = New System.Windows.Forms.RadioButton()
        Me.RadioDom = New System.Windows.Forms.RadioButton()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.GroupPeers.SuspendLayout()
        Me.SuspendLayout()
        '
        'LblSearch
        '
        Me.LblSearch.ForeColor = System.Drawing.Color.White
        Me.LblSearch.Location = New System.Drawing.Point(12, 15)
        Me.LblSearch.Name = "LblSearch"
        Me.LblSearch.Size = New System.Drawing.Size(60, 16)
        Me.LblSearch.TabIndex = 0
        Me.LblSearch.Text = "Company"
        '
        'TxtCompany
        '
        Me.TxtCompany.Location = New System.Drawing.Point(76, 12)
        Me.TxtCompany.Name = "TxtCompany"
        Me.TxtCompany.Size = New System.Drawing.Size(230, 22)
        Me.TxtCompany.TabIndex = 1
        '
        'cmdSearch
        '
        Me.cmdSearch.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdSearch.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdSearch.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdSearch.Location = New System.Drawing.Point(312, 10)
        Me.cmdSearch.Name = "cmdSearch"
        Me.cmdSearch.Size = New System.Drawing.Size(70, 26)
        Me.cmdSearch.TabIndex = 2
        Me.cmdSearch.Text = "&Search"
        Me.cmdSearch.UseVisualStyleBackColor = False
        '
        'LblCompany
        '
        Me.LblCompany.ForeColor = System.Drawing.Color.White
        Me.LblCompany.Location = New System.Drawing.Point(12, 44)
        Me.LblCompany.Name = "LblCompany"
        Me.LblCompany.Size = New System.Drawing.Size(370, 18)
        Me.LblCompany.TabIndex = 3
        Me.LblCompany.Text = "No company selected"
        '
        'GroupPeers
        '
        Me.GroupPeers.Controls.Add(Me.RadioDom)
        Me.GroupPeers.Controls.Add(Me.RadioReg)
        Me.GroupPeers.Controls.Add(Me.RadioIntl)
        Me.GroupPeers.ForeColor = System.Drawing.Color.White
        Me.GroupPeers.Location = New System.Drawing.Point(12, 68)
        Me.GroupPeers.Name = "GroupPeers"
        Me.GroupPeers.Size = New System.Drawing.Size(370, 50)
        Me.GroupPeers.TabIndex = 4
        Me.GroupPeers.TabStop = False
        Me.GroupPeers.Text = "Peers"
        '
        'RadioIntl
        '
        Me.RadioIntl.AutoSize = True
        Me.RadioIntl.Checked = True
        Me.RadioIntl.Location = New System.Drawing.Point(12, 20)
        Me.RadioIntl.Name = "RadioIntl"
        Me.RadioIntl.Size = New System.Drawing.Size(95, 18)
        Me.RadioIntl.TabIndex = 0
        Me.RadioIntl.TabStop = True
        Me.RadioIntl.Text = "International"
        Me.RadioIntl.UseVisualStyleBackColor = True
        '
        'RadioReg
        '
        Me.RadioReg.AutoSize = True
        Me.RadioReg.Location = New System.Drawing.Point(132, 20)
        Me.RadioReg.Name = "RadioReg"
        Me.RadioReg.Size = New System.Drawing.Size(72, 18)
        Me.RadioReg.TabIndex = 1
        Me.RadioReg.Text = "Regional"
        Me.RadioReg.UseVisualStyleBackColor = True
        '
        'RadioDom
        '
        Me.RadioDom.AutoSize = True
        Me.RadioDom.Location = New System.Drawing.Point(240, 20)
        Me.RadioDom.Name = "RadioDom"
        Me.RadioDom.Size = New System.Drawing.Size(76, 18)
        Me.RadioDom.TabIndex = 2
        Me.RadioDom.Text = "Domestic"
        Me.RadioDom.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdCancel.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCancel.Location = New System.Drawing.Point(216, 128)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(80, 27)
        Me.cmdCancel.TabIndex = 6
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdOK.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdOK.Location = New System.Drawing.Point(302, 128)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(80, 27)
        Me.cmdOK.TabIndex = 5
        Me.cmdOK.Text = "&Download"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'FormDefaultPG
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(2, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(394, 166)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.GroupPeers)
        Me.Controls.Add(Me.LblCompany)
        Me.Controls.Add(Me.cmdSearch)
        Me.Controls.Add(Me.TxtCompany)
        Me.Controls.Add(Me.LblSearch)
        Me.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormDefaultPG"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Default Peer Group"
        Me.GroupPeers.ResumeLayout(False)
        Me.GroupPeers.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LblSearch As System.Windows.Forms.Label
    Friend WithEvents TxtCompany As System.Windows.Forms.TextBox
    Friend WithEvents cmdSearch As System.Windows.Forms.Button
    Friend WithEvents LblCompany As System.Windows.Forms.Label
    Friend WithEvents GroupPeers As System.Windows.Forms.GroupBox
    Friend WithEvents RadioIntl As System.Windows.Forms.RadioButton
    Friend WithEvents RadioReg As System.Windows.Forms.RadioButton
    Friend WithEvents RadioDom As System.Windows.Forms.RadioButton
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
End Class
