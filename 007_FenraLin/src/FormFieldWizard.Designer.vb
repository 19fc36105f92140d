<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormFieldWizard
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormFieldWizard))
        Me.cmdClearSelect = New System.Windows.Forms.Button()
        Me.Search = New System.Windows.Forms.GroupBox()
        Me.cmdSearch = New System.Windows.Forms.Button()
        Me.txtsearch = New System.Windows.Forms.TextBox()
        Me.TreeView = New System.Windows.Forms.TreeView()
        Me.ImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageListField = New System.Windows.Forms.ImageList(Me.components)
        Me.lstfield = New System.Windows.Forms.ListView()
        Me.lstSelectField = New System.Windows.Forms.ListView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ChkJaltarel = New System.Windows.Forms.CheckBox()
        Me.PictBI = New System.Windows.Forms.PictureBox()
        Me.ChkWVBReported = New System.Windows.Forms.CheckBox()
        Me.PictBWReported = New System.Windows.Forms.PictureBox()
        Me.ChkSandP = New System.Windows.Forms.CheckBox()
        Me.ChkReuters = New System.Windows.Forms.CheckBox()
        Me.ChkWvb = New System.Windows.Forms.CheckBox()
        Me.PictBM = New System.Windows.Forms.PictureBox()
        Me.PictBR = New System.Windows.Forms.PictureBox()
        Me.PictBW = New System.Windows.Forms.PictureBox()
        Me.ChkSelectAll = New System.Windows.Forms.CheckBox()
        Me.ChkTS = New System.Windows.Forms.CheckBox()
        Me.PictBTS = New System.Windows.Forms.PictureBox()
        Me.lblCountItem = New System.Windows.Forms.Label()
        Me.lblSearchCount = New System.Windows.Forms.Label()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.cmdAddAll = New System.Windows.Forms.Button()
        Me.cmdRemove = New System.Windows.Forms.Button()
        Me.LBLTitle = New System.Windows.Forms.Label()
        Me.lblCountCol = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CmdCancel = New System.Windows.Forms.Button()
        Me.Search.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.PictBI, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictBWReported, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictBM, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictBR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictBW, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictBTS, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdClearSelect
        '
        Me.cmdClearSelect.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdClearSelect.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdClearSelect.FlatAppearance.BorderSize = 0
        Me.cmdClearSelect.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdClearSelect.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdClearSelect.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdClearSelect.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdClearSelect.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClearSelect.ForeColor = System.Drawing.Color.Black
        Me.cmdClearSelect.Location = New System.Drawing.Point(410, 480)
        Me.cmdClearSelect.Name = "cmdClearSelect"
        Me.cmdClearSelect.Size = New System.Drawing.Size(73, 39)
        Me.cmdClearSelect.TabIndex = 6
        Me.cmdClearSelect.Text = "Remove All"
        Me.cmdClearSelect.UseVisualStyleBackColor = False
        '
        'Search
        '
        Me.Search.Controls.Add(Me.cmdSearch)
        Me.Search.Controls.Add(Me.txtsearch)
        Me.Search.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Search.ForeColor = System.Drawing.Color.White
        Me.Search.Location = New System.Drawing.Point(14, 12)
        Me.Search.Name = "Search"
        Me.Search.Size = New System.Drawing.Size(327, 50)
        Me.Search.TabIndex = 0
        Me.Search.TabStop = False
        Me.Search.Text = "Search"
        '
        'cmdSearch
        '
        Me.cmdSearch.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdSearch.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdSearch.FlatAppearance.BorderSize = 0
        Me.cmdSearch.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdSearch.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdSearch.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdSearch.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdSearch.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSearch.ForeColor = System.Drawing.Color.Black
        Me.cmdSearch.Location = New System.Drawing.Point(235, 19)
        Me.cmdSearch.Name = "cmdSearch"
        Me.cmdSearch.Size = New System.Drawing.Size(84, 22)
        Me.cmdSearch.TabIndex = 1
        Me.cmdSearch.Text = "&Search"
        Me.cmdSearch.UseVisualStyleBackColor = False
        '
        'txtsearch
        '
        Me.txtsearch.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.txtsearch.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.txtsearch.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(27, Byte), Integer), CType(CType(38, Byte), Integer))
        Me.txtsearch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtsearch.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtsearch.ForeColor = System.Drawing.Color.White
        Me.txtsearch.Location = New System.Drawing.Point(8, 19)
        Me.txtsearch.Name = "txtsearch"
        Me.txtsearch.Size = New System.Drawing.Size(222, 21)
        Me.txtsearch.TabIndex = 0
        '
        'TreeView
        '
        Me.TreeView.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(27, Byte), Integer), CType(CType(38, Byte), Integer))
        Me.TreeView.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TreeView.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeView.ForeColor = System.Drawing.Color.White
        Me.TreeView.ImageIndex = 0
        Me.TreeView.ImageList = Me.ImageList
        Me.TreeView.ItemHeight = 20
        Me.TreeView.Location = New System.Drawing.Point(14, 68)
        Me.TreeView.Name = "TreeView"
        Me.TreeView.SelectedImageIndex = 0
        Me.TreeView.Size = New System.Drawing.Size(469, 209)
        Me.TreeView.TabIndex = 1
        '
        'ImageList
        '
        Me.ImageList.ImageStream = CType(resources.GetObject("ImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList.Images.SetKeyName(0, "21.png")
        Me.ImageList.Images.SetKeyName(1, "20.png")
        Me.ImageList.Images.SetKeyName(2, "FieldF.png")
        Me.ImageList.Images.SetKeyName(3, "FieldI.png")
        Me.ImageList.Images.SetKeyName(4, "FieldW.png")
        Me.ImageList.Images.SetKeyName(5, "TS.png")
        Me.ImageList.Images.SetKeyName(6, "FieldS.png")
        Me.ImageList.Images.SetKeyName(7, "FieldM.png")
        '
        'ImageListField
        '
        Me.ImageListField.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageListField.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageListField.TransparentColor = System.Drawing.Color.Transparent
        '
        'lstfield
        '
        Me.lstfield.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(27, Byte), Integer), CType(CType(38, Byte), Integer))
        Me.lstfield.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lstfield.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstfield.ForeColor = System.Drawing.Color.White
        Me.lstfield.FullRowSelect = True
        Me.lstfield.HideSelection = False
        Me.lstfield.LargeImageList = Me.ImageListField
        Me.lstfield.Location = New System.Drawing.Point(14, 296)
        Me.lstfield.Name = "lstfield"
        Me.lstfield.Size = New System.Drawing.Size(390, 260)
        Me.lstfield.SmallImageList = Me.ImageListField
        Me.lstfield.TabIndex = 2
        Me.lstfield.TileSize = New System.Drawing.Size(365, 18)
        Me.lstfield.UseCompatibleStateImageBehavior = False
        Me.lstfield.View = System.Windows.Forms.View.Tile
        '
        'lstSelectField
        '
        Me.lstSelectField.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(27, Byte), Integer), CType(CType(38, Byte), Integer))
        Me.lstSelectField.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lstSelectField.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstSelectField.ForeColor = System.Drawing.Color.White
        Me.lstSelectField.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lstSelectField.HideSelection = False
        Me.lstSelectField.LargeImageList = Me.ImageListField
        Me.lstSelectField.Location = New System.Drawing.Point(489, 296)
        Me.lstSelectField.Name = "lstSelectField"
        Me.lstSelectField.Size = New System.Drawing.Size(418, 223)
        Me.lstSelectField.SmallImageList = Me.ImageListField
        Me.lstSelectField.TabIndex = 7
        Me.lstSelectField.UseCompatibleStateImageBehavior = False
        Me.lstSelectField.View = System.Windows.Forms.View.Details
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(486, 525)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 13)
        Me.Label1.TabIndex = 20
        Me.Label1.Text = "My Selection :"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.ChkJaltarel)
        Me.GroupBox1.Controls.Add(Me.PictBI)
        Me.GroupBox1.Controls.Add(Me.ChkWVBReported)
        Me.GroupBox1.Controls.Add(Me.PictBWReported)
        Me.GroupBox1.Controls.Add(Me.ChkSandP)
        Me.GroupBox1.Controls.Add(Me.ChkReuters)
        Me.GroupBox1.Controls.Add(Me.ChkWvb)
        Me.GroupBox1.Controls.Add(Me.PictBM)
        Me.GroupBox1.Controls.Add(Me.PictBR)
        Me.GroupBox1.Controls.Add(Me.PictBW)
        Me.GroupBox1.Controls.Add(Me.ChkSelectAll)
        Me.GroupBox1.Controls.Add(Me.ChkTS)
        Me.GroupBox1.Controls.Add(Me.PictBTS)
        Me.GroupBox1.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.ForeColor = System.Drawing.Color.White
        Me.GroupBox1.Location = New System.Drawing.Point(488, 68)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(419, 209)
        Me.GroupBox1.TabIndex = 21
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Search Filters"
        '
        'ChkJaltarel
        '
        Me.ChkJaltarel.AutoSize = True
        Me.ChkJaltarel.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkJaltarel.Location = New System.Drawing.Point(101, 33)
        Me.ChkJaltarel.Name = "ChkJaltarel"
        Me.ChkJaltarel.Size = New System.Drawing.Size(81, 17)
        Me.ChkJaltarel.TabIndex = 43
        Me.ChkJaltarel.Text = "Jaltarel"
        Me.ChkJaltarel.UseVisualStyleBackColor = True
        '
        'PictBI
        '
        Me.PictBI.Location = New System.Drawing.Point(76, 33)
        Me.PictBI.Name = "PictBI"
        Me.PictBI.Size = New System.Drawing.Size(19, 16)
        Me.PictBI.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictBI.TabIndex = 42
        Me.PictBI.TabStop = False
        '
        'ChkWVBReported
        '
        Me.ChkWVBReported.AutoSize = True
        Me.ChkWVBReported.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkWVBReported.Location = New System.Drawing.Point(101, 131)
        Me.ChkWVBReported.Name = "ChkWVBReported"
        Me.ChkWVBReported.Size = New System.Drawing.Size(107, 17)
        Me.ChkWVBReported.TabIndex = 41
        Me.ChkWVBReported.Text = "WVB as Reported"
        Me.ChkWVBReported.UseVisualStyleBackColor = True
        Me.ChkWVBReported.Visible = False
        '
        'PictBWReported
        '
        Me.PictBWReported.Location = New System.Drawing.Point(76, 131)
        Me.PictBWReported.Name = "PictBWReported"
        Me.PictBWReported.Size = New System.Drawing.Size(19, 16)
        Me.PictBWReported.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictBWReported.TabIndex = 40
        Me.PictBWReported.TabStop = False
        Me.PictBWReported.Visible = False
        '
        'ChkSandP
        '
        Me.ChkSandP.AutoSize = True
        Me.ChkSandP.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkSandP.Location = New System.Drawing.Point(101, 81)
        Me.ChkSandP.Name = "ChkSandP"
        Me.ChkSandP.Size = New System.Drawing.Size(93, 17)
        Me.ChkSandP.TabIndex = 39
        Me.ChkSandP.Text = "S&&P Estimates"
        Me.ChkSandP.UseVisualStyleBackColor = True
        '
        'ChkReuters
        '
        Me.ChkReuters.AutoSize = True
        Me.ChkReuters.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkReuters.Location = New System.Drawing.Point(101, 154)
        Me.ChkReuters.Name = "ChkReuters"
        Me.ChkReuters.Size = New System.Drawing.Size(173, 17)
        Me.ChkReuters.TabIndex = 38
        Me.ChkReuters.Text = "Thomson Reuters Fundamental"
        Me.ChkReuters.UseVisualStyleBackColor = True
        '
        'ChkWvb
        '
        Me.ChkWvb.AutoSize = True
        Me.ChkWvb.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkWvb.Location = New System.Drawing.Point(101, 56)
        Me.ChkWvb.Name = "ChkWvb"
        Me.ChkWvb.Size = New System.Drawing.Size(113, 17)
        Me.ChkWvb.TabIndex = 37
        Me.ChkWvb.Text = "WVB Fundamental"
        Me.ChkWvb.UseVisualStyleBackColor = True
        '
        'PictBM
        '
        Me.PictBM.Location = New System.Drawing.Point(76, 81)
        Me.PictBM.Name = "PictBF"
        Me.PictBM.Size = New System.Drawing.Size(19, 16)
        Me.PictBM.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictBM.TabIndex = 36
        Me.PictBM.TabStop = False
        '
        'PictBR
        '
        Me.PictBR.Location = New System.Drawing.Point(76, 154)
        Me.PictBR.Name = "PictBR"
        Me.PictBR.Size = New System.Drawing.Size(19, 16)
        Me.PictBR.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictBR.TabIndex = 35
        Me.PictBR.TabStop = False
        '
        'PictBW
        '
        Me.PictBW.Location = New System.Drawing.Point(76, 56)
        Me.PictBW.Name = "PictBW"
        Me.PictBW.Size = New System.Drawing.Size(19, 16)
        Me.PictBW.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictBW.TabIndex = 34
        Me.PictBW.TabStop = False
        '
        'ChkSelectAll
        '
        Me.ChkSelectAll.AutoSize = True
        Me.ChkSelectAll.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkSelectAll.Location = New System.Drawing.Point(6, 186)
        Me.ChkSelectAll.Name = "ChkSelectAll"
        Me.ChkSelectAll.Size = New System.Drawing.Size(69, 17)
        Me.ChkSelectAll.TabIndex = 27
        Me.ChkSelectAll.Text = "Select All"
        Me.ChkSelectAll.UseVisualStyleBackColor = True
        '
        'ChkTS
        '
        Me.ChkTS.AutoSize = True
        Me.ChkTS.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkTS.Location = New System.Drawing.Point(101, 106)
        Me.ChkTS.Name = "ChkTS"
        Me.ChkTS.Size = New System.Drawing.Size(80, 17)
        Me.ChkTS.TabIndex = 22
        Me.ChkTS.Text = "Time Series"
        Me.ChkTS.UseVisualStyleBackColor = True
        '
        'PictBTS
        '
        Me.PictBTS.Location = New System.Drawing.Point(76, 106)
        Me.PictBTS.Name = "PictBTS"
        Me.PictBTS.Size = New System.Drawing.Size(19, 16)
        Me.PictBTS.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictBTS.TabIndex = 11
        Me.PictBTS.TabStop = False
        '
        'lblCountItem
        '
        Me.lblCountItem.AutoSize = True
        Me.lblCountItem.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCountItem.ForeColor = System.Drawing.Color.White
        Me.lblCountItem.Location = New System.Drawing.Point(596, 525)
        Me.lblCountItem.Name = "lblCountItem"
        Me.lblCountItem.Size = New System.Drawing.Size(39, 13)
        Me.lblCountItem.TabIndex = 23
        Me.lblCountItem.Text = "Label2"
        Me.lblCountItem.Visible = False
        '
        'lblSearchCount
        '
        Me.lblSearchCount.AutoSize = True
        Me.lblSearchCount.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSearchCount.ForeColor = System.Drawing.Color.White
        Me.lblSearchCount.Location = New System.Drawing.Point(348, 35)
        Me.lblSearchCount.Name = "lblSearchCount"
        Me.lblSearchCount.Size = New System.Drawing.Size(39, 13)
        Me.lblSearchCount.TabIndex = 24
        Me.lblSearchCount.Text = "Label2"
        Me.lblSearchCount.Visible = False
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdOk.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdOk.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdOk.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdOk.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdOk.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOk.ForeColor = System.Drawing.Color.Black
        Me.cmdOk.Location = New System.Drawing.Point(819, 525)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(88, 35)
        Me.cmdOk.TabIndex = 8
        Me.cmdOk.Text = "&Ok"
        Me.cmdOk.UseVisualStyleBackColor = False
        '
        'cmdAdd
        '
        Me.cmdAdd.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdAdd.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdAdd.FlatAppearance.BorderSize = 0
        Me.cmdAdd.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdAdd.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdAdd.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdAdd.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdAdd.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAdd.ForeColor = System.Drawing.Color.Black
        Me.cmdAdd.Location = New System.Drawing.Point(410, 296)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(73, 39)
        Me.cmdAdd.TabIndex = 3
        Me.cmdAdd.Text = "&Add"
        Me.cmdAdd.UseVisualStyleBackColor = False
        '
        'cmdAddAll
        '
        Me.cmdAddAll.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdAddAll.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdAddAll.FlatAppearance.BorderSize = 0
        Me.cmdAddAll.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdAddAll.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdAddAll.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdAddAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdAddAll.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddAll.ForeColor = System.Drawing.Color.Black
        Me.cmdAddAll.Location = New System.Drawing.Point(410, 341)
        Me.cmdAddAll.Name = "cmdAddAll"
        Me.cmdAddAll.Size = New System.Drawing.Size(73, 39)
        Me.cmdAddAll.TabIndex = 5
        Me.cmdAddAll.Text = "Add All"
        Me.cmdAddAll.UseVisualStyleBackColor = False
        '
        'cmdRemove
        '
        Me.cmdRemove.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdRemove.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdRemove.FlatAppearance.BorderSize = 0
        Me.cmdRemove.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdRemove.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdRemove.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdRemove.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdRemove.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRemove.ForeColor = System.Drawing.Color.Black
        Me.cmdRemove.Location = New System.Drawing.Point(410, 435)
        Me.cmdRemove.Name = "cmdRemove"
        Me.cmdRemove.Size = New System.Drawing.Size(73, 39)
        Me.cmdRemove.TabIndex = 4
        Me.cmdRemove.Text = "&Remove"
        Me.cmdRemove.UseVisualStyleBackColor = False
        '
        'LBLTitle
        '
        Me.LBLTitle.AutoSize = True
        Me.LBLTitle.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LBLTitle.ForeColor = System.Drawing.Color.White
        Me.LBLTitle.Location = New System.Drawing.Point(11, 280)
        Me.LBLTitle.Name = "LBLTitle"
        Me.LBLTitle.Size = New System.Drawing.Size(0, 13)
        Me.LBLTitle.TabIndex = 32
        Me.LBLTitle.Visible = False
        '
        'lblCountCol
        '
        Me.lblCountCol.AutoSize = True
        Me.lblCountCol.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCountCol.ForeColor = System.Drawing.Color.White
        Me.lblCountCol.Location = New System.Drawing.Point(596, 541)
        Me.lblCountCol.Name = "lblCountCol"
        Me.lblCountCol.Size = New System.Drawing.Size(39, 13)
        Me.lblCountCol.TabIndex = 34
        Me.lblCountCol.Text = "Label2"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.White
        Me.Label3.Location = New System.Drawing.Point(486, 541)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(78, 13)
        Me.Label3.TabIndex = 33
        Me.Label3.Text = "Nb of Columns :"
        '
        'CmdCancel
        '
        Me.CmdCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdCancel.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CmdCancel.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CmdCancel.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.CmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdCancel.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdCancel.ForeColor = System.Drawing.Color.Black
        Me.CmdCancel.Location = New System.Drawing.Point(725, 525)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.Size = New System.Drawing.Size(88, 35)
        Me.CmdCancel.TabIndex = 35
        Me.CmdCancel.Text = "&Cancel"
        Me.CmdCancel.UseVisualStyleBackColor = False
        '
        'FormFieldWizard
        '
        Me.AcceptButton = Me.cmdSearch
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(2, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.CancelButton = Me.CmdCancel
        Me.ClientSize = New System.Drawing.Size(922, 572)
        Me.Controls.Add(Me.CmdCancel)
        Me.Controls.Add(Me.lblCountCol)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.LBLTitle)
        Me.Controls.Add(Me.cmdRemove)
        Me.Controls.Add(Me.cmdAddAll)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.lblSearchCount)
        Me.Controls.Add(Me.lblCountItem)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lstSelectField)
        Me.Controls.Add(Me.lstfield)
        Me.Controls.Add(Me.TreeView)
        Me.Controls.Add(Me.Search)
        Me.Controls.Add(Me.cmdClearSelect)
        Me.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(901, 572)
        Me.Name = "FormFieldWizard"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "QR Wizard"
        Me.Search.ResumeLayout(False)
        Me.Search.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.PictBI, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictBWReported, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictBM, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictBR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictBW, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictBTS, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdClearSelect As System.Windows.Forms.Button
    Friend WithEvents Search As System.Windows.Forms.GroupBox
    Friend WithEvents cmdSearch As System.Windows.Forms.Button
    Friend WithEvents txtsearch As System.Windows.Forms.TextBox
    Friend WithEvents TreeView As System.Windows.Forms.TreeView
    Friend WithEvents ImageList As System.Windows.Forms.ImageList
    Friend WithEvents ImageListField As System.Windows.Forms.ImageList
    Friend WithEvents lstfield As System.Windows.Forms.ListView
    Friend WithEvents lstSelectField As System.Windows.Forms.ListView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents PictBTS As System.Windows.Forms.PictureBox
    Friend WithEvents lblCountItem As System.Windows.Forms.Label
    Friend WithEvents lblSearchCount As System.Windows.Forms.Label
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents cmdAddAll As System.Windows.Forms.Button
    Friend WithEvents cmdRemove As System.Windows.Forms.Button
    Friend WithEvents LBLTitle As System.Windows.Forms.Label
    Friend WithEvents lblCountCol As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CmdCancel As System.Windows.Forms.Button
    Friend WithEvents ChkTS As System.Windows.Forms.CheckBox
    Friend WithEvents ChkSelectAll As System.Windows.Forms.CheckBox
    Friend WithEvents ChkJaltarel As System.Windows.Forms.CheckBox
    Friend WithEvents PictBI As System.Windows.Forms.PictureBox
    Friend WithEvents ChkWVBReported As System.Windows.Forms.CheckBox
    Friend WithEvents PictBWReported As System.Windows.Forms.PictureBox
    Friend WithEvents ChkSandP As System.Windows.Forms.CheckBox
    Friend WithEvents ChkReuters As System.Windows.Forms.CheckBox
    Friend WithEvents ChkWvb As System.Windows.Forms.CheckBox
    Friend WithEvents PictBM As System.Windows.Forms.PictureBox
    Friend WithEvents PictBR As System.Windows.Forms.PictureBox
    Friend WithEvents PictBW As System.Windows.Forms.PictureBox
End Class
