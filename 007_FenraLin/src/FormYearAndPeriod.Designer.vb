<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormYearAndPeriod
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormYearAndPeriod))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.cmbSelectType = New System.Windows.Forms.ComboBox
        Me.GBAnnual = New System.Windows.Forms.GroupBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.cBLastNbYears = New System.Windows.Forms.ComboBox
        Me.cBLastNbYearsGlob = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.CMBAEndYear = New System.Windows.Forms.ComboBox
        Me.CMBAStartYear = New System.Windows.Forms.ComboBox
        Me.RBA3 = New System.Windows.Forms.RadioButton
        Me.RBA2 = New System.Windows.Forms.RadioButton
        Me.RBA1 = New System.Windows.Forms.RadioButton
        Me.GBInterim = New System.Windows.Forms.GroupBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.cBOutputColumn = New System.Windows.Forms.ComboBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.cBAsReportedNb = New System.Windows.Forms.ComboBox
        Me.RBI3 = New System.Windows.Forms.RadioButton
        Me.Label4 = New System.Windows.Forms.Label
        Me.cBLastNbReportsGlob = New System.Windows.Forms.ComboBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.cBEndPeriod = New System.Windows.Forms.ComboBox
        Me.cBStartPeriod = New System.Windows.Forms.ComboBox
        Me.RBI2 = New System.Windows.Forms.RadioButton
        Me.RBI1 = New System.Windows.Forms.RadioButton
        Me.cmdcancel = New System.Windows.Forms.Button
        Me.cmdok = New System.Windows.Forms.Button
        Me.txtkey = New System.Windows.Forms.TextBox
        Me.DateTimePicker1 = New System.Windows.Forms.DateTimePicker
        Me.GBLtm = New System.Windows.Forms.GroupBox
        Me.GroupBox1.SuspendLayout()
        Me.GBAnnual.SuspendLayout()
        Me.GBInterim.SuspendLayout()
        Me.GBLtm.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmbSelectType)
        Me.GroupBox1.Controls.Add(Me.GBAnnual)
        Me.GroupBox1.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.ForeColor = System.Drawing.Color.White
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(407, 185)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Period Settings for Fundamentals Data"
        '
        'cmbSelectType
        '
        Me.cmbSelectType.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.cmbSelectType.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbSelectType.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbSelectType.ForeColor = System.Drawing.Color.White
        Me.cmbSelectType.FormattingEnabled = True
        Me.cmbSelectType.Location = New System.Drawing.Point(104, 22)
        Me.cmbSelectType.Name = "cmbSelectType"
        Me.cmbSelectType.Size = New System.Drawing.Size(192, 22)
        Me.cmbSelectType.TabIndex = 2
        '
        'GBAnnual
        '
        Me.GBAnnual.Controls.Add(Me.Label3)
        Me.GBAnnual.Controls.Add(Me.Label2)
        Me.GBAnnual.Controls.Add(Me.cBLastNbYears)
        Me.GBAnnual.Controls.Add(Me.cBLastNbYearsGlob)
        Me.GBAnnual.Controls.Add(Me.Label1)
        Me.GBAnnual.Controls.Add(Me.CMBAEndYear)
        Me.GBAnnual.Controls.Add(Me.CMBAStartYear)
        Me.GBAnnual.Controls.Add(Me.RBA3)
        Me.GBAnnual.Controls.Add(Me.RBA2)
        Me.GBAnnual.Controls.Add(Me.RBA1)
        Me.GBAnnual.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GBAnnual.ForeColor = System.Drawing.Color.White
        Me.GBAnnual.Location = New System.Drawing.Point(8, 55)
        Me.GBAnnual.Name = "GBAnnual"
        Me.GBAnnual.Size = New System.Drawing.Size(393, 124)
        Me.GBAnnual.TabIndex = 1
        Me.GBAnnual.TabStop = False
        Me.GBAnnual.Text = "Annual"
        Me.GBAnnual.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.White
        Me.Label3.Location = New System.Drawing.Point(148, 99)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(216, 14)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Years available (company by company)"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(148, 63)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(236, 14)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Years available (global for all companies)"
        '
        'cBLastNbYears
        '
        Me.cBLastNbYears.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.cBLastNbYears.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cBLastNbYears.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cBLastNbYears.ForeColor = System.Drawing.Color.White
        Me.cBLastNbYears.FormattingEnabled = True
        Me.cBLastNbYears.Location = New System.Drawing.Point(82, 91)
        Me.cBLastNbYears.Name = "cBLastNbYears"
        Me.cBLastNbYears.Size = New System.Drawing.Size(60, 22)
        Me.cBLastNbYears.TabIndex = 8
        '
        'cBLastNbYearsGlob
        '
        Me.cBLastNbYearsGlob.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.cBLastNbYearsGlob.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cBLastNbYearsGlob.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cBLastNbYearsGlob.ForeColor = System.Drawing.Color.White
        Me.cBLastNbYearsGlob.FormattingEnabled = True
        Me.cBLastNbYearsGlob.Location = New System.Drawing.Point(82, 55)
        Me.cBLastNbYearsGlob.Name = "cBLastNbYearsGlob"
        Me.cBLastNbYearsGlob.Size = New System.Drawing.Size(60, 22)
        Me.cBLastNbYearsGlob.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(148, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(19, 14)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "To"
        '
        'CMBAEndYear
        '
        Me.CMBAEndYear.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.CMBAEndYear.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMBAEndYear.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMBAEndYear.ForeColor = System.Drawing.Color.White
        Me.CMBAEndYear.FormattingEnabled = True
        Me.CMBAEndYear.Location = New System.Drawing.Point(173, 20)
        Me.CMBAEndYear.Name = "CMBAEndYear"
        Me.CMBAEndYear.Size = New System.Drawing.Size(60, 22)
        Me.CMBAEndYear.TabIndex = 3
        '
        'CMBAStartYear
        '
        Me.CMBAStartYear.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.CMBAStartYear.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMBAStartYear.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMBAStartYear.ForeColor = System.Drawing.Color.White
        Me.CMBAStartYear.FormattingEnabled = True
        Me.CMBAStartYear.Location = New System.Drawing.Point(82, 20)
        Me.CMBAStartYear.Name = "CMBAStartYear"
        Me.CMBAStartYear.Size = New System.Drawing.Size(60, 22)
        Me.CMBAStartYear.TabIndex = 1
        '
        'RBA3
        '
        Me.RBA3.AutoSize = True
        Me.RBA3.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBA3.ForeColor = System.Drawing.Color.White
        Me.RBA3.Location = New System.Drawing.Point(16, 95)
        Me.RBA3.Name = "RBA3"
        Me.RBA3.Size = New System.Drawing.Size(47, 18)
        Me.RBA3.TabIndex = 7
        Me.RBA3.TabStop = True
        Me.RBA3.Text = "&Last"
        Me.RBA3.UseVisualStyleBackColor = True
        '
        'RBA2
        '
        Me.RBA2.AutoSize = True
        Me.RBA2.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBA2.ForeColor = System.Drawing.Color.White
        Me.RBA2.Location = New System.Drawing.Point(16, 61)
        Me.RBA2.Name = "RBA2"
        Me.RBA2.Size = New System.Drawing.Size(47, 18)
        Me.RBA2.TabIndex = 4
        Me.RBA2.TabStop = True
        Me.RBA2.Text = "&Last"
        Me.RBA2.UseVisualStyleBackColor = True
        '
        'RBA1
        '
        Me.RBA1.AutoSize = True
        Me.RBA1.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBA1.ForeColor = System.Drawing.Color.White
        Me.RBA1.Location = New System.Drawing.Point(16, 24)
        Me.RBA1.Name = "RBA1"
        Me.RBA1.Size = New System.Drawing.Size(52, 18)
        Me.RBA1.TabIndex = 0
        Me.RBA1.TabStop = True
        Me.RBA1.Text = "&From"
        Me.RBA1.UseVisualStyleBackColor = True
        '
        'GBInterim
        '
        Me.GBInterim.Controls.Add(Me.Label7)
        Me.GBInterim.Controls.Add(Me.cBOutputColumn)
        Me.GBInterim.Controls.Add(Me.Label6)
        Me.GBInterim.Controls.Add(Me.cBAsReportedNb)
        Me.GBInterim.Controls.Add(Me.RBI3)
        Me.GBInterim.Controls.Add(Me.Label4)
        Me.GBInterim.Controls.Add(Me.cBLastNbReportsGlob)
        Me.GBInterim.Controls.Add(Me.Label5)
        Me.GBInterim.Controls.Add(Me.cBEndPeriod)
        Me.GBInterim.Controls.Add(Me.cBStartPeriod)
        Me.GBInterim.Controls.Add(Me.RBI2)
        Me.GBInterim.Controls.Add(Me.RBI1)
        Me.GBInterim.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GBInterim.ForeColor = System.Drawing.Color.White
        Me.GBInterim.Location = New System.Drawing.Point(436, 22)
        Me.GBInterim.Name = "GBInterim"
        Me.GBInterim.Size = New System.Drawing.Size(393, 124)
        Me.GBInterim.TabIndex = 3
        Me.GBInterim.TabStop = False
        Me.GBInterim.Text = "Interim (Calendar Periods)"
        Me.GBInterim.Visible = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.White
        Me.Label7.Location = New System.Drawing.Point(308, 35)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(48, 14)
        Me.Label7.TabIndex = 10
        Me.Label7.Text = "Periods"
        '
        'cBOutputColumn
        '
        Me.cBOutputColumn.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.cBOutputColumn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cBOutputColumn.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cBOutputColumn.ForeColor = System.Drawing.Color.White
        Me.cBOutputColumn.FormattingEnabled = True
        Me.cBOutputColumn.Location = New System.Drawing.Point(286, 54)
        Me.cBOutputColumn.Name = "cBOutputColumn"
        Me.cBOutputColumn.Size = New System.Drawing.Size(98, 22)
        Me.cBOutputColumn.TabIndex = 11
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.White
        Me.Label6.Location = New System.Drawing.Point(148, 98)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(189, 14)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "Reports by company (as reported)"
        '
        'cBAsReportedNb
        '
        Me.cBAsReportedNb.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.cBAsReportedNb.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cBAsReportedNb.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cBAsReportedNb.ForeColor = System.Drawing.Color.White
        Me.cBAsReportedNb.FormattingEnabled = True
        Me.cBAsReportedNb.Location = New System.Drawing.Point(82, 90)
        Me.cBAsReportedNb.Name = "cBAsReportedNb"
        Me.cBAsReportedNb.Size = New System.Drawing.Size(60, 22)
        Me.cBAsReportedNb.TabIndex = 8
        '
        'RBI3
        '
        Me.RBI3.AutoSize = True
        Me.RBI3.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBI3.ForeColor = System.Drawing.Color.White
        Me.RBI3.Location = New System.Drawing.Point(16, 94)
        Me.RBI3.Name = "RBI3"
        Me.RBI3.Size = New System.Drawing.Size(47, 18)
        Me.RBI3.TabIndex = 7
        Me.RBI3.TabStop = True
        Me.RBI3.Text = "&Last"
        Me.RBI3.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.White
        Me.Label4.Location = New System.Drawing.Point(148, 62)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(48, 14)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Periods"
        '
        'cBLastNbReportsGlob
        '
        Me.cBLastNbReportsGlob.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.cBLastNbReportsGlob.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cBLastNbReportsGlob.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cBLastNbReportsGlob.ForeColor = System.Drawing.Color.White
        Me.cBLastNbReportsGlob.FormattingEnabled = True
        Me.cBLastNbReportsGlob.Location = New System.Drawing.Point(82, 54)
        Me.cBLastNbReportsGlob.Name = "cBLastNbReportsGlob"
        Me.cBLastNbReportsGlob.Size = New System.Drawing.Size(60, 22)
        Me.cBLastNbReportsGlob.TabIndex = 5
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.White
        Me.Label5.Location = New System.Drawing.Point(168, 24)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(19, 14)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "To"
        '
        'cBEndPeriod
        '
        Me.cBEndPeriod.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.cBEndPeriod.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cBEndPeriod.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cBEndPeriod.ForeColor = System.Drawing.Color.White
        Me.cBEndPeriod.FormattingEnabled = True
        Me.cBEndPeriod.Location = New System.Drawing.Point(194, 20)
        Me.cBEndPeriod.Name = "cBEndPeriod"
        Me.cBEndPeriod.Size = New System.Drawing.Size(80, 22)
        Me.cBEndPeriod.TabIndex = 3
        '
        'cBStartPeriod
        '
        Me.cBStartPeriod.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.cBStartPeriod.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cBStartPeriod.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cBStartPeriod.ForeColor = System.Drawing.Color.White
        Me.cBStartPeriod.FormattingEnabled = True
        Me.cBStartPeriod.Location = New System.Drawing.Point(82, 20)
        Me.cBStartPeriod.Name = "cBStartPeriod"
        Me.cBStartPeriod.Size = New System.Drawing.Size(80, 22)
        Me.cBStartPeriod.TabIndex = 1
        '
        'RBI2
        '
        Me.RBI2.AutoSize = True
        Me.RBI2.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBI2.ForeColor = System.Drawing.Color.White
        Me.RBI2.Location = New System.Drawing.Point(16, 58)
        Me.RBI2.Name = "RBI2"
        Me.RBI2.Size = New System.Drawing.Size(47, 18)
        Me.RBI2.TabIndex = 4
        Me.RBI2.TabStop = True
        Me.RBI2.Text = "&Last"
        Me.RBI2.UseVisualStyleBackColor = True
        '
        'RBI1
        '
        Me.RBI1.AutoSize = True
        Me.RBI1.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBI1.ForeColor = System.Drawing.Color.White
        Me.RBI1.Location = New System.Drawing.Point(16, 24)
        Me.RBI1.Name = "RBI1"
        Me.RBI1.Size = New System.Drawing.Size(52, 18)
        Me.RBI1.TabIndex = 0
        Me.RBI1.TabStop = True
        Me.RBI1.Text = "&From"
        Me.RBI1.UseVisualStyleBackColor = True
        '
        'cmdcancel
        '
        Me.cmdcancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdcancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdcancel.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdcancel.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdcancel.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdcancel.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdcancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdcancel.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdcancel.ForeColor = System.Drawing.Color.Black
        Me.cmdcancel.Location = New System.Drawing.Point(237, 203)
        Me.cmdcancel.Name = "cmdcancel"
        Me.cmdcancel.Size = New System.Drawing.Size(88, 35)
        Me.cmdcancel.TabIndex = 2
        Me.cmdcancel.Text = "&Cancel"
        Me.cmdcancel.UseVisualStyleBackColor = False
        '
        'cmdok
        '
        Me.cmdok.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdok.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdok.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdok.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdok.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdok.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdok.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdok.ForeColor = System.Drawing.Color.Black
        Me.cmdok.Location = New System.Drawing.Point(331, 203)
        Me.cmdok.Name = "cmdok"
        Me.cmdok.Size = New System.Drawing.Size(88, 35)
        Me.cmdok.TabIndex = 1
        Me.cmdok.Text = "&Ok"
        Me.cmdok.UseVisualStyleBackColor = False
        '
        'txtkey
        '
        Me.txtkey.ForeColor = System.Drawing.Color.White
        Me.txtkey.Location = New System.Drawing.Point(106, 217)
        Me.txtkey.Name = "txtkey"
        Me.txtkey.Size = New System.Drawing.Size(83, 21)
        Me.txtkey.TabIndex = 3
        Me.txtkey.Visible = False
        '
        'DateTimePicker1
        '
        Me.DateTimePicker1.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DateTimePicker1.Location = New System.Drawing.Point(96, 46)
        Me.DateTimePicker1.Name = "DateTimePicker1"
        Me.DateTimePicker1.Size = New System.Drawing.Size(200, 22)
        Me.DateTimePicker1.TabIndex = 12
        '
        'GBLtm
        '
        Me.GBLtm.Controls.Add(Me.DateTimePicker1)
        Me.GBLtm.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GBLtm.ForeColor = System.Drawing.Color.White
        Me.GBLtm.Location = New System.Drawing.Point(436, 152)
        Me.GBLtm.Name = "GBLtm"
        Me.GBLtm.Size = New System.Drawing.Size(393, 124)
        Me.GBLtm.TabIndex = 12
        Me.GBLtm.TabStop = False
        Me.GBLtm.Text = "LTM"
        Me.GBLtm.Visible = False
        '
        'FormYearAndPeriod
        '
        Me.AcceptButton = Me.cmdok
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(2, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.CancelButton = Me.cmdcancel
        Me.ClientSize = New System.Drawing.Size(427, 249)
        Me.Controls.Add(Me.GBLtm)
        Me.Controls.Add(Me.GBInterim)
        Me.Controls.Add(Me.cmdcancel)
        Me.Controls.Add(Me.txtkey)
        Me.Controls.Add(Me.cmdok)
        Me.Controls.Add(Me.GroupBox1)
        Me.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormYearAndPeriod"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Reference Data Parameters"
        Me.GroupBox1.ResumeLayout(False)
        Me.GBAnnual.ResumeLayout(False)
        Me.GBAnnual.PerformLayout()
        Me.GBInterim.ResumeLayout(False)
        Me.GBInterim.PerformLayout()
        Me.GBLtm.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GBInterim As System.Windows.Forms.GroupBox
    Friend WithEvents GBAnnual As System.Windows.Forms.GroupBox
    Friend WithEvents RBA3 As System.Windows.Forms.RadioButton
    Friend WithEvents RBA2 As System.Windows.Forms.RadioButton
    Friend WithEvents RBA1 As System.Windows.Forms.RadioButton
    Friend WithEvents CMBAEndYear As System.Windows.Forms.ComboBox
    Friend WithEvents CMBAStartYear As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cBLastNbYears As System.Windows.Forms.ComboBox
    Friend WithEvents cBLastNbYearsGlob As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdcancel As System.Windows.Forms.Button
    Friend WithEvents cmdok As System.Windows.Forms.Button
    Friend WithEvents txtkey As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cBLastNbReportsGlob As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cBEndPeriod As System.Windows.Forms.ComboBox
    Friend WithEvents cBStartPeriod As System.Windows.Forms.ComboBox
    Friend WithEvents RBI2 As System.Windows.Forms.RadioButton
    Friend WithEvents RBI1 As System.Windows.Forms.RadioButton
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cBAsReportedNb As System.Windows.Forms.ComboBox
    Friend WithEvents RBI3 As System.Windows.Forms.RadioButton
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cBOutputColumn As System.Windows.Forms.ComboBox
    Friend WithEvents cmbSelectType As System.Windows.Forms.ComboBox
    Friend WithEvents DateTimePicker1 As System.Windows.Forms.DateTimePicker
    Friend WithEvents GBLtm As System.Windows.Forms.GroupBox

End Class
