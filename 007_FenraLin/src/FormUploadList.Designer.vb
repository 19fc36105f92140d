<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormUploadList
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
        Me.LblName = New System.Windows.Forms.Label()
        Me.List_name = New System.Windows.Forms.TextBox()
        Me.CustomLists = New System.Windows.Forms.ListView()
        Me.ListName = New System.Windows.Forms.ColumnHeader()
        Me.NbCompanies = New System.Windows.Forms.ColumnHeader()
        Me.LastUpdate = New System.Windows.Forms.ColumnHeader()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LblName
        '
        Me.LblName.AutoSize = True
        Me.LblName.ForeColor = System.Drawing.Color.White
        Me.LblName.Location = New System.Drawing.Point(12, 15)
        Me.LblName.Name = "LblName"
        Me.LblName.TabIndex = 0
        Me.LblName.Text = "List Name"
        '
        'List_name
        '
        Me.List_name.Location = New System.Drawing.Point(90, 12)
        Me.List_name.Name = "List_name"
        Me.List_name.Size = New System.Drawing.Size(330, 21)
        Me.List_name.TabIndex = 1
        '
        'CustomLists
        '
        Me.CustomLists.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(27, Byte), Integer), CType(CType(38, Byte), Integer))
        Me.CustomLists.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CustomLists.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ListName, Me.NbCompanies, Me.LastUpdate})
        Me.CustomLists.ForeColor = System.Drawing.Color.White
        Me.CustomLists.FullRowSelect = True
        Me.CustomLists.HideSelection = False
        Me.CustomLists.Location = New System.Drawing.Point(12, 45)
        Me.CustomLists.MultiSelect = False
        Me.CustomLists.Name = "CustomLists"
        Me.CustomLists.Size = New System.Drawing.Size(408, 235)
        Me.CustomLists.TabIndex = 2
        Me.CustomLists.UseCompatibleStateImageBehavior = False
        Me.CustomLists.View = System.Windows.Forms.View.Details
        '
        'ListName
        '
        Me.ListName.Text = "My List Name"
        Me.ListName.Width = 210
        '
        'NbCompanies
        '
        Me.NbCompanies.Text = "Nb. Comp."
        Me.NbCompanies.Width = 80
        '
        'LastUpdate
        '
        Me.LastUpdate.Text = "Last Update"
        Me.LastUpdate.Width = 110
        '
        'ButtonOK
        '
        Me.ButtonOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ButtonOK.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ButtonOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonOK.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonOK.ForeColor = System.Drawing.Color.Black
        Me.ButtonOK.Location = New System.Drawing.Point(332, 290)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(88, 35)
        Me.ButtonOK.TabIndex = 3
        Me.ButtonOK.Text = "&Upload"
        Me.ButtonOK.UseVisualStyleBackColor = False
        '
        'ButtonCancel
        '
        Me.ButtonCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ButtonCancel.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonCancel.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonCancel.ForeColor = System.Drawing.Color.Black
        Me.ButtonCancel.Location = New System.Drawing.Point(238, 290)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(88, 35)
        Me.ButtonCancel.TabIndex = 4
        Me.ButtonCancel.Text = "&Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = False
        '
        'FormUploadList
        '
        Me.AcceptButton = Me.ButtonOK
        Me.CancelButton = Me.ButtonCancel
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(2, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(432, 337)
        Me.Controls.Add(Me.LblName)
        Me.Controls.Add(Me.List_name)
        Me.Controls.Add(Me.CustomLists)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormUploadList"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Upload List"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LblName As System.Windows.Forms.Label
    Friend WithEvents List_name As System.Windows.Forms.TextBox
    Friend WithEvents CustomLists As System.Windows.Forms.ListView
    Friend WithEvents ListName As System.Windows.Forms.ColumnHeader
    Friend WithEvents NbCompanies As System.Windows.Forms.ColumnHeader
    Friend WithEvents LastUpdate As System.Windows.Forms.ColumnHeader
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
End Class
