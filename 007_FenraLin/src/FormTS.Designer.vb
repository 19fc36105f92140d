<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormTS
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormTS))
        Me.CMDOk = New System.Windows.Forms.Button()
        Me.CMDCancel = New System.Windows.Forms.Button()
        Me.GBType = New System.Windows.Forms.GroupBox()
        Me.RbTGP = New System.Windows.Forms.RadioButton()
        Me.RBEstSP = New System.Windows.Forms.RadioButton()
        Me.RBEtb = New System.Windows.Forms.RadioButton()
        Me.RBDiv = New System.Windows.Forms.RadioButton()
        Me.RBMcap = New System.Windows.Forms.RadioButton()
        Me.RBQuo = New System.Windows.Forms.RadioButton()
        Me.GBFields = New System.Windows.Forms.GroupBox()
        Me.lblInfos = New System.Windows.Forms.Label()
        Me.RBNA = New System.Windows.Forms.RadioButton()
        Me.RBFA = New System.Windows.Forms.RadioButton()
        Me.RBBA = New System.Windows.Forms.RadioButton()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.RBSortDesc = New System.Windows.Forms.RadioButton()
        Me.RBSortAsc = New System.Windows.Forms.RadioButton()
        Me.GBFrequency = New System.Windows.Forms.GroupBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.RBDailyRebased = New System.Windows.Forms.RadioButton()
        Me.RBAnnual = New System.Windows.Forms.RadioButton()
        Me.RBQuarterly = New System.Windows.Forms.RadioButton()
        Me.RBMonthly = New System.Windows.Forms.RadioButton()
        Me.RBWeekly = New System.Windows.Forms.RadioButton()
        Me.RBDaily = New System.Windows.Forms.RadioButton()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.RBFull = New System.Windows.Forms.RadioButton()
        Me.CMBPeriod = New System.Windows.Forms.ComboBox()
        Me.CMBNb = New System.Windows.Forms.ComboBox()
        Me.TSEndPeriod = New System.Windows.Forms.TextBox()
        Me.TSStartPeriod = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.RBPLast = New System.Windows.Forms.RadioButton()
        Me.RBPFrom = New System.Windows.Forms.RadioButton()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtNAValue = New System.Windows.Forms.TextBox()
        Me.RBHeaderN = New System.Windows.Forms.RadioButton()
        Me.RBHeaderY = New System.Windows.Forms.RadioButton()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.RBCurrUSD = New System.Windows.Forms.RadioButton()
        Me.RBCurrEUR = New System.Windows.Forms.RadioButton()
        Me.RBCurrLOCAL = New System.Windows.Forms.RadioButton()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.GroupBox10 = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblCountCol = New System.Windows.Forms.Label()
        Me.RBMultiHorizontal = New System.Windows.Forms.RadioButton()
        Me.RBMultiVertical = New System.Windows.Forms.RadioButton()
        Me.TSBackDays = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.ChkConvertGBXGBP = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GBType.SuspendLayout()
        Me.GBFields.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GBFrequency.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.GroupBox10.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CMDOk
        '
        Me.CMDOk.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CMDOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.CMDOk.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CMDOk.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CMDOk.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CMDOk.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CMDOk.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMDOk.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMDOk.ForeColor = System.Drawing.Color.Black
        Me.CMDOk.Location = New System.Drawing.Point(574, 427)
        Me.CMDOk.Name = "CMDOk"
        Me.CMDOk.Size = New System.Drawing.Size(88, 35)
        Me.CMDOk.TabIndex = 11
        Me.CMDOk.Text = "&Ok"
        Me.CMDOk.UseVisualStyleBackColor = False
        '
        'CMDCancel
        '
        Me.CMDCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CMDCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CMDCancel.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CMDCancel.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CMDCancel.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CMDCancel.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CMDCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMDCancel.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMDCancel.ForeColor = System.Drawing.Color.Black
        Me.CMDCancel.Location = New System.Drawing.Point(480, 427)
        Me.CMDCancel.Name = "CMDCancel"
        Me.CMDCancel.Size = New System.Drawing.Size(88, 35)
        Me.CMDCancel.TabIndex = 12
        Me.CMDCancel.Text = "&Cancel"
        Me.CMDCancel.UseVisualStyleBackColor = False
        '
        'GBType
        '
        Me.GBType.Controls.Add(Me.RbTGP)
        Me.GBType.Controls.Add(Me.RBEstSP)
        Me.GBType.Controls.Add(Me.RBEtb)
        Me.GBType.Controls.Add(Me.RBDiv)
        Me.GBType.Controls.Add(Me.RBMcap)
        Me.GBType.Controls.Add(Me.RBQuo)
        Me.GBType.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GBType.ForeColor = System.Drawing.Color.White
        Me.GBType.Location = New System.Drawing.Point(12, 28)
        Me.GBType.Name = "GBType"
        Me.GBType.Size = New System.Drawing.Size(195, 116)
        Me.GBType.TabIndex = 4
        Me.GBType.TabStop = False
        Me.GBType.Text = "Data Type"
        '
        'RbTGP
        '
        Me.RbTGP.AutoSize = True
        Me.RbTGP.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RbTGP.Location = New System.Drawing.Point(103, 20)
        Me.RbTGP.Name = "RbTGP"
        Me.RbTGP.Size = New System.Drawing.Size(87, 18)
        Me.RbTGP.TabIndex = 6
        Me.RbTGP.Text = "Target Price"
        Me.RbTGP.UseVisualStyleBackColor = True
        '
        'RBEstSP
        '
        Me.RBEstSP.AutoSize = True
        Me.RBEstSP.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBEstSP.Location = New System.Drawing.Point(7, 89)
        Me.RBEstSP.Name = "RBEstSP"
        Me.RBEstSP.Size = New System.Drawing.Size(101, 18)
        Me.RBEstSP.TabIndex = 5
        Me.RBEstSP.Text = "Estimates &S&&P"
        Me.RBEstSP.UseVisualStyleBackColor = True
        '
        'RBEtb
        '
        Me.RBEtb.AutoSize = True
        Me.RBEtb.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBEtb.Location = New System.Drawing.Point(139, 66)
        Me.RBEtb.Name = "RBEtb"
        Me.RBEtb.Size = New System.Drawing.Size(43, 18)
        Me.RBEtb.TabIndex = 4
        Me.RBEtb.Text = "ETA"
        Me.RBEtb.UseVisualStyleBackColor = True
        Me.RBEtb.Visible = False
        '
        'RBDiv
        '
        Me.RBDiv.AutoSize = True
        Me.RBDiv.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBDiv.Location = New System.Drawing.Point(7, 66)
        Me.RBDiv.Name = "RBDiv"
        Me.RBDiv.Size = New System.Drawing.Size(74, 18)
        Me.RBDiv.TabIndex = 2
        Me.RBDiv.Text = "&Dividend"
        Me.RBDiv.UseVisualStyleBackColor = True
        '
        'RBMcap
        '
        Me.RBMcap.AutoSize = True
        Me.RBMcap.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBMcap.Location = New System.Drawing.Point(7, 43)
        Me.RBMcap.Name = "RBMcap"
        Me.RBMcap.Size = New System.Drawing.Size(143, 18)
        Me.RBMcap.TabIndex = 1
        Me.RBMcap.Text = "&Market Capitalisation"
        Me.RBMcap.UseVisualStyleBackColor = True
        '
        'RBQuo
        '
        Me.RBQuo.AutoSize = True
        Me.RBQuo.Checked = True
        Me.RBQuo.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBQuo.Location = New System.Drawing.Point(7, 20)
        Me.RBQuo.Name = "RBQuo"
        Me.RBQuo.Size = New System.Drawing.Size(64, 18)
        Me.RBQuo.TabIndex = 0
        Me.RBQuo.TabStop = True
        Me.RBQuo.Text = "&Quotes"
        Me.RBQuo.UseVisualStyleBackColor = True
        '
        'GBFields
        '
        Me.GBFields.Controls.Add(Me.lblInfos)
        Me.GBFields.Controls.Add(Me.RBNA)
        Me.GBFields.Controls.Add(Me.RBFA)
        Me.GBFields.Controls.Add(Me.RBBA)
        Me.GBFields.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GBFields.ForeColor = System.Drawing.Color.White
        Me.GBFields.Location = New System.Drawing.Point(213, 28)
        Me.GBFields.Name = "GBFields"
        Me.GBFields.Size = New System.Drawing.Size(449, 116)
        Me.GBFields.TabIndex = 5
        Me.GBFields.TabStop = False
        Me.GBFields.Text = "Data Fields"
        '
        'lblInfos
        '
        Me.lblInfos.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfos.Location = New System.Drawing.Point(206, 17)
        Me.lblInfos.Name = "lblInfos"
        Me.lblInfos.Size = New System.Drawing.Size(237, 89)
        Me.lblInfos.TabIndex = 4
        Me.lblInfos.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'RBNA
        '
        Me.RBNA.AutoSize = True
        Me.RBNA.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBNA.Location = New System.Drawing.Point(11, 80)
        Me.RBNA.Name = "RBNA"
        Me.RBNA.Size = New System.Drawing.Size(159, 18)
        Me.RBNA.TabIndex = 2
        Me.RBNA.Text = "Basic Non Adjusted Data"
        Me.RBNA.UseVisualStyleBackColor = True
        '
        'RBFA
        '
        Me.RBFA.AutoSize = True
        Me.RBFA.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBFA.Location = New System.Drawing.Point(11, 57)
        Me.RBFA.Name = "RBFA"
        Me.RBFA.Size = New System.Drawing.Size(126, 18)
        Me.RBFA.TabIndex = 1
        Me.RBFA.Text = "&Full Adjusted Data"
        Me.RBFA.UseVisualStyleBackColor = True
        '
        'RBBA
        '
        Me.RBBA.AutoSize = True
        Me.RBBA.Checked = True
        Me.RBBA.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBBA.Location = New System.Drawing.Point(11, 34)
        Me.RBBA.Name = "RBBA"
        Me.RBBA.Size = New System.Drawing.Size(134, 18)
        Me.RBBA.TabIndex = 0
        Me.RBBA.TabStop = True
        Me.RBBA.Text = "&Basic Adjusted Data"
        Me.RBBA.UseVisualStyleBackColor = True
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.RBSortDesc)
        Me.GroupBox5.Controls.Add(Me.RBSortAsc)
        Me.GroupBox5.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox5.ForeColor = System.Drawing.Color.White
        Me.GroupBox5.Location = New System.Drawing.Point(6, 21)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(179, 67)
        Me.GroupBox5.TabIndex = 0
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Sorting"
        '
        'RBSortDesc
        '
        Me.RBSortDesc.AutoSize = True
        Me.RBSortDesc.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBSortDesc.Location = New System.Drawing.Point(6, 44)
        Me.RBSortDesc.Name = "RBSortDesc"
        Me.RBSortDesc.Size = New System.Drawing.Size(128, 18)
        Me.RBSortDesc.TabIndex = 1
        Me.RBSortDesc.TabStop = True
        Me.RBSortDesc.Text = "&Most Recent at Top"
        Me.RBSortDesc.UseVisualStyleBackColor = True
        '
        'RBSortAsc
        '
        Me.RBSortAsc.AutoSize = True
        Me.RBSortAsc.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBSortAsc.Location = New System.Drawing.Point(6, 18)
        Me.RBSortAsc.Name = "RBSortAsc"
        Me.RBSortAsc.Size = New System.Drawing.Size(97, 18)
        Me.RBSortAsc.TabIndex = 0
        Me.RBSortAsc.TabStop = True
        Me.RBSortAsc.Text = "&Oldest at Top"
        Me.RBSortAsc.UseVisualStyleBackColor = True
        '
        'GBFrequency
        '
        Me.GBFrequency.Controls.Add(Me.Label5)
        Me.GBFrequency.Controls.Add(Me.Label4)
        Me.GBFrequency.Controls.Add(Me.RBDailyRebased)
        Me.GBFrequency.Controls.Add(Me.RBAnnual)
        Me.GBFrequency.Controls.Add(Me.RBQuarterly)
        Me.GBFrequency.Controls.Add(Me.RBMonthly)
        Me.GBFrequency.Controls.Add(Me.RBWeekly)
        Me.GBFrequency.Controls.Add(Me.RBDaily)
        Me.GBFrequency.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GBFrequency.ForeColor = System.Drawing.Color.White
        Me.GBFrequency.Location = New System.Drawing.Point(12, 244)
        Me.GBFrequency.Name = "GBFrequency"
        Me.GBFrequency.Size = New System.Drawing.Size(309, 83)
        Me.GBFrequency.TabIndex = 7
        Me.GBFrequency.TabStop = False
        Me.GBFrequency.Text = "Frequency"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(53, 23)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(27, 14)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "(**)"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(84, 65)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(129, 14)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "(**) Without Weekend"
        '
        'RBDailyRebased
        '
        Me.RBDailyRebased.AutoSize = True
        Me.RBDailyRebased.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBDailyRebased.Location = New System.Drawing.Point(117, 19)
        Me.RBDailyRebased.Name = "RBDailyRebased"
        Me.RBDailyRebased.Size = New System.Drawing.Size(53, 18)
        Me.RBDailyRebased.TabIndex = 2
        Me.RBDailyRebased.TabStop = True
        Me.RBDailyRebased.Text = "&Daily"
        Me.RBDailyRebased.UseVisualStyleBackColor = True
        '
        'RBAnnual
        '
        Me.RBAnnual.AutoSize = True
        Me.RBAnnual.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBAnnual.Location = New System.Drawing.Point(239, 44)
        Me.RBAnnual.Name = "RBAnnual"
        Me.RBAnnual.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RBAnnual.Size = New System.Drawing.Size(64, 18)
        Me.RBAnnual.TabIndex = 6
        Me.RBAnnual.TabStop = True
        Me.RBAnnual.Text = "&Annual"
        Me.RBAnnual.UseVisualStyleBackColor = True
        '
        'RBQuarterly
        '
        Me.RBQuarterly.AutoSize = True
        Me.RBQuarterly.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.RBQuarterly.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBQuarterly.Location = New System.Drawing.Point(116, 44)
        Me.RBQuarterly.Name = "RBQuarterly"
        Me.RBQuarterly.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RBQuarterly.Size = New System.Drawing.Size(75, 18)
        Me.RBQuarterly.TabIndex = 5
        Me.RBQuarterly.TabStop = True
        Me.RBQuarterly.Text = "&Quarterly"
        Me.RBQuarterly.UseVisualStyleBackColor = True
        '
        'RBMonthly
        '
        Me.RBMonthly.AutoSize = True
        Me.RBMonthly.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBMonthly.Location = New System.Drawing.Point(5, 44)
        Me.RBMonthly.Name = "RBMonthly"
        Me.RBMonthly.Size = New System.Drawing.Size(69, 18)
        Me.RBMonthly.TabIndex = 4
        Me.RBMonthly.TabStop = True
        Me.RBMonthly.Text = "&Monthly"
        Me.RBMonthly.UseVisualStyleBackColor = True
        '
        'RBWeekly
        '
        Me.RBWeekly.AutoSize = True
        Me.RBWeekly.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.RBWeekly.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBWeekly.Location = New System.Drawing.Point(236, 19)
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
        Me.RBDaily.Location = New System.Drawing.Point(5, 21)
        Me.RBDaily.Name = "RBDaily"
        Me.RBDaily.Size = New System.Drawing.Size(53, 18)
        Me.RBDaily.TabIndex = 0
        Me.RBDaily.TabStop = True
        Me.RBDaily.Text = "&Daily"
        Me.RBDaily.UseVisualStyleBackColor = True
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.RBFull)
        Me.GroupBox7.Controls.Add(Me.CMBPeriod)
        Me.GroupBox7.Controls.Add(Me.CMBNb)
        Me.GroupBox7.Controls.Add(Me.TSEndPeriod)
        Me.GroupBox7.Controls.Add(Me.TSStartPeriod)
        Me.GroupBox7.Controls.Add(Me.Label1)
        Me.GroupBox7.Controls.Add(Me.RBPLast)
        Me.GroupBox7.Controls.Add(Me.RBPFrom)
        Me.GroupBox7.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox7.ForeColor = System.Drawing.Color.White
        Me.GroupBox7.Location = New System.Drawing.Point(12, 150)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(309, 88)
        Me.GroupBox7.TabIndex = 6
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Period"
        '
        'RBFull
        '
        Me.RBFull.AutoSize = True
        Me.RBFull.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBFull.Location = New System.Drawing.Point(7, 67)
        Me.RBFull.Name = "RBFull"
        Me.RBFull.Size = New System.Drawing.Size(142, 18)
        Me.RBFull.TabIndex = 7
        Me.RBFull.TabStop = True
        Me.RBFull.Text = "&Full History available"
        Me.RBFull.UseVisualStyleBackColor = True
        '
        'CMBPeriod
        '
        Me.CMBPeriod.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(27, Byte), Integer), CType(CType(38, Byte), Integer))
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
        Me.CMBNb.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(27, Byte), Integer), CType(CType(38, Byte), Integer))
        Me.CMBNb.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMBNb.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMBNb.ForeColor = System.Drawing.Color.White
        Me.CMBNb.FormattingEnabled = True
        Me.CMBNb.Location = New System.Drawing.Point(69, 14)
        Me.CMBNb.Name = "CMBNb"
        Me.CMBNb.Size = New System.Drawing.Size(42, 22)
        Me.CMBNb.TabIndex = 1
        '
        'TSEndPeriod
        '
        Me.TSEndPeriod.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(27, Byte), Integer), CType(CType(38, Byte), Integer))
        Me.TSEndPeriod.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TSEndPeriod.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TSEndPeriod.ForeColor = System.Drawing.Color.White
        Me.TSEndPeriod.Location = New System.Drawing.Point(179, 41)
        Me.TSEndPeriod.Name = "TSEndPeriod"
        Me.TSEndPeriod.Size = New System.Drawing.Size(81, 22)
        Me.TSEndPeriod.TabIndex = 6
        '
        'TSStartPeriod
        '
        Me.TSStartPeriod.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(27, Byte), Integer), CType(CType(38, Byte), Integer))
        Me.TSStartPeriod.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TSStartPeriod.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TSStartPeriod.ForeColor = System.Drawing.Color.White
        Me.TSStartPeriod.Location = New System.Drawing.Point(68, 41)
        Me.TSStartPeriod.Name = "TSStartPeriod"
        Me.TSStartPeriod.Size = New System.Drawing.Size(81, 22)
        Me.TSStartPeriod.TabIndex = 4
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
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label13)
        Me.GroupBox3.Controls.Add(Me.txtNAValue)
        Me.GroupBox3.Controls.Add(Me.RBHeaderN)
        Me.GroupBox3.Controls.Add(Me.RBHeaderY)
        Me.GroupBox3.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.ForeColor = System.Drawing.Color.White
        Me.GroupBox3.Location = New System.Drawing.Point(194, 22)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(135, 66)
        Me.GroupBox3.TabIndex = 2
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Format Output"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(2, 45)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(62, 14)
        Me.Label13.TabIndex = 2
        Me.Label13.Text = "NA Value :"
        '
        'txtNAValue
        '
        Me.txtNAValue.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(27, Byte), Integer), CType(CType(38, Byte), Integer))
        Me.txtNAValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNAValue.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNAValue.ForeColor = System.Drawing.Color.White
        Me.txtNAValue.Location = New System.Drawing.Point(76, 40)
        Me.txtNAValue.Name = "txtNAValue"
        Me.txtNAValue.Size = New System.Drawing.Size(49, 22)
        Me.txtNAValue.TabIndex = 3
        '
        'RBHeaderN
        '
        Me.RBHeaderN.AutoSize = True
        Me.RBHeaderN.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBHeaderN.Location = New System.Drawing.Point(89, 17)
        Me.RBHeaderN.Name = "RBHeaderN"
        Me.RBHeaderN.Size = New System.Drawing.Size(40, 18)
        Me.RBHeaderN.TabIndex = 1
        Me.RBHeaderN.TabStop = True
        Me.RBHeaderN.Text = "&No"
        Me.RBHeaderN.UseVisualStyleBackColor = True
        '
        'RBHeaderY
        '
        Me.RBHeaderY.AutoSize = True
        Me.RBHeaderY.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBHeaderY.Location = New System.Drawing.Point(6, 17)
        Me.RBHeaderY.Name = "RBHeaderY"
        Me.RBHeaderY.Size = New System.Drawing.Size(43, 18)
        Me.RBHeaderY.TabIndex = 0
        Me.RBHeaderY.TabStop = True
        Me.RBHeaderY.Text = "&Yes"
        Me.RBHeaderY.UseVisualStyleBackColor = True
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.RBCurrUSD)
        Me.GroupBox8.Controls.Add(Me.RBCurrEUR)
        Me.GroupBox8.Controls.Add(Me.RBCurrLOCAL)
        Me.GroupBox8.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox8.ForeColor = System.Drawing.Color.White
        Me.GroupBox8.Location = New System.Drawing.Point(6, 94)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(323, 69)
        Me.GroupBox8.TabIndex = 1
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Output Currency"
        '
        'RBCurrUSD
        '
        Me.RBCurrUSD.AutoSize = True
        Me.RBCurrUSD.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBCurrUSD.Location = New System.Drawing.Point(206, 30)
        Me.RBCurrUSD.Name = "RBCurrUSD"
        Me.RBCurrUSD.Size = New System.Drawing.Size(47, 18)
        Me.RBCurrUSD.TabIndex = 2
        Me.RBCurrUSD.TabStop = True
        Me.RBCurrUSD.Text = "&USD"
        Me.RBCurrUSD.UseVisualStyleBackColor = True
        '
        'RBCurrEUR
        '
        Me.RBCurrEUR.AutoSize = True
        Me.RBCurrEUR.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBCurrEUR.Location = New System.Drawing.Point(152, 30)
        Me.RBCurrEUR.Name = "RBCurrEUR"
        Me.RBCurrEUR.Size = New System.Drawing.Size(46, 18)
        Me.RBCurrEUR.TabIndex = 1
        Me.RBCurrEUR.TabStop = True
        Me.RBCurrEUR.Text = "&EUR"
        Me.RBCurrEUR.UseVisualStyleBackColor = True
        '
        'RBCurrLOCAL
        '
        Me.RBCurrLOCAL.AutoSize = True
        Me.RBCurrLOCAL.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBCurrLOCAL.Location = New System.Drawing.Point(83, 30)
        Me.RBCurrLOCAL.Name = "RBCurrLOCAL"
        Me.RBCurrLOCAL.Size = New System.Drawing.Size(56, 18)
        Me.RBCurrLOCAL.TabIndex = 0
        Me.RBCurrLOCAL.TabStop = True
        Me.RBCurrLOCAL.Text = "&LOCAL"
        Me.RBCurrLOCAL.UseVisualStyleBackColor = True
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.GroupBox8)
        Me.GroupBox9.Controls.Add(Me.GroupBox5)
        Me.GroupBox9.Controls.Add(Me.GroupBox3)
        Me.GroupBox9.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox9.ForeColor = System.Drawing.Color.White
        Me.GroupBox9.Location = New System.Drawing.Point(327, 150)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(335, 177)
        Me.GroupBox9.TabIndex = 9
        Me.GroupBox9.TabStop = False
        Me.GroupBox9.Text = "Output"
        '
        'GroupBox10
        '
        Me.GroupBox10.Controls.Add(Me.Label3)
        Me.GroupBox10.Controls.Add(Me.lblCountCol)
        Me.GroupBox10.Controls.Add(Me.RBMultiHorizontal)
        Me.GroupBox10.Controls.Add(Me.RBMultiVertical)
        Me.GroupBox10.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox10.ForeColor = System.Drawing.Color.White
        Me.GroupBox10.Location = New System.Drawing.Point(327, 335)
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.Size = New System.Drawing.Size(335, 83)
        Me.GroupBox10.TabIndex = 10
        Me.GroupBox10.TabStop = False
        Me.GroupBox10.Text = "Output Table"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(66, 55)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(92, 14)
        Me.Label3.TabIndex = 37
        Me.Label3.Text = "Nb of Columns :"
        '
        'lblCountCol
        '
        Me.lblCountCol.AutoSize = True
        Me.lblCountCol.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCountCol.Location = New System.Drawing.Point(180, 55)
        Me.lblCountCol.Name = "lblCountCol"
        Me.lblCountCol.Size = New System.Drawing.Size(43, 14)
        Me.lblCountCol.TabIndex = 36
        Me.lblCountCol.Text = "Label2"
        Me.lblCountCol.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'RBMultiHorizontal
        '
        Me.RBMultiHorizontal.AutoSize = True
        Me.RBMultiHorizontal.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBMultiHorizontal.Location = New System.Drawing.Point(12, 28)
        Me.RBMultiHorizontal.Name = "RBMultiHorizontal"
        Me.RBMultiHorizontal.Size = New System.Drawing.Size(115, 18)
        Me.RBMultiHorizontal.TabIndex = 0
        Me.RBMultiHorizontal.Text = "&Horizontal Table"
        Me.RBMultiHorizontal.UseVisualStyleBackColor = True
        '
        'RBMultiVertical
        '
        Me.RBMultiVertical.AutoSize = True
        Me.RBMultiVertical.Checked = True
        Me.RBMultiVertical.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBMultiVertical.Location = New System.Drawing.Point(200, 28)
        Me.RBMultiVertical.Name = "RBMultiVertical"
        Me.RBMultiVertical.Size = New System.Drawing.Size(98, 18)
        Me.RBMultiVertical.TabIndex = 1
        Me.RBMultiVertical.TabStop = True
        Me.RBMultiVertical.Text = "&Vertical Table"
        Me.RBMultiVertical.UseVisualStyleBackColor = True
        '
        'TSBackDays
        '
        Me.TSBackDays.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(27, Byte), Integer), CType(CType(38, Byte), Integer))
        Me.TSBackDays.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TSBackDays.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TSBackDays.ForeColor = System.Drawing.Color.White
        Me.TSBackDays.Location = New System.Drawing.Point(201, 20)
        Me.TSBackDays.Name = "TSBackDays"
        Me.TSBackDays.Size = New System.Drawing.Size(31, 22)
        Me.TSBackDays.TabIndex = 1
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(4, 23)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(173, 14)
        Me.Label14.TabIndex = 0
        Me.Label14.Text = "Back Padding Number of days :"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.PictureBox1)
        Me.GroupBox1.Controls.Add(Me.ChkConvertGBXGBP)
        Me.GroupBox1.Controls.Add(Me.Label14)
        Me.GroupBox1.Controls.Add(Me.TSBackDays)
        Me.GroupBox1.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.ForeColor = System.Drawing.Color.White
        Me.GroupBox1.Location = New System.Drawing.Point(12, 335)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(309, 83)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Other Settings"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(256, 18)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(24, 24)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 3
        Me.PictureBox1.TabStop = False
        '
        'ChkConvertGBXGBP
        '
        Me.ChkConvertGBXGBP.AutoSize = True
        Me.ChkConvertGBXGBP.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkConvertGBXGBP.Location = New System.Drawing.Point(7, 51)
        Me.ChkConvertGBXGBP.Name = "ChkConvertGBXGBP"
        Me.ChkConvertGBXGBP.Size = New System.Drawing.Size(169, 18)
        Me.ChkConvertGBXGBP.TabIndex = 2
        Me.ChkConvertGBXGBP.Text = "&Convert GBX quotes to GBP"
        Me.ChkConvertGBXGBP.UseVisualStyleBackColor = True
        '
        'FormTS
        '
        Me.AcceptButton = Me.CMDOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(2, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.CancelButton = Me.CMDCancel
        Me.ClientSize = New System.Drawing.Size(674, 474)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox10)
        Me.Controls.Add(Me.GroupBox9)
        Me.Controls.Add(Me.GBFrequency)
        Me.Controls.Add(Me.GroupBox7)
        Me.Controls.Add(Me.GBFields)
        Me.Controls.Add(Me.GBType)
        Me.Controls.Add(Me.CMDCancel)
        Me.Controls.Add(Me.CMDOk)
        Me.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.White
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormTS"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Time Series"
        Me.GBType.ResumeLayout(False)
        Me.GBType.PerformLayout()
        Me.GBFields.ResumeLayout(False)
        Me.GBFields.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GBFrequency.ResumeLayout(False)
        Me.GBFrequency.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox10.ResumeLayout(False)
        Me.GroupBox10.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CMDOk As System.Windows.Forms.Button
    Friend WithEvents CMDCancel As System.Windows.Forms.Button
    Friend WithEvents GBType As System.Windows.Forms.GroupBox
    Friend WithEvents GBFields As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents RBSortDesc As System.Windows.Forms.RadioButton
    Friend WithEvents RBSortAsc As System.Windows.Forms.RadioButton
    Friend WithEvents GBFrequency As System.Windows.Forms.GroupBox
    Friend WithEvents RBDailyRebased As System.Windows.Forms.RadioButton
    Friend WithEvents RBAnnual As System.Windows.Forms.RadioButton
    Friend WithEvents RBQuarterly As System.Windows.Forms.RadioButton
    Friend WithEvents RBMonthly As System.Windows.Forms.RadioButton
    Friend WithEvents RBWeekly As System.Windows.Forms.RadioButton
    Friend WithEvents RBDaily As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents CMBPeriod As System.Windows.Forms.ComboBox
    Friend WithEvents CMBNb As System.Windows.Forms.ComboBox
    Friend WithEvents TSEndPeriod As System.Windows.Forms.TextBox
    Friend WithEvents TSStartPeriod As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents RBPLast As System.Windows.Forms.RadioButton
    Friend WithEvents RBPFrom As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents RBHeaderN As System.Windows.Forms.RadioButton
    Friend WithEvents RBHeaderY As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents RBCurrUSD As System.Windows.Forms.RadioButton
    Friend WithEvents RBCurrEUR As System.Windows.Forms.RadioButton
    Friend WithEvents RBCurrLOCAL As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox9 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox10 As System.Windows.Forms.GroupBox
    Friend WithEvents RBMultiHorizontal As System.Windows.Forms.RadioButton
    Friend WithEvents RBMultiVertical As System.Windows.Forms.RadioButton
    Friend WithEvents RBEtb As System.Windows.Forms.RadioButton
    Friend WithEvents RBDiv As System.Windows.Forms.RadioButton
    Friend WithEvents RBMcap As System.Windows.Forms.RadioButton
    Friend WithEvents RBQuo As System.Windows.Forms.RadioButton
    Friend WithEvents RBNA As System.Windows.Forms.RadioButton
    Friend WithEvents RBFA As System.Windows.Forms.RadioButton
    Friend WithEvents RBBA As System.Windows.Forms.RadioButton
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TSBackDays As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtNAValue As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ChkConvertGBXGBP As System.Windows.Forms.CheckBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents RBEstSP As RadioButton
    Friend WithEvents lblInfos As Label
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents RBFull As RadioButton
    Friend WithEvents lblCountCol As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents RbTGP As RadioButton
End Class
