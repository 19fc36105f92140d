<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormDataParameter
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormDataParameter))
        Me.GBTSRange = New System.Windows.Forms.GroupBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.RBRolling = New System.Windows.Forms.RadioButton()
        Me.RBEndOfPeriod = New System.Windows.Forms.RadioButton()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.RBSortRight = New System.Windows.Forms.RadioButton()
        Me.RBSortLeft = New System.Windows.Forms.RadioButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.RBAnnual = New System.Windows.Forms.RadioButton()
        Me.RBQuarterly = New System.Windows.Forms.RadioButton()
        Me.RBMonthly = New System.Windows.Forms.RadioButton()
        Me.RBWeekly = New System.Windows.Forms.RadioButton()
        Me.RBDaily = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.CMBPeriod = New System.Windows.Forms.ComboBox()
        Me.CMBNb = New System.Windows.Forms.ComboBox()
        Me.EndPeriod = New System.Windows.Forms.TextBox()
        Me.StartPeriod = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.RBPLast = New System.Windows.Forms.RadioButton()
        Me.RBPFrom = New System.Windows.Forms.RadioButton()
        Me.GBTSPoint = New System.Windows.Forms.GroupBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.CMBTSPointNb = New System.Windows.Forms.ComboBox()
        Me.CMBTSPointPeriod = New System.Windows.Forms.ComboBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.LBLManDate = New System.Windows.Forms.Label()
        Me.CMBTSPointRef = New System.Windows.Forms.ComboBox()
        Me.RBTSRange = New System.Windows.Forms.RadioButton()
        Me.RBTSPoint = New System.Windows.Forms.RadioButton()
        Me.cmdok = New System.Windows.Forms.Button()
        Me.txtkey = New System.Windows.Forms.TextBox()
        Me.ManDate = New System.Windows.Forms.TextBox()
        Me.CmdCancel = New System.Windows.Forms.Button()
        Me.GBTSRange.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GBTSPoint.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.SuspendLayout()
        '
        'GBTSRange
        '
        Me.GBTSRange.Controls.Add(Me.GroupBox6)
        Me.GBTSRange.Controls.Add(Me.GroupBox3)
        Me.GBTSRange.Controls.Add(Me.GroupBox2)
        Me.GBTSRange.Controls.Add(Me.GroupBox1)
        Me.GBTSRange.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GBTSRange.ForeColor = System.Drawing.Color.White
        Me.GBTSRange.Location = New System.Drawing.Point(34, 121)
        Me.GBTSRange.Name = "GBTSRange"
        Me.GBTSRange.Size = New System.Drawing.Size(441, 172)
        Me.GBTSRange.TabIndex = 3
        Me.GBTSRange.TabStop = False
        Me.GBTSRange.Text = "Time Series Range"
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.RBRolling)
        Me.GroupBox6.Controls.Add(Me.RBEndOfPeriod)
        Me.GroupBox6.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox6.ForeColor = System.Drawing.Color.White
        Me.GroupBox6.Location = New System.Drawing.Point(284, 97)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(151, 67)
        Me.GroupBox6.TabIndex = 3
        Me.GroupBox6.TabStop = False
        '
        'RBRolling
        '
        Me.RBRolling.AutoSize = True
        Me.RBRolling.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBRolling.Location = New System.Drawing.Point(8, 42)
        Me.RBRolling.Name = "RBRolling"
        Me.RBRolling.Size = New System.Drawing.Size(64, 18)
        Me.RBRolling.TabIndex = 1
        Me.RBRolling.TabStop = True
        Me.RBRolling.Text = "Rolling"
        Me.RBRolling.UseVisualStyleBackColor = True
        '
        'RBEndOfPeriod
        '
        Me.RBEndOfPeriod.AutoSize = True
        Me.RBEndOfPeriod.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBEndOfPeriod.Location = New System.Drawing.Point(8, 19)
        Me.RBEndOfPeriod.Name = "RBEndOfPeriod"
        Me.RBEndOfPeriod.Size = New System.Drawing.Size(97, 18)
        Me.RBEndOfPeriod.TabIndex = 0
        Me.RBEndOfPeriod.TabStop = True
        Me.RBEndOfPeriod.Text = "End of Period"
        Me.RBEndOfPeriod.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.RBSortRight)
        Me.GroupBox3.Controls.Add(Me.RBSortLeft)
        Me.GroupBox3.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.ForeColor = System.Drawing.Color.White
        Me.GroupBox3.Location = New System.Drawing.Point(284, 22)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(151, 67)
        Me.GroupBox3.TabIndex = 2
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Sorting"
        '
        'RBSortRight
        '
        Me.RBSortRight.AutoSize = True
        Me.RBSortRight.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBSortRight.Location = New System.Drawing.Point(8, 44)
        Me.RBSortRight.Name = "RBSortRight"
        Me.RBSortRight.Size = New System.Drawing.Size(130, 18)
        Me.RBSortRight.TabIndex = 1
        Me.RBSortRight.TabStop = True
        Me.RBSortRight.Text = "Oldest on the &Right"
        Me.RBSortRight.UseVisualStyleBackColor = True
        '
        'RBSortLeft
        '
        Me.RBSortLeft.AutoSize = True
        Me.RBSortLeft.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBSortLeft.Location = New System.Drawing.Point(8, 21)
        Me.RBSortLeft.Name = "RBSortLeft"
        Me.RBSortLeft.Size = New System.Drawing.Size(121, 18)
        Me.RBSortLeft.TabIndex = 0
        Me.RBSortLeft.TabStop = True
        Me.RBSortLeft.Text = "Oldest on the &Left"
        Me.RBSortLeft.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.RBAnnual)
        Me.GroupBox2.Controls.Add(Me.RBQuarterly)
        Me.GroupBox2.Controls.Add(Me.RBMonthly)
        Me.GroupBox2.Controls.Add(Me.RBWeekly)
        Me.GroupBox2.Controls.Add(Me.RBDaily)
        Me.GroupBox2.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.ForeColor = System.Drawing.Color.White
        Me.GroupBox2.Location = New System.Drawing.Point(6, 95)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(272, 69)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Frequency"
        '
        'RBAnnual
        '
        Me.RBAnnual.AutoSize = True
        Me.RBAnnual.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBAnnual.Location = New System.Drawing.Point(102, 34)
        Me.RBAnnual.Name = "RBAnnual"
        Me.RBAnnual.Size = New System.Drawing.Size(64, 18)
        Me.RBAnnual.TabIndex = 2
        Me.RBAnnual.TabStop = True
        Me.RBAnnual.Text = "&Annual"
        Me.RBAnnual.UseVisualStyleBackColor = True
        '
        'RBQuarterly
        '
        Me.RBQuarterly.AutoSize = True
        Me.RBQuarterly.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.RBQuarterly.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBQuarterly.Location = New System.Drawing.Point(189, 44)
        Me.RBQuarterly.Name = "RBQuarterly"
        Me.RBQuarterly.Size = New System.Drawing.Size(75, 18)
        Me.RBQuarterly.TabIndex = 4
        Me.RBQuarterly.TabStop = True
        Me.RBQuarterly.Text = "&Quarterly"
        Me.RBQuarterly.UseVisualStyleBackColor = True
        '
        'RBMonthly
        '
        Me.RBMonthly.AutoSize = True
        Me.RBMonthly.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBMonthly.Location = New System.Drawing.Point(7, 44)
        Me.RBMonthly.Name = "RBMonthly"
        Me.RBMonthly.Size = New System.Drawing.Size(69, 18)
        Me.RBMonthly.TabIndex = 1
        Me.RBMonthly.TabStop = True
        Me.RBMonthly.Text = "&Monthly"
        Me.RBMonthly.UseVisualStyleBackColor = True
        '
        'RBWeekly
        '
        Me.RBWeekly.AutoSize = True
        Me.RBWeekly.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.RBWeekly.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBWeekly.Location = New System.Drawing.Point(199, 21)
        Me.RBWeekly.Name = "RBWeekly"
        Me.RBWeekly.Size = New System.Drawing.Size(65, 18)
        Me.RBWeekly.TabIndex = 3
        Me.RBWeekly.TabStop = True
        Me.RBWeekly.Text = "&Weekly"
        Me.RBWeekly.UseVisualStyleBackColor = True
        '
        'RBDaily
        '
        Me.RBDaily.AutoSize = True
        Me.RBDaily.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBDaily.Location = New System.Drawing.Point(7, 21)
        Me.RBDaily.Name = "RBDaily"
        Me.RBDaily.Size = New System.Drawing.Size(53, 18)
        Me.RBDaily.TabIndex = 0
        Me.RBDaily.TabStop = True
        Me.RBDaily.Text = "&Daily"
        Me.RBDaily.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CMBPeriod)
        Me.GroupBox1.Controls.Add(Me.CMBNb)
        Me.GroupBox1.Controls.Add(Me.EndPeriod)
        Me.GroupBox1.Controls.Add(Me.StartPeriod)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.RBPLast)
        Me.GroupBox1.Controls.Add(Me.RBPFrom)
        Me.GroupBox1.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.ForeColor = System.Drawing.Color.White
        Me.GroupBox1.Location = New System.Drawing.Point(6, 22)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(272, 67)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Period"
        '
        'CMBPeriod
        '
        Me.CMBPeriod.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.CMBPeriod.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMBPeriod.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMBPeriod.ForeColor = System.Drawing.Color.White
        Me.CMBPeriod.FormattingEnabled = True
        Me.CMBPeriod.Location = New System.Drawing.Point(117, 14)
        Me.CMBPeriod.Name = "CMBPeriod"
        Me.CMBPeriod.Size = New System.Drawing.Size(87, 22)
        Me.CMBPeriod.TabIndex = 2
        '
        'CMBNb
        '
        Me.CMBNb.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.CMBNb.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMBNb.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMBNb.ForeColor = System.Drawing.Color.White
        Me.CMBNb.FormattingEnabled = True
        Me.CMBNb.Location = New System.Drawing.Point(69, 14)
        Me.CMBNb.Name = "CMBNb"
        Me.CMBNb.Size = New System.Drawing.Size(42, 22)
        Me.CMBNb.TabIndex = 1
        '
        'EndPeriod
        '
        Me.EndPeriod.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.EndPeriod.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.EndPeriod.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EndPeriod.ForeColor = System.Drawing.Color.White
        Me.EndPeriod.Location = New System.Drawing.Point(180, 40)
        Me.EndPeriod.Name = "EndPeriod"
        Me.EndPeriod.Size = New System.Drawing.Size(81, 22)
        Me.EndPeriod.TabIndex = 6
        '
        'StartPeriod
        '
        Me.StartPeriod.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.StartPeriod.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.StartPeriod.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StartPeriod.ForeColor = System.Drawing.Color.White
        Me.StartPeriod.Location = New System.Drawing.Point(68, 41)
        Me.StartPeriod.Name = "StartPeriod"
        Me.StartPeriod.Size = New System.Drawing.Size(81, 22)
        Me.StartPeriod.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(153, 46)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(19, 14)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "To"
        '
        'RBPLast
        '
        Me.RBPLast.AutoSize = True
        Me.RBPLast.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBPLast.Location = New System.Drawing.Point(7, 21)
        Me.RBPLast.Name = "RBPLast"
        Me.RBPLast.Size = New System.Drawing.Size(47, 18)
        Me.RBPLast.TabIndex = 0
        Me.RBPLast.TabStop = True
        Me.RBPLast.Text = "&Last"
        Me.RBPLast.UseVisualStyleBackColor = True
        '
        'RBPFrom
        '
        Me.RBPFrom.AutoSize = True
        Me.RBPFrom.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBPFrom.Location = New System.Drawing.Point(7, 44)
        Me.RBPFrom.Name = "RBPFrom"
        Me.RBPFrom.Size = New System.Drawing.Size(52, 18)
        Me.RBPFrom.TabIndex = 3
        Me.RBPFrom.TabStop = True
        Me.RBPFrom.Text = "&From"
        Me.RBPFrom.UseVisualStyleBackColor = True
        '
        'GBTSPoint
        '
        Me.GBTSPoint.Controls.Add(Me.GroupBox5)
        Me.GBTSPoint.Controls.Add(Me.GroupBox4)
        Me.GBTSPoint.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GBTSPoint.ForeColor = System.Drawing.Color.White
        Me.GBTSPoint.Location = New System.Drawing.Point(34, 12)
        Me.GBTSPoint.Name = "GBTSPoint"
        Me.GBTSPoint.Size = New System.Drawing.Size(440, 103)
        Me.GBTSPoint.TabIndex = 1
        Me.GBTSPoint.TabStop = False
        Me.GBTSPoint.Text = "Time Series Single Point"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.CMBTSPointNb)
        Me.GroupBox5.Controls.Add(Me.CMBTSPointPeriod)
        Me.GroupBox5.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox5.ForeColor = System.Drawing.Color.White
        Me.GroupBox5.Location = New System.Drawing.Point(215, 23)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(221, 71)
        Me.GroupBox5.TabIndex = 1
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "2 - Back Period"
        '
        'CMBTSPointNb
        '
        Me.CMBTSPointNb.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.CMBTSPointNb.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMBTSPointNb.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMBTSPointNb.ForeColor = System.Drawing.Color.White
        Me.CMBTSPointNb.FormattingEnabled = True
        Me.CMBTSPointNb.Location = New System.Drawing.Point(14, 28)
        Me.CMBTSPointNb.Name = "CMBTSPointNb"
        Me.CMBTSPointNb.Size = New System.Drawing.Size(48, 22)
        Me.CMBTSPointNb.TabIndex = 0
        '
        'CMBTSPointPeriod
        '
        Me.CMBTSPointPeriod.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.CMBTSPointPeriod.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMBTSPointPeriod.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMBTSPointPeriod.ForeColor = System.Drawing.Color.White
        Me.CMBTSPointPeriod.FormattingEnabled = True
        Me.CMBTSPointPeriod.Location = New System.Drawing.Point(68, 28)
        Me.CMBTSPointPeriod.Name = "CMBTSPointPeriod"
        Me.CMBTSPointPeriod.Size = New System.Drawing.Size(142, 22)
        Me.CMBTSPointPeriod.TabIndex = 1
        Me.CMBTSPointPeriod.Text = "Select a Back Period"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.LBLManDate)
        Me.GroupBox4.Controls.Add(Me.CMBTSPointRef)
        Me.GroupBox4.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox4.ForeColor = System.Drawing.Color.White
        Me.GroupBox4.Location = New System.Drawing.Point(7, 23)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(202, 71)
        Me.GroupBox4.TabIndex = 0
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "1 - Reference Date"
        '
        'LBLManDate
        '
        Me.LBLManDate.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LBLManDate.ForeColor = System.Drawing.Color.White
        Me.LBLManDate.Location = New System.Drawing.Point(7, 49)
        Me.LBLManDate.Name = "LBLManDate"
        Me.LBLManDate.Size = New System.Drawing.Size(180, 13)
        Me.LBLManDate.TabIndex = 1
        Me.LBLManDate.Text = "Label2"
        Me.LBLManDate.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LBLManDate.Visible = False
        '
        'CMBTSPointRef
        '
        Me.CMBTSPointRef.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.CMBTSPointRef.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMBTSPointRef.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMBTSPointRef.ForeColor = System.Drawing.Color.White
        Me.CMBTSPointRef.FormattingEnabled = True
        Me.CMBTSPointRef.Location = New System.Drawing.Point(7, 21)
        Me.CMBTSPointRef.Name = "CMBTSPointRef"
        Me.CMBTSPointRef.Size = New System.Drawing.Size(180, 22)
        Me.CMBTSPointRef.TabIndex = 0
        Me.CMBTSPointRef.Text = "Select a Reference Date"
        '
        'RBTSRange
        '
        Me.RBTSRange.AutoSize = True
        Me.RBTSRange.Location = New System.Drawing.Point(14, 121)
        Me.RBTSRange.Name = "RBTSRange"
        Me.RBTSRange.Size = New System.Drawing.Size(14, 13)
        Me.RBTSRange.TabIndex = 2
        Me.RBTSRange.TabStop = True
        Me.RBTSRange.UseVisualStyleBackColor = True
        '
        'RBTSPoint
        '
        Me.RBTSPoint.AutoSize = True
        Me.RBTSPoint.Location = New System.Drawing.Point(13, 12)
        Me.RBTSPoint.Name = "RBTSPoint"
        Me.RBTSPoint.Size = New System.Drawing.Size(14, 13)
        Me.RBTSPoint.TabIndex = 0
        Me.RBTSPoint.TabStop = True
        Me.RBTSPoint.UseVisualStyleBackColor = True
        '
        'cmdok
        '
        Me.cmdok.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdok.Enabled = False
        Me.cmdok.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdok.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdok.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdok.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdok.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdok.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdok.Location = New System.Drawing.Point(386, 299)
        Me.cmdok.Name = "cmdok"
        Me.cmdok.Size = New System.Drawing.Size(88, 35)
        Me.cmdok.TabIndex = 4
        Me.cmdok.Text = "&Ok"
        Me.cmdok.UseVisualStyleBackColor = False
        '
        'txtkey
        '
        Me.txtkey.Location = New System.Drawing.Point(395, 325)
        Me.txtkey.Name = "txtkey"
        Me.txtkey.Size = New System.Drawing.Size(83, 21)
        Me.txtkey.TabIndex = 5
        Me.txtkey.Visible = False
        '
        'ManDate
        '
        Me.ManDate.Location = New System.Drawing.Point(395, 299)
        Me.ManDate.Name = "ManDate"
        Me.ManDate.Size = New System.Drawing.Size(83, 21)
        Me.ManDate.TabIndex = 6
        Me.ManDate.Visible = False
        '
        'CmdCancel
        '
        Me.CmdCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdCancel.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CmdCancel.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CmdCancel.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CmdCancel.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdCancel.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdCancel.Location = New System.Drawing.Point(292, 299)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.Size = New System.Drawing.Size(88, 35)
        Me.CmdCancel.TabIndex = 5
        Me.CmdCancel.Text = "&Cancel"
        Me.CmdCancel.UseVisualStyleBackColor = False
        '
        'FormDataParameter
        '
        Me.AcceptButton = Me.cmdok
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(2, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.CancelButton = Me.CmdCancel
        Me.ClientSize = New System.Drawing.Size(490, 341)
        Me.Controls.Add(Me.cmdok)
        Me.Controls.Add(Me.CmdCancel)
        Me.Controls.Add(Me.ManDate)
        Me.Controls.Add(Me.txtkey)
        Me.Controls.Add(Me.RBTSPoint)
        Me.Controls.Add(Me.RBTSRange)
        Me.Controls.Add(Me.GBTSPoint)
        Me.Controls.Add(Me.GBTSRange)
        Me.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormDataParameter"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Historical Data Parameters"
        Me.GBTSRange.ResumeLayout(False)
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GBTSPoint.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GBTSRange As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents EndPeriod As System.Windows.Forms.TextBox
    Friend WithEvents StartPeriod As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents RBPLast As System.Windows.Forms.RadioButton
    Friend WithEvents RBPFrom As System.Windows.Forms.RadioButton
    Friend WithEvents GBTSPoint As System.Windows.Forms.GroupBox
    Friend WithEvents RBTSRange As System.Windows.Forms.RadioButton
    Friend WithEvents RBTSPoint As System.Windows.Forms.RadioButton
    Friend WithEvents RBSortRight As System.Windows.Forms.RadioButton
    Friend WithEvents RBSortLeft As System.Windows.Forms.RadioButton
    Friend WithEvents RBAnnual As System.Windows.Forms.RadioButton
    Friend WithEvents RBQuarterly As System.Windows.Forms.RadioButton
    Friend WithEvents RBMonthly As System.Windows.Forms.RadioButton
    Friend WithEvents RBWeekly As System.Windows.Forms.RadioButton
    Friend WithEvents RBDaily As System.Windows.Forms.RadioButton
    Friend WithEvents CMBPeriod As System.Windows.Forms.ComboBox
    Friend WithEvents CMBNb As System.Windows.Forms.ComboBox
    Friend WithEvents cmdok As System.Windows.Forms.Button
    Friend WithEvents txtkey As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents CMBTSPointRef As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents CMBTSPointNb As System.Windows.Forms.ComboBox
    Friend WithEvents CMBTSPointPeriod As System.Windows.Forms.ComboBox
    Friend WithEvents ManDate As System.Windows.Forms.TextBox
    Friend WithEvents LBLManDate As System.Windows.Forms.Label
    Friend WithEvents CmdCancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox6 As Windows.Forms.GroupBox
    Friend WithEvents RBRolling As Windows.Forms.RadioButton
    Friend WithEvents RBEndOfPeriod As Windows.Forms.RadioButton
End Class
