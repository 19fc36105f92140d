<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormChooseCompany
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
        Me.TxtSearchName = New System.Windows.Forms.TextBox()
        Me.cmdSearch = New System.Windows.Forms.Button()
        Me.ChkIncludeInActive = New System.Windows.Forms.CheckBox()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.ColEfCode = New System.Windows.Forms.ColumnHeader()
        Me.ColName = New System.Windows.Forms.ColumnHeader()
        Me.ColIsin = New System.Windows.Forms.ColumnHeader()
        Me.ColCountry = New System.Windows.Forms.ColumnHeader()
        Me.ColStatus = New System.Windows.Forms.ColumnHeader()
        Me.ColTicker = New System.Windows.Forms.ColumnHeader()
        Me.ColConfidence = New System.Windows.Forms.ColumnHeader()
        Me.LblCount = New System.Windows.Forms.Label()
        Me.cmdpause = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LblSearch
        '
        Me.LblSearch.ForeColor = System.Drawing.Color.White
        Me.LblSearch.Location = New System.Drawing.Point(12, 15)
        Me.LblSearch.Name = "LblSearch"
        Me.LblSearch.Size = New System.Drawing.Size(90, 16)
        Me.LblSearch.TabIndex = 0
        Me.LblSearch.Text = "Company name"
        '
        'TxtSearchName
        '
        Me.TxtSearchName.Location = New System.Drawing.Point(104, 12)
        Me.TxtSearchName.Name = "TxtSearchName"
        Me.TxtSearchName.Size = New System.Drawing.Size(300, 22)
        Me.TxtSearchName.TabIndex = 1
        '
        'cmdSearch
        '
        Me.cmdSearch.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdSearch.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdSearch.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdSearch.Location = New System.Drawing.Point(410, 10)
        Me.cmdSearch.Name = "cmdSearch"
        Me.cmdSearch.Size = New System.Drawing.Size(70, 26)
        Me.cmdSearch.TabIndex = 2
        Me.cmdSearch.Text = "&Search"
        Me.cmdSearch.UseVisualStyleBackColor = False
        '
        'ChkIncludeInActive
        '
        Me.ChkIncludeInActive.AutoSize = True
        Me.ChkIncludeInActive.ForeColor = System.Drawing.Color.White
        Me.ChkIncludeInActive.Location = New System.Drawing.Point(490, 14)
        Me.ChkIncludeInActive.Name = "ChkIncludeInActive"
        Me.ChkIncludeInActive.Size = New System.Drawing.Size(170, 18)
        Me.ChkIncludeInActive.TabIndex = 3
        Me.ChkIncludeInActive.Text = "Include inactive companies"
        Me.ChkIncludeInActive.UseVisualStyleBackColor = True
        '
        'ListView1
        '
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColEfCode, Me.ColName, Me.ColIsin, Me.ColCountry, Me.ColStatus, Me.ColTicker, Me.ColConfidence})
        Me.ListView1.FullRowSelect = True
        Me.ListView1.HideSelection = False
        Me.ListView1.Location = New System.Drawing.Point(12, 44)
        Me.ListView1.MultiSelect = False
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(668, 240)
        Me.ListView1.TabIndex = 4
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'ColEfCode
        '
        Me.ColEfCode.Text = "EfCode"
        Me.ColEfCode.Width = 80
        '
        'ColName
        '
        Me.ColName.Text = "Name"
        Me.ColName.Width = 220
        '
        'ColIsin
        '
        Me.ColIsin.Text = "ISIN"
        Me.ColIsin.Width = 100
        '
        'ColCountry
        '
        Me.ColCountry.Text = "Country"
        Me.ColCountry.Width = 60
        '
        'ColStatus
        '
        Me.ColStatus.Text = "Status"
        Me.ColStatus.Width = 70
        '
        'ColTicker
        '
        Me.ColTicker.Text = "Ticker"
        Me.ColTicker.Width = 70
        '
        'ColConfidence
        '
        Me.ColConfidence.Text = "Match"
        Me.ColConfidence.Width = 60
        '
        'LblCount
        '
        Me.LblCount.ForeColor = System.Drawing.Color.White
        Me.LblCount.Location = New System.Drawing.Point(12, 298)
        Me.LblCount.Name = "LblCount"
        Me.LblCount.Size = New System.Drawing.Size(300, 16)
        Me.LblCount.TabIndex = 5
        '
        'cmdpause
        '
        Me.cmdpause.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdpause.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdpause.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdpause.Location = New System.Drawing.Point(454, 292)
        Me.cmdpause.Name = "cmdpause"
        Me.cmdpause.Size = New System.Drawing.Size(70, 27)
        Me.cmdpause.TabIndex = 6
        Me.cmdpause.Text = "&Pause"
        Me.cmdpause.UseVisualStyleBackColor = False
        Me.cmdpause.Visible = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdCancel.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCancel.Location = New System.Drawing.Point(532, 292)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(70, 27)
        Me.cmdCancel.TabIndex = 7
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdOK.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdOK.Location = New System.Drawing.Point(610, 292)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(70, 27)
        Me.cmdOK.TabIndex = 8
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'FormChooseCompany
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(2, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(692, 330)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdpause)
        Me.Controls.Add(Me.LblCount)
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.ChkIncludeInActive)
        Me.Controls.Add(Me.cmdSearch)
        Me.Controls.Add(Me.TxtSearchName)
        Me.Controls.Add(Me.LblSearch)
        Me.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormChooseCompany"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Choose a Company"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LblSearch As System.Windows.Forms.Label
    Friend WithEvents TxtSearchName As System.Windows.Forms.TextBox
    Friend WithEvents cmdSearch As System.Windows.Forms.Button
    Friend WithEvents ChkIncludeInActive As System.Windows.Forms.CheckBox
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents ColEfCode As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColIsin As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColCountry As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColStatus As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColTicker As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColConfidence As System.Windows.Forms.ColumnHeader
    Friend WithEvents LblCount As System.Windows.Forms.Label
    Friend WithEvents cmdpause As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
End Class
