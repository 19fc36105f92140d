<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormEditQr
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
        Me.lblCurrency = New System.Windows.Forms.Label()
        Me.cmbCurrency = New System.Windows.Forms.ComboBox()
        Me.lblDataUnit = New System.Windows.Forms.Label()
        Me.cmbDataUnit = New System.Windows.Forms.ComboBox()
        Me.lblNAValue = New System.Windows.Forms.Label()
        Me.txtNAValue = New System.Windows.Forms.TextBox()
        Me.lblHeaderContent = New System.Windows.Forms.Label()
        Me.cmbHeaderContent = New System.Windows.Forms.ComboBox()
        Me.lblLastY = New System.Windows.Forms.Label()
        Me.cmbLastY = New System.Windows.Forms.ComboBox()
        Me.lblMergeEfcode = New System.Windows.Forms.Label()
        Me.CMBMergeEfcode = New System.Windows.Forms.ComboBox()
        Me.lblTsComment = New System.Windows.Forms.Label()
        Me.cmbTsComment = New System.Windows.Forms.ComboBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblCurrency
        '
        Me.lblCurrency.AutoSize = True
        Me.lblCurrency.Location = New System.Drawing.Point(12, 18)
        Me.lblCurrency.Name = "lblCurrency"
        Me.lblCurrency.TabIndex = 0
        Me.lblCurrency.Text = "Currency"
        '
        'cmbCurrency
        '
        Me.cmbCurrency.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCurrency.Location = New System.Drawing.Point(120, 15)
        Me.cmbCurrency.Name = "cmbCurrency"
        Me.cmbCurrency.Size = New System.Drawing.Size(300, 21)
        Me.cmbCurrency.TabIndex = 1
        '
        'lblDataUnit
        '
        Me.lblDataUnit.AutoSize = True
        Me.lblDataUnit.Location = New System.Drawing.Point(12, 50)
        Me.lblDataUnit.Name = "lblDataUnit"
        Me.lblDataUnit.TabIndex = 2
        Me.lblDataUnit.Text = "Data Unit"
        '
        'cmbDataUnit
        '
        Me.cmbDataUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDataUnit.Location = New System.Drawing.Point(120, 47)
        Me.cmbDataUnit.Name = "cmbDataUnit"
        Me.cmbDataUnit.Size = New System.Drawing.Size(300, 21)
        Me.cmbDataUnit.TabIndex = 3
        '
        'lblNAValue
        '
        Me.lblNAValue.AutoSize = True
        Me.lblNAValue.Location = New System.Drawing.Point(12, 82)
        Me.lblNAValue.Name = "lblNAValue"
        Me.lblNAValue.TabIndex = 4
        Me.lblNAValue.Text = "NA Value"
        '
        'txtNAValue
        '
        Me.txtNAValue.Location = New System.Drawing.Point(120, 79)
        Me.txtNAValue.Name = "txtNAValue"
        Me.txtNAValue.Size = New System.Drawing.Size(300, 21)
        Me.txtNAValue.TabIndex = 5
        '
        'lblHeaderContent
        '
        Me.lblHeaderContent.AutoSize = True
        Me.lblHeaderContent.Location = New System.Drawing.Point(12, 114)
        Me.lblHeaderContent.Name = "lblHeaderContent"
        Me.lblHeaderContent.TabIndex = 6
        Me.lblHeaderContent.Text = "Table Header"
        '
        'cmbHeaderContent
        '
        Me.cmbHeaderContent.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbHeaderContent.Location = New System.Drawing.Point(120, 111)
        Me.cmbHeaderContent.Name = "cmbHeaderContent"
        Me.cmbHeaderContent.Size = New System.Drawing.Size(300, 21)
        Me.cmbHeaderContent.TabIndex = 7
        '
        'lblLastY
        '
        Me.lblLastY.AutoSize = True
        Me.lblLastY.Location = New System.Drawing.Point(12, 146)
        Me.lblLastY.Name = "lblLastY"
        Me.lblLastY.TabIndex = 8
        Me.lblLastY.Text = "Last-Y Pivot"
        '
        'cmbLastY
        '
        Me.cmbLastY.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLastY.Location = New System.Drawing.Point(120, 143)
        Me.cmbLastY.Name = "cmbLastY"
        Me.cmbLastY.Size = New System.Drawing.Size(300, 21)
        Me.cmbLastY.TabIndex = 9
        '
        'lblMergeEfcode
        '
        Me.lblMergeEfcode.AutoSize = True
        Me.lblMergeEfcode.Location = New System.Drawing.Point(12, 178)
        Me.lblMergeEfcode.Name = "lblMergeEfcode"
        Me.lblMergeEfcode.TabIndex = 10
        Me.lblMergeEfcode.Text = "Code Changes"
        '
        'CMBMergeEfcode
        '
        Me.CMBMergeEfcode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CMBMergeEfcode.Location = New System.Drawing.Point(120, 175)
        Me.CMBMergeEfcode.Name = "CMBMergeEfcode"
        Me.CMBMergeEfcode.Size = New System.Drawing.Size(300, 21)
        Me.CMBMergeEfcode.TabIndex = 11
        '
        'lblTsComment
        '
        Me.lblTsComment.AutoSize = True
        Me.lblTsComment.Location = New System.Drawing.Point(12, 210)
        Me.lblTsComment.Name = "lblTsComment"
        Me.lblTsComment.TabIndex = 12
        Me.lblTsComment.Text = "Cell Comment"
        '
        'cmbTsComment
        '
        Me.cmbTsComment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTsComment.Location = New System.Drawing.Point(120, 207)
        Me.cmbTsComment.Name = "cmbTsComment"
        Me.cmbTsComment.Size = New System.Drawing.Size(300, 21)
        Me.cmbTsComment.TabIndex = 13
        '
        'btnOK
        '
        Me.btnOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnOK.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOK.ForeColor = System.Drawing.Color.Black
        Me.btnOK.Location = New System.Drawing.Point(332, 249)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(88, 32)
        Me.btnOK.TabIndex = 14
        Me.btnOK.Text = "&OK"
        Me.btnOK.UseVisualStyleBackColor = False
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnCancel.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.ForeColor = System.Drawing.Color.Black
        Me.btnCancel.Location = New System.Drawing.Point(238, 249)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(88, 32)
        Me.btnCancel.TabIndex = 15
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'FormEditQr
        '
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(2, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(432, 293)
        Me.Controls.Add(Me.lblCurrency)
        Me.Controls.Add(Me.cmbCurrency)
        Me.Controls.Add(Me.lblDataUnit)
        Me.Controls.Add(Me.cmbDataUnit)
        Me.Controls.Add(Me.lblNAValue)
        Me.Controls.Add(Me.txtNAValue)
        Me.Controls.Add(Me.lblHeaderContent)
        Me.Controls.Add(Me.cmbHeaderContent)
        Me.Controls.Add(Me.lblLastY)
        Me.Controls.Add(Me.cmbLastY)
        Me.Controls.Add(Me.lblMergeEfcode)
        Me.Controls.Add(Me.CMBMergeEfcode)
        Me.Controls.Add(Me.lblTsComment)
        Me.Controls.Add(Me.cmbTsComment)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.White
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormEditQr"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Edit Quick Report Options"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblCurrency As System.Windows.Forms.Label
    Friend WithEvents cmbCurrency As System.Windows.Forms.ComboBox
    Friend WithEvents lblDataUnit As System.Windows.Forms.Label
    Friend WithEvents cmbDataUnit As System.Windows.Forms.ComboBox
    Friend WithEvents lblNAValue As System.Windows.Forms.Label
    Friend WithEvents txtNAValue As System.Windows.Forms.TextBox
    Friend WithEvents lblHeaderContent As System.Windows.Forms.Label
    Friend WithEvents cmbHeaderContent As System.Windows.Forms.ComboBox
    Friend WithEvents lblLastY As System.Windows.Forms.Label
    Friend WithEvents cmbLastY As System.Windows.Forms.ComboBox
    Friend WithEvents lblMergeEfcode As System.Windows.Forms.Label
    Friend WithEvents CMBMergeEfcode As System.Windows.Forms.ComboBox
    Friend WithEvents lblTsComment As System.Windows.Forms.Label
    Friend WithEvents cmbTsComment As System.Windows.Forms.ComboBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
