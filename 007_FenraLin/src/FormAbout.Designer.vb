<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormAbout
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormAbout))
        Me.LabelVersionAddin = New System.Windows.Forms.Label()
        Me.LabelProductName = New System.Windows.Forms.Label()
        Me.LabelCopyright = New System.Windows.Forms.Label()
        Me.LabelDate = New System.Windows.Forms.Label()
        Me.LabelPath = New System.Windows.Forms.Label()
        Me.CmdOK = New System.Windows.Forms.Button()
        Me.LabelVersionEngine = New System.Windows.Forms.Label()
        Me.lblLicense = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.CmdUpdate = New System.Windows.Forms.Button()
        Me.LabelVersionProtocol = New System.Windows.Forms.Label()
        Me.lblVersionCommon = New System.Windows.Forms.Label()
        Me.LabelVersionPackage = New System.Windows.Forms.Label()
        Me.cmdForceUpdate = New System.Windows.Forms.Button()
        Me.lblBeta = New System.Windows.Forms.Label()
        Me.lblContextMode = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'LabelVersionAddin
        '
        Me.LabelVersionAddin.AutoSize = True
        Me.LabelVersionAddin.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelVersionAddin.ForeColor = System.Drawing.Color.White
        Me.LabelVersionAddin.Location = New System.Drawing.Point(26, 71)
        Me.LabelVersionAddin.Name = "LabelVersionAddin"
        Me.LabelVersionAddin.Size = New System.Drawing.Size(48, 14)
        Me.LabelVersionAddin.TabIndex = 1
        Me.LabelVersionAddin.Text = "Version"
        '
        'LabelProductName
        '
        Me.LabelProductName.AutoSize = True
        Me.LabelProductName.Font = New System.Drawing.Font("Calibri", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelProductName.ForeColor = System.Drawing.Color.White
        Me.LabelProductName.Location = New System.Drawing.Point(24, 9)
        Me.LabelProductName.Name = "LabelProductName"
        Me.LabelProductName.Size = New System.Drawing.Size(48, 23)
        Me.LabelProductName.TabIndex = 2
        Me.LabelProductName.Text = "Nom"
        '
        'LabelCopyright
        '
        Me.LabelCopyright.AutoSize = True
        Me.LabelCopyright.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelCopyright.ForeColor = System.Drawing.Color.White
        Me.LabelCopyright.Location = New System.Drawing.Point(26, 221)
        Me.LabelCopyright.Name = "LabelCopyright"
        Me.LabelCopyright.Size = New System.Drawing.Size(57, 14)
        Me.LabelCopyright.TabIndex = 3
        Me.LabelCopyright.Text = "Copyright"
        '
        'LabelDate
        '
        Me.LabelDate.AutoSize = True
        Me.LabelDate.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelDate.ForeColor = System.Drawing.Color.White
        Me.LabelDate.Location = New System.Drawing.Point(26, 134)
        Me.LabelDate.Name = "LabelDate"
        Me.LabelDate.Size = New System.Drawing.Size(33, 14)
        Me.LabelDate.TabIndex = 4
        Me.LabelDate.Text = "Date"
        '
        'LabelPath
        '
        Me.LabelPath.AutoSize = True
        Me.LabelPath.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelPath.ForeColor = System.Drawing.Color.White
        Me.LabelPath.Location = New System.Drawing.Point(26, 173)
        Me.LabelPath.Name = "LabelPath"
        Me.LabelPath.Size = New System.Drawing.Size(104, 14)
        Me.LabelPath.TabIndex = 5
        Me.LabelPath.Text = "Installation Path: "
        '
        'CmdOK
        '
        Me.CmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CmdOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CmdOK.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CmdOK.FlatAppearance.BorderSize = 0
        Me.CmdOK.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CmdOK.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CmdOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdOK.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdOK.ForeColor = System.Drawing.Color.Black
        Me.CmdOK.Location = New System.Drawing.Point(337, 246)
        Me.CmdOK.Name = "CmdOK"
        Me.CmdOK.Size = New System.Drawing.Size(88, 35)
        Me.CmdOK.TabIndex = 6
        Me.CmdOK.Text = "Close"
        Me.CmdOK.UseVisualStyleBackColor = False
        '
        'LabelVersionEngine
        '
        Me.LabelVersionEngine.AutoSize = True
        Me.LabelVersionEngine.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelVersionEngine.ForeColor = System.Drawing.Color.White
        Me.LabelVersionEngine.Location = New System.Drawing.Point(26, 86)
        Me.LabelVersionEngine.Name = "LabelVersionEngine"
        Me.LabelVersionEngine.Size = New System.Drawing.Size(48, 14)
        Me.LabelVersionEngine.TabIndex = 7
        Me.LabelVersionEngine.Text = "Version"
        '
        'lblLicense
        '
        Me.lblLicense.AutoSize = True
        Me.lblLicense.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLicense.ForeColor = System.Drawing.Color.White
        Me.lblLicense.Location = New System.Drawing.Point(26, 154)
        Me.lblLicense.Name = "lblLicense"
        Me.lblLicense.Size = New System.Drawing.Size(74, 14)
        Me.lblLicense.TabIndex = 8
        Me.lblLicense.Text = "License type"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.ActiveLinkColor = System.Drawing.Color.White
        Me.LinkLabel1.DisabledLinkColor = System.Drawing.Color.White
        Me.LinkLabel1.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkLabel1.LinkColor = System.Drawing.Color.White
        Me.LinkLabel1.Location = New System.Drawing.Point(131, 173)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(294, 44)
        Me.LinkLabel1.TabIndex = 9
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "LinkLabel1"
        Me.LinkLabel1.VisitedLinkColor = System.Drawing.Color.White
        '
        'CmdUpdate
        '
        Me.CmdUpdate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CmdUpdate.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CmdUpdate.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CmdUpdate.FlatAppearance.BorderSize = 0
        Me.CmdUpdate.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CmdUpdate.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CmdUpdate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdUpdate.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdUpdate.ForeColor = System.Drawing.Color.Black
        Me.CmdUpdate.Location = New System.Drawing.Point(203, 246)
        Me.CmdUpdate.Name = "CmdUpdate"
        Me.CmdUpdate.Size = New System.Drawing.Size(119, 35)
        Me.CmdUpdate.TabIndex = 10
        Me.CmdUpdate.Text = "Check for Updates"
        Me.CmdUpdate.UseVisualStyleBackColor = False
        '
        'LabelVersionProtocol
        '
        Me.LabelVersionProtocol.AutoSize = True
        Me.LabelVersionProtocol.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelVersionProtocol.ForeColor = System.Drawing.Color.White
        Me.LabelVersionProtocol.Location = New System.Drawing.Point(26, 101)
        Me.LabelVersionProtocol.Name = "LabelVersionProtocol"
        Me.LabelVersionProtocol.Size = New System.Drawing.Size(48, 14)
        Me.LabelVersionProtocol.TabIndex = 11
        Me.LabelVersionProtocol.Text = "Version"
        '
        'lblVersionCommon
        '
        Me.lblVersionCommon.AutoSize = True
        Me.lblVersionCommon.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersionCommon.ForeColor = System.Drawing.Color.White
        Me.lblVersionCommon.Location = New System.Drawing.Point(26, 116)
        Me.lblVersionCommon.Name = "lblVersionCommon"
        Me.lblVersionCommon.Size = New System.Drawing.Size(48, 14)
        Me.lblVersionCommon.TabIndex = 12
        Me.lblVersionCommon.Text = "Version"
        '
        'LabelVersionPackage
        '
        Me.LabelVersionPackage.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelVersionPackage.ForeColor = System.Drawing.Color.Red
        Me.LabelVersionPackage.Location = New System.Drawing.Point(26, 36)
        Me.LabelVersionPackage.Name = "LabelVersionPackage"
        Me.LabelVersionPackage.Size = New System.Drawing.Size(337, 35)
        Me.LabelVersionPackage.TabIndex = 13
        Me.LabelVersionPackage.Text = "Version"
        '
        'cmdForceUpdate
        '
        Me.cmdForceUpdate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdForceUpdate.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdForceUpdate.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdForceUpdate.FlatAppearance.BorderSize = 0
        Me.cmdForceUpdate.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdForceUpdate.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdForceUpdate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdForceUpdate.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdForceUpdate.ForeColor = System.Drawing.Color.Black
        Me.cmdForceUpdate.Location = New System.Drawing.Point(369, 22)
        Me.cmdForceUpdate.Name = "cmdForceUpdate"
        Me.cmdForceUpdate.Size = New System.Drawing.Size(56, 49)
        Me.cmdForceUpdate.TabIndex = 14
        Me.cmdForceUpdate.Text = "Force update"
        Me.cmdForceUpdate.UseVisualStyleBackColor = False
        Me.cmdForceUpdate.Visible = False
        '
        'lblBeta
        '
        Me.lblBeta.AutoSize = True
        Me.lblBeta.Font = New System.Drawing.Font("Calibri", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBeta.ForeColor = System.Drawing.Color.White
        Me.lblBeta.Location = New System.Drawing.Point(304, 9)
        Me.lblBeta.Name = "lblBeta"
        Me.lblBeta.Size = New System.Drawing.Size(59, 23)
        Me.lblBeta.TabIndex = 15
        Me.lblBeta.Text = "(Beta)"
        Me.lblBeta.Visible = False
        '
        'lblContextMode
        '
        Me.lblContextMode.AutoSize = True
        Me.lblContextMode.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblContextMode.ForeColor = System.Drawing.Color.White
        Me.lblContextMode.Location = New System.Drawing.Point(26, 267)
        Me.lblContextMode.Name = "lblContextMode"
        Me.lblContextMode.Size = New System.Drawing.Size(48, 14)
        Me.lblContextMode.TabIndex = 16
        Me.lblContextMode.Text = "Version"
        '
        'FormAbout
        '
        Me.AcceptButton = Me.CmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(2, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(437, 291)
        Me.Controls.Add(Me.lblContextMode)
        Me.Controls.Add(Me.lblBeta)
        Me.Controls.Add(Me.cmdForceUpdate)
        Me.Controls.Add(Me.LabelVersionPackage)
        Me.Controls.Add(Me.lblVersionCommon)
        Me.Controls.Add(Me.LabelVersionProtocol)
        Me.Controls.Add(Me.CmdUpdate)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.lblLicense)
        Me.Controls.Add(Me.LabelVersionEngine)
        Me.Controls.Add(Me.CmdOK)
        Me.Controls.Add(Me.LabelPath)
        Me.Controls.Add(Me.LabelDate)
        Me.Controls.Add(Me.LabelCopyright)
        Me.Controls.Add(Me.LabelProductName)
        Me.Controls.Add(Me.LabelVersionAddin)
        Me.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormAbout"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "About..."
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelVersionAddin As System.Windows.Forms.Label
    Friend WithEvents LabelProductName As System.Windows.Forms.Label
    Friend WithEvents LabelCopyright As System.Windows.Forms.Label
    Friend WithEvents LabelDate As System.Windows.Forms.Label
    Friend WithEvents LabelPath As System.Windows.Forms.Label
    Friend WithEvents CmdOK As System.Windows.Forms.Button
    Friend WithEvents LabelVersionEngine As System.Windows.Forms.Label
    Friend WithEvents lblLicense As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents CmdUpdate As System.Windows.Forms.Button
    Friend WithEvents LabelVersionProtocol As System.Windows.Forms.Label
    Friend WithEvents lblVersionCommon As System.Windows.Forms.Label
    Friend WithEvents LabelVersionPackage As System.Windows.Forms.Label
    Friend WithEvents cmdForceUpdate As System.Windows.Forms.Button
    Friend WithEvents lblBeta As System.Windows.Forms.Label
    Friend WithEvents lblContextMode As Label
End Class
