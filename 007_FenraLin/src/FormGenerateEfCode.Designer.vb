<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormGenerateEfCode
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
        Me.ListViewResults = New System.Windows.Forms.ListView()
        Me.ColSearched = New System.Windows.Forms.ColumnHeader()
        Me.ColEfCode = New System.Windows.Forms.ColumnHeader()
        Me.ColName = New System.Windows.Forms.ColumnHeader()
        Me.ColIsin = New System.Windows.Forms.ColumnHeader()
        Me.ColCountry = New System.Windows.Forms.ColumnHeader()
        Me.ColStatus = New System.Windows.Forms.ColumnHeader()
        Me.ColTicker = New System.Windows.Forms.ColumnHeader()
        Me.ColConfidence = New System.Windows.Forms.ColumnHeader()
        Me.GroupMatching = New System.Windows.Forms.GroupBox()
        Me.GroupColumns = New System.Windows.Forms.GroupBox()
        Me.LblStatus = New System.Windows.Forms.Label()
        Me.rbAskUser = New System.Windows.Forms.RadioButton()
        Me.rbExactOnly = New System.Windows.Forms.RadioButton()
        Me.rbFirstMatch = New System.Windows.Forms.RadioButton()
        Me.ChkIncludeInactive = New System.Windows.Forms.CheckBox()
        Me.chkISIN = New System.Windows.Forms.CheckBox()
        Me.chkCtryCode = New System.Windows.Forms.CheckBox()
        Me.chkStatus = New System.Windows.Forms.CheckBox()
        Me.chkTicker = New System.Windows.Forms.CheckBox()
        Me.chkConfidence = New System.Windows.Forms.CheckBox()
        Me.chkTitles = New System.Windows.Forms.CheckBox()
        Me.cmdSearch = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.GroupMatching.SuspendLayout()
        Me.GroupColumns.SuspendLayout()
        Me.SuspendLayout()
        '
        'ListViewResults
        '
        Me.ListViewResults.CheckBoxes = True
        Me.ListViewResults.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColSearched, Me.ColEfCode, Me.ColName, Me.ColIsin, Me.ColCountry, Me.ColStatus, Me.ColTicker, Me.ColConfidence})
        Me.ListViewResults.FullRowSelect = True
        Me.ListViewResults.HideSelection = False
        Me.ListViewResults.Location = New System.Drawing.Point(12, 12)
        Me.ListViewResults.Name = "ListViewResults"
        Me.ListViewResults.Size = New System.Drawing.Size(874, 290)
        Me.ListViewResults.TabIndex = 0
        Me.ListViewResults.UseCompatibleStateImageBehavior = False
        Me.ListViewResults.View = System.Windows.Forms.View.Details
        '
        'ColSearched
        '
        Me.ColSearched.Text = "Name searched"
        Me.ColSearched.Width = 170
        '
        'ColEfCode
        '
        Me.ColEfCode.Text = "EfCode"
        Me.ColEfCode.Width = 80
        '
        'ColName
        '
        Me.ColName.Text = "Company name"
        Me.ColName.Width = 190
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
        Me.ColStatus.Width = 65
        '
        'ColTicker
        '
        Me.ColTicker.Text = "Ticker"
        Me.ColTicker.Width = 65
        '
        'ColConfidence
        '
        Me.ColConfidence.Text = "Match"
        Me.ColConfidence.Width = 55
        '
        'GroupMatching
        '
        Me.GroupMatching.Controls.Add(Me.rbAskUser)
        Me.GroupMatching.Controls.Add(Me.rbExactOnly)
        Me.GroupMatching.Controls.Add(Me.rbFirstMatch)
        Me.GroupMatching.Controls.Add(Me.ChkIncludeInactive)
        Me.GroupMatching.ForeColor = System.Drawing.Color.White
        Me.GroupMatching.Location = New System.Drawing.Point(12, 310)
        Me.GroupMatching.Name = "GroupMatching"
        Me.GroupMatching.Size = New System.Drawing.Size(300, 116)
        Me.GroupMatching.TabIndex = 1
        Me.GroupMatching.TabStop = False
        Me.GroupMatching.Text = "Matching"
        '
        'rbAskUser
        '
        Me.rbAskUser.AutoSize = True
        Me.rbAskUser.Checked = True
        Me.rbAskUser.Location = New System.Drawing.Point(12, 20)
        Me.rbAskUser.Name = "rbAskUser"
        Me.rbAskUser.Size = New System.Drawing.Size(240, 18)
        Me.rbAskUser.TabIndex = 0
        Me.rbAskUser.Text = "Ask me when several companies match"
        Me.rbAskUser.UseVisualStyleBackColor = True
        '
        'rbExactOnly
        '
        Me.rbExactOnly.AutoSize = True
        Me.rbExactOnly.Location = New System.Drawing.Point(12, 42)
        Me.rbExactOnly.Name = "rbExactOnly"
        Me.rbExactOnly.Size = New System.Drawing.Size(170, 18)
        Me.rbExactOnly.TabIndex = 1
        Me.rbExactOnly.Text = "Keep only certain matches"
        Me.rbExactOnly.UseVisualStyleBackColor = True
        '
        'rbFirstMatch
        '
        Me.rbFirstMatch.AutoSize = True
        Me.rbFirstMatch.Location = New System.Drawing.Point(12, 64)
        Me.rbFirstMatch.Name = "rbFirstMatch"
        Me.rbFirstMatch.Size = New System.Drawing.Size(140, 18)
        Me.rbFirstMatch.TabIndex = 2
        Me.rbFirstMatch.Text = "Take the first match"
        Me.rbFirstMatch.UseVisualStyleBackColor = True
        '
        'ChkIncludeInactive
        '
        Me.ChkIncludeInactive.AutoSize = True
        Me.ChkIncludeInactive.Checked = True
        Me.ChkIncludeInactive.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkIncludeInactive.Location = New System.Drawing.Point(12, 90)
        Me.ChkIncludeInactive.Name = "ChkIncludeInactive"
        Me.ChkIncludeInactive.Size = New System.Drawing.Size(170, 18)
        Me.ChkIncludeInactive.TabIndex = 3
        Me.ChkIncludeInactive.Text = "Include inactive companies"
        Me.ChkIncludeInactive.UseVisualStyleBackColor = True
        '
        'GroupColumns
        '
        Me.GroupColumns.Controls.Add(Me.chkISIN)
        Me.GroupColumns.Controls.Add(Me.chkCtryCode)
        Me.GroupColumns.Controls.Add(Me.chkStatus)
        Me.GroupColumns.Controls.Add(Me.chkTicker)
        Me.GroupColumns.Controls.Add(Me.chkConfidence)
        Me.GroupColumns.Controls.Add(Me.chkTitles)
        Me.GroupColumns.ForeColor = System.Drawing.Color.White
        Me.GroupColumns.Location = New System.Drawing.Point(324, 310)
        Me.GroupColumns.Name = "GroupColumns"
        Me.GroupColumns.Size = New System.Drawing.Size(300, 116)
        Me.GroupColumns.TabIndex = 2
        Me.GroupColumns.TabStop = False
        Me.GroupColumns.Text = "Columns written after EfCode and Name"
        '
        'chkISIN
        '
        Me.chkISIN.AutoSize = True
        Me.chkISIN.Location = New System.Drawing.Point(12, 20)
        Me.chkISIN.Name = "chkISIN"
        Me.chkISIN.Size = New System.Drawing.Size(50, 18)
        Me.chkISIN.TabIndex = 0
        Me.chkISIN.Text = "ISIN"
        Me.chkISIN.UseVisualStyleBackColor = True
        '
        'chkCtryCode
        '
        Me.chkCtryCode.AutoSize = True
        Me.chkCtryCode.Location = New System.Drawing.Point(12, 42)
        Me.chkCtryCode.Name = "chkCtryCode"
        Me.chkCtryCode.Size = New System.Drawing.Size(100, 18)
        Me.chkCtryCode.TabIndex = 1
        Me.chkCtryCode.Text = "Country Code"
        Me.chkCtryCode.UseVisualStyleBackColor = True
        '
        'chkStatus
        '
        Me.chkStatus.AutoSize = True
        Me.chkStatus.Location = New System.Drawing.Point(12, 64)
        Me.chkStatus.Name = "chkStatus"
        Me.chkStatus.Size = New System.Drawing.Size(60, 18)
        Me.chkStatus.TabIndex = 2
        Me.chkStatus.Text = "Status"
        Me.chkStatus.UseVisualStyleBackColor = True
        '
        'chkTicker
        '
        Me.chkTicker.AutoSize = True
        Me.chkTicker.Location = New System.Drawing.Point(150, 20)
        Me.chkTicker.Name = "chkTicker"
        Me.chkTicker.Size = New System.Drawing.Size(60, 18)
        Me.chkTicker.TabIndex = 3
        Me.chkTicker.Text = "Ticker"
        Me.chkTicker.UseVisualStyleBackColor = True
        '
        'chkConfidence
        '
        Me.chkConfidence.AutoSize = True
        Me.chkConfidence.Location = New System.Drawing.Point(150, 42)
        Me.chkConfidence.Name = "chkConfidence"
        Me.chkConfidence.Size = New System.Drawing.Size(120, 18)
        Me.chkConfidence.TabIndex = 4
        Me.chkConfidence.Text = "Confidence Level"
        Me.chkConfidence.UseVisualStyleBackColor = True
        '
        'chkTitles
        '
        Me.chkTitles.AutoSize = True
        Me.chkTitles.Checked = True
        Me.chkTitles.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkTitles.Location = New System.Drawing.Point(150, 64)
        Me.chkTitles.Name = "chkTitles"
        Me.chkTitles.Size = New System.Drawing.Size(90, 18)
        Me.chkTitles.TabIndex = 5
        Me.chkTitles.Text = "Write titles"
        Me.chkTitles.UseVisualStyleBackColor = True
        '
        'LblStatus
        '
        Me.LblStatus.ForeColor = System.Drawing.Color.White
        Me.LblStatus.Location = New System.Drawing.Point(110, 441)
        Me.LblStatus.Name = "LblStatus"
        Me.LblStatus.Size = New System.Drawing.Size(500, 18)
        Me.LblStatus.TabIndex = 6
        '
        'cmdSearch
        '
        Me.cmdSearch.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdSearch.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdSearch.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdSearch.Location = New System.Drawing.Point(12, 436)
        Me.cmdSearch.Name = "cmdSearch"
        Me.cmdSearch.Size = New System.Drawing.Size(90, 27)
        Me.cmdSearch.TabIndex = 3
        Me.cmdSearch.Text = "&Find codes"
        Me.cmdSearch.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdCancel.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCancel.Location = New System.Drawing.Point(694, 436)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(80, 27)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdOK.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdOK.Location = New System.Drawing.Point(786, 436)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(100, 27)
        Me.cmdOK.TabIndex = 4
        Me.cmdOK.Text = "&Write to Excel"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'FormGenerateEfCode
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(2, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(898, 474)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdSearch)
        Me.Controls.Add(Me.LblStatus)
        Me.Controls.Add(Me.GroupColumns)
        Me.Controls.Add(Me.GroupMatching)
        Me.Controls.Add(Me.ListViewResults)
        Me.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormGenerateEfCode"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Generate Company Codes"
        Me.GroupMatching.ResumeLayout(False)
        Me.GroupMatching.PerformLayout()
        Me.GroupColumns.ResumeLayout(False)
        Me.GroupColumns.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ListViewResults As System.Windows.Forms.ListView
    Friend WithEvents ColSearched As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColEfCode As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColIsin As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColCountry As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColStatus As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColTicker As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColConfidence As System.Windows.Forms.ColumnHeader
    Friend WithEvents GroupMatching As System.Windows.Forms.GroupBox
    Friend WithEvents GroupColumns As System.Windows.Forms.GroupBox
    Friend WithEvents LblStatus As System.Windows.Forms.Label
    Friend WithEvents rbAskUser As System.Windows.Forms.RadioButton
    Friend WithEvents rbExactOnly As System.Windows.Forms.RadioButton
    Friend WithEvents rbFirstMatch As System.Windows.Forms.RadioButton
    Friend WithEvents ChkIncludeInactive As System.Windows.Forms.CheckBox
    Friend WithEvents chkISIN As System.Windows.Forms.CheckBox
    Friend WithEvents chkCtryCode As System.Windows.Forms.CheckBox
    Friend WithEvents chkStatus As System.Windows.Forms.CheckBox
    Friend WithEvents chkTicker As System.Windows.Forms.CheckBox
    Friend WithEvents chkConfidence As System.Windows.Forms.CheckBox
    Friend WithEvents chkTitles As System.Windows.Forms.CheckBox
    Friend WithEvents cmdSearch As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
End Class
