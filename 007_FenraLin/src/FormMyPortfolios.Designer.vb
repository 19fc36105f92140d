<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMyPortfolios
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
        Me.lblTitre = New System.Windows.Forms.Label()
        Me.PortfoliosListView = New System.Windows.Forms.ListView()
        Me.PortfolioName = New System.Windows.Forms.ColumnHeader()
        Me.Description = New System.Windows.Forms.ColumnHeader()
        Me.chkEfCodes = New System.Windows.Forms.CheckBox()
        Me.btnDownload = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblTitre
        '
        Me.lblTitre.Font = New System.Drawing.Font("Calibri", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitre.Location = New System.Drawing.Point(7, 10)
        Me.lblTitre.Name = "lblTitre"
        Me.lblTitre.Size = New System.Drawing.Size(248, 28)
        Me.lblTitre.TabIndex = 100
        Me.lblTitre.Text = "My Portfolios"
        '
        'PortfoliosListView
        '
        Me.PortfoliosListView.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.PortfoliosListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.PortfolioName, Me.Description})
        Me.PortfoliosListView.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PortfoliosListView.ForeColor = System.Drawing.Color.White
        Me.PortfoliosListView.FullRowSelect = True
        Me.PortfoliosListView.HideSelection = False
        Me.PortfoliosListView.Location = New System.Drawing.Point(12, 41)
        Me.PortfoliosListView.MultiSelect = False
        Me.PortfoliosListView.Name = "PortfoliosListView"
        Me.PortfoliosListView.Size = New System.Drawing.Size(420, 400)
        Me.PortfoliosListView.TabIndex = 0
        Me.PortfoliosListView.UseCompatibleStateImageBehavior = False
        Me.PortfoliosListView.View = System.Windows.Forms.View.Details
        '
        'PortfolioName
        '
        Me.PortfolioName.Text = "Portfolio Name"
        Me.PortfolioName.Width = 220
        '
        'Description
        '
        Me.Description.Text = "Description"
        Me.Description.Width = 190
        '
        'chkEfCodes
        '
        Me.chkEfCodes.AutoSize = True
        Me.chkEfCodes.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkEfCodes.Location = New System.Drawing.Point(17, 455)
        Me.chkEfCodes.Name = "chkEfCodes"
        Me.chkEfCodes.Size = New System.Drawing.Size(138, 18)
        Me.chkEfCodes.TabIndex = 1
        Me.chkEfCodes.Text = "Download Code only"
        Me.chkEfCodes.UseVisualStyleBackColor = True
        '
        'btnDownload
        '
        Me.btnDownload.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnDownload.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnDownload.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnDownload.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDownload.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDownload.ForeColor = System.Drawing.Color.Black
        Me.btnDownload.Location = New System.Drawing.Point(321, 450)
        Me.btnDownload.Name = "btnDownload"
        Me.btnDownload.Size = New System.Drawing.Size(111, 32)
        Me.btnDownload.TabIndex = 2
        Me.btnDownload.Text = "Download Portfolio"
        Me.btnDownload.UseVisualStyleBackColor = False
        '
        'FormMyPortfolios
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(107, Byte), Integer), CType(CType(122, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(444, 494)
        Me.Controls.Add(Me.lblTitre)
        Me.Controls.Add(Me.PortfoliosListView)
        Me.Controls.Add(Me.chkEfCodes)
        Me.Controls.Add(Me.btnDownload)
        Me.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.White
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormMyPortfolios"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Download Portfolio"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblTitre As System.Windows.Forms.Label
    Friend WithEvents PortfoliosListView As System.Windows.Forms.ListView
    Friend WithEvents PortfolioName As System.Windows.Forms.ColumnHeader
    Friend WithEvents Description As System.Windows.Forms.ColumnHeader
    Friend WithEvents chkEfCodes As System.Windows.Forms.CheckBox
    Friend WithEvents btnDownload As System.Windows.Forms.Button
End Class
