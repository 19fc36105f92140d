<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMyLists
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
        Me.ListsListView = New System.Windows.Forms.ListView()
        Me.ListName = New System.Windows.Forms.ColumnHeader()
        Me.NbCompanies = New System.Windows.Forms.ColumnHeader()
        Me.LastModification = New System.Windows.Forms.ColumnHeader()
        Me.chkEfCodes = New System.Windows.Forms.CheckBox()
        Me.btnDownloadList = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblTitre
        '
        Me.lblTitre.Font = New System.Drawing.Font("Calibri", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitre.Location = New System.Drawing.Point(7, 10)
        Me.lblTitre.Name = "lblTitre"
        Me.lblTitre.Size = New System.Drawing.Size(248, 28)
        Me.lblTitre.TabIndex = 100
        Me.lblTitre.Text = "My Lists"
        '
        'ListsListView
        '
        Me.ListsListView.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.ListsListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ListName, Me.NbCompanies, Me.LastModification})
        Me.ListsListView.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListsListView.ForeColor = System.Drawing.Color.White
        Me.ListsListView.FullRowSelect = True
        Me.ListsListView.HideSelection = False
        Me.ListsListView.Location = New System.Drawing.Point(12, 41)
        Me.ListsListView.MultiSelect = False
        Me.ListsListView.Name = "ListsListView"
        Me.ListsListView.Size = New System.Drawing.Size(420, 400)
        Me.ListsListView.TabIndex = 0
        Me.ListsListView.UseCompatibleStateImageBehavior = False
        Me.ListsListView.View = System.Windows.Forms.View.Details
        '
        'ListName
        '
        Me.ListName.Text = "List Name"
        Me.ListName.Width = 220
        '
        'NbCompanies
        '
        Me.NbCompanies.Text = "Nb. Comp."
        Me.NbCompanies.Width = 80
        '
        'LastModification
        '
        Me.LastModification.Text = "Last Modification"
        Me.LastModification.Width = 110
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
        'btnDownloadList
        '
        Me.btnDownloadList.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnDownloadList.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnDownloadList.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnDownloadList.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDownloadList.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDownloadList.ForeColor = System.Drawing.Color.Black
        Me.btnDownloadList.Location = New System.Drawing.Point(321, 450)
        Me.btnDownloadList.Name = "btnDownloadList"
        Me.btnDownloadList.Size = New System.Drawing.Size(111, 32)
        Me.btnDownloadList.TabIndex = 2
        Me.btnDownloadList.Text = "Download List"
        Me.btnDownloadList.UseVisualStyleBackColor = False
        '
        'FormMyLists
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(107, Byte), Integer), CType(CType(122, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(444, 494)
        Me.Controls.Add(Me.lblTitre)
        Me.Controls.Add(Me.ListsListView)
        Me.Controls.Add(Me.chkEfCodes)
        Me.Controls.Add(Me.btnDownloadList)
        Me.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.White
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormMyLists"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Download List"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblTitre As System.Windows.Forms.Label
    Friend WithEvents ListsListView As System.Windows.Forms.ListView
    Friend WithEvents ListName As System.Windows.Forms.ColumnHeader
    Friend WithEvents NbCompanies As System.Windows.Forms.ColumnHeader
    Friend WithEvents LastModification As System.Windows.Forms.ColumnHeader
    Friend WithEvents chkEfCodes As System.Windows.Forms.CheckBox
    Friend WithEvents btnDownloadList As System.Windows.Forms.Button
End Class
