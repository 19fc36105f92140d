<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMain))
        Me.lblAction1 = New System.Windows.Forms.Label()
        Me.lblAction2 = New System.Windows.Forms.Label()
        Me.LblPercent = New System.Windows.Forms.Label()
        Me.ListBoxEvent = New System.Windows.Forms.ListBox()
        Me.NotifyIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Title = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.HelpLink = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.Settings = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.SendReport = New System.Windows.Forms.ToolStripMenuItem()
        Me.About = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.Close = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblNbQueries = New System.Windows.Forms.Label()
        Me.bgWorkerXML = New System.ComponentModel.BackgroundWorker()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblAction1
        '
        Me.lblAction1.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAction1.ForeColor = System.Drawing.Color.White
        Me.lblAction1.Location = New System.Drawing.Point(8, 9)
        Me.lblAction1.Name = "lblAction1"
        Me.lblAction1.Size = New System.Drawing.Size(607, 49)
        Me.lblAction1.TabIndex = 24
        '
        'lblAction2
        '
        Me.lblAction2.AutoSize = True
        Me.lblAction2.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAction2.ForeColor = System.Drawing.Color.White
        Me.lblAction2.Location = New System.Drawing.Point(12, 58)
        Me.lblAction2.Name = "lblAction2"
        Me.lblAction2.Size = New System.Drawing.Size(0, 14)
        Me.lblAction2.TabIndex = 25
        '
        'LblPercent
        '
        Me.LblPercent.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblPercent.ForeColor = System.Drawing.Color.White
        Me.LblPercent.Location = New System.Drawing.Point(455, 58)
        Me.LblPercent.Name = "LblPercent"
        Me.LblPercent.Size = New System.Drawing.Size(160, 24)
        Me.LblPercent.TabIndex = 26
        Me.LblPercent.Text = "..."
        Me.LblPercent.Visible = False
        '
        'ListBoxEvent
        '
        Me.ListBoxEvent.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.ListBoxEvent.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ListBoxEvent.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListBoxEvent.ForeColor = System.Drawing.Color.White
        Me.ListBoxEvent.FormattingEnabled = True
        Me.ListBoxEvent.ItemHeight = 14
        Me.ListBoxEvent.Location = New System.Drawing.Point(12, 85)
        Me.ListBoxEvent.Name = "ListBoxEvent"
        Me.ListBoxEvent.Size = New System.Drawing.Size(603, 210)
        Me.ListBoxEvent.TabIndex = 27
        '
        'NotifyIcon
        '
        Me.NotifyIcon.ContextMenuStrip = Me.ContextMenuStrip1
        Me.NotifyIcon.Text = "Lantetix Excel Add-in"
        Me.NotifyIcon.Visible = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.ContextMenuStrip1.Font = New System.Drawing.Font("Calibri Light", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Title, Me.ToolStripSeparator4, Me.HelpLink, Me.ToolStripSeparator1, Me.Settings, Me.ToolStripSeparator2, Me.SendReport, Me.About, Me.ToolStripSeparator3, Me.Close})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(199, 160)
        '
        'Title
        '
        Me.Title.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Title.ForeColor = System.Drawing.Color.White
        Me.Title.Name = "Title"
        Me.Title.Size = New System.Drawing.Size(198, 22)
        Me.Title.Text = "Lantetix Excel Add-in"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(195, 6)
        '
        'HelpLink
        '
        Me.HelpLink.ForeColor = System.Drawing.Color.White
        Me.HelpLink.Name = "HelpLink"
        Me.HelpLink.Size = New System.Drawing.Size(198, 22)
        Me.HelpLink.Text = "Help with installation"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(195, 6)
        '
        'Settings
        '
        Me.Settings.ForeColor = System.Drawing.Color.White
        Me.Settings.Name = "Settings"
        Me.Settings.Size = New System.Drawing.Size(198, 22)
        Me.Settings.Text = "Settings"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(195, 6)
        '
        'SendReport
        '
        Me.SendReport.ForeColor = System.Drawing.Color.White
        Me.SendReport.Name = "SendReport"
        Me.SendReport.Size = New System.Drawing.Size(198, 22)
        Me.SendReport.Text = "Send logs to support"
        '
        'About
        '
        Me.About.ForeColor = System.Drawing.Color.White
        Me.About.Name = "About"
        Me.About.Size = New System.Drawing.Size(198, 22)
        Me.About.Text = "About"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(195, 6)
        '
        'Close
        '
        Me.Close.ForeColor = System.Drawing.Color.White
        Me.Close.Name = "Close"
        Me.Close.Size = New System.Drawing.Size(198, 22)
        Me.Close.Text = "Close"
        '
        'lblNbQueries
        '
        Me.lblNbQueries.AutoSize = True
        Me.lblNbQueries.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNbQueries.ForeColor = System.Drawing.Color.White
        Me.lblNbQueries.Location = New System.Drawing.Point(303, 58)
        Me.lblNbQueries.Name = "lblNbQueries"
        Me.lblNbQueries.Size = New System.Drawing.Size(0, 14)
        Me.lblNbQueries.TabIndex = 29
        '
        'bgWorkerXML
        '
        Me.bgWorkerXML.WorkerSupportsCancellation = True
        '
        'FormMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(2, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(631, 339)
        Me.Controls.Add(Me.ListBoxEvent)
        Me.Controls.Add(Me.lblNbQueries)
        Me.Controls.Add(Me.lblAction1)
        Me.Controls.Add(Me.LblPercent)
        Me.Controls.Add(Me.lblAction2)
        Me.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "FormMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Event Log"
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblAction1 As Label
    Friend WithEvents lblAction2 As Label
    Friend WithEvents LblPercent As Label
    Friend WithEvents ListBoxEvent As ListBox
    Friend WithEvents NotifyIcon As NotifyIcon
    Friend WithEvents lblNbQueries As Label
    Private WithEvents bgWorkerXML As System.ComponentModel.BackgroundWorker
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents HelpLink As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents Settings As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents SendReport As ToolStripMenuItem
    Friend WithEvents About As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents Close As ToolStripMenuItem
    Friend WithEvents Title As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
End Class
