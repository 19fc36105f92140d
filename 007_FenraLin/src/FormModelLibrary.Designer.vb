<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormModelLibrary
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormModelLibrary))
        Me.lstCateg = New System.Windows.Forms.ListView()
        Me.lstModel = New System.Windows.Forms.ListView()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.TxtDetails = New System.Windows.Forms.TextBox()
        Me.OpenModel = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.LVIDefPG = New System.Windows.Forms.ListView()
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.FlagList = New System.Windows.Forms.ImageList(Me.components)
        Me.BtnSearchDefPG = New System.Windows.Forms.Button()
        Me.TXTSeachCompDefPG = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ComboList = New System.Windows.Forms.ComboBox()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lstCateg
        '
        Me.lstCateg.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.lstCateg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstCateg.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstCateg.ForeColor = System.Drawing.Color.White
        Me.lstCateg.Location = New System.Drawing.Point(13, 32)
        Me.lstCateg.MultiSelect = False
        Me.lstCateg.Name = "lstCateg"
        Me.lstCateg.Size = New System.Drawing.Size(121, 250)
        Me.lstCateg.TabIndex = 0
        Me.lstCateg.UseCompatibleStateImageBehavior = False
        Me.lstCateg.View = System.Windows.Forms.View.List
        '
        'lstModel
        '
        Me.lstModel.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.lstModel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstModel.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstModel.ForeColor = System.Drawing.Color.White
        Me.lstModel.GridLines = True
        Me.lstModel.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lstModel.LargeImageList = Me.ImageList1
        Me.lstModel.Location = New System.Drawing.Point(140, 32)
        Me.lstModel.MultiSelect = False
        Me.lstModel.Name = "lstModel"
        Me.lstModel.ShowGroups = False
        Me.lstModel.Size = New System.Drawing.Size(398, 250)
        Me.lstModel.SmallImageList = Me.ImageList1
        Me.lstModel.StateImageList = Me.ImageList1
        Me.lstModel.TabIndex = 1
        Me.lstModel.TileSize = New System.Drawing.Size(180, 50)
        Me.lstModel.UseCompatibleStateImageBehavior = False
        Me.lstModel.View = System.Windows.Forms.View.Tile
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "31.png")
        '
        'TxtDetails
        '
        Me.TxtDetails.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.TxtDetails.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtDetails.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtDetails.ForeColor = System.Drawing.Color.White
        Me.TxtDetails.Location = New System.Drawing.Point(544, 32)
        Me.TxtDetails.Multiline = True
        Me.TxtDetails.Name = "TxtDetails"
        Me.TxtDetails.ReadOnly = True
        Me.TxtDetails.Size = New System.Drawing.Size(295, 71)
        Me.TxtDetails.TabIndex = 10
        '
        'OpenModel
        '
        Me.OpenModel.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.OpenModel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OpenModel.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.OpenModel.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.OpenModel.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.OpenModel.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.OpenModel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.OpenModel.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OpenModel.ForeColor = System.Drawing.Color.Black
        Me.OpenModel.Location = New System.Drawing.Point(725, 230)
        Me.OpenModel.Name = "OpenModel"
        Me.OpenModel.Size = New System.Drawing.Size(114, 52)
        Me.OpenModel.TabIndex = 18
        Me.OpenModel.Text = "Open Model"
        Me.OpenModel.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(13, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(53, 14)
        Me.Label1.TabIndex = 19
        Me.Label1.Text = "Category"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(137, 14)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(42, 14)
        Me.Label2.TabIndex = 20
        Me.Label2.Text = "Model"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.White
        Me.Label3.Location = New System.Drawing.Point(541, 14)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(69, 14)
        Me.Label3.TabIndex = 21
        Me.Label3.Text = "Description"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.LVIDefPG)
        Me.GroupBox1.Controls.Add(Me.BtnSearchDefPG)
        Me.GroupBox1.Controls.Add(Me.TXTSeachCompDefPG)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.ComboList)
        Me.GroupBox1.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.ForeColor = System.Drawing.Color.White
        Me.GroupBox1.Location = New System.Drawing.Point(544, 109)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(295, 115)
        Me.GroupBox1.TabIndex = 22
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Load Infos"
        Me.GroupBox1.Visible = False
        '
        'LVIDefPG
        '
        Me.LVIDefPG.AutoArrange = False
        Me.LVIDefPG.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.LVIDefPG.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LVIDefPG.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader3, Me.ColumnHeader5})
        Me.LVIDefPG.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LVIDefPG.ForeColor = System.Drawing.Color.White
        Me.LVIDefPG.LargeImageList = Me.FlagList
        Me.LVIDefPG.Location = New System.Drawing.Point(9, 49)
        Me.LVIDefPG.MultiSelect = False
        Me.LVIDefPG.Name = "LVIDefPG"
        Me.LVIDefPG.ShowItemToolTips = True
        Me.LVIDefPG.Size = New System.Drawing.Size(276, 60)
        Me.LVIDefPG.SmallImageList = Me.FlagList
        Me.LVIDefPG.TabIndex = 64
        Me.LVIDefPG.TileSize = New System.Drawing.Size(240, 20)
        Me.LVIDefPG.UseCompatibleStateImageBehavior = False
        Me.LVIDefPG.View = System.Windows.Forms.View.Tile
        Me.LVIDefPG.Visible = False
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Company Name"
        Me.ColumnHeader3.Width = 250
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "Ticker"
        Me.ColumnHeader5.Width = 50
        '
        'FlagList
        '
        Me.FlagList.ImageStream = CType(resources.GetObject("FlagList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.FlagList.TransparentColor = System.Drawing.Color.Transparent
        Me.FlagList.Images.SetKeyName(0, "drap_ABW.png")
        Me.FlagList.Images.SetKeyName(1, "drap_AFG.png")
        Me.FlagList.Images.SetKeyName(2, "drap_AGO.png")
        Me.FlagList.Images.SetKeyName(3, "drap_AIA.png")
        Me.FlagList.Images.SetKeyName(4, "drap_ALA.png")
        Me.FlagList.Images.SetKeyName(5, "drap_ALB.png")
        Me.FlagList.Images.SetKeyName(6, "drap_AND.png")
        Me.FlagList.Images.SetKeyName(7, "drap_ANT.png")
        Me.FlagList.Images.SetKeyName(8, "drap_ARE.png")
        Me.FlagList.Images.SetKeyName(9, "drap_ARG.png")
        Me.FlagList.Images.SetKeyName(10, "drap_ARM.png")
        Me.FlagList.Images.SetKeyName(11, "drap_ASM.png")
        Me.FlagList.Images.SetKeyName(12, "drap_ATF.png")
        Me.FlagList.Images.SetKeyName(13, "drap_ATG.png")
        Me.FlagList.Images.SetKeyName(14, "drap_AUS.png")
        Me.FlagList.Images.SetKeyName(15, "drap_AUT.png")
        Me.FlagList.Images.SetKeyName(16, "drap_AZE.png")
        Me.FlagList.Images.SetKeyName(17, "drap_BDI.png")
        Me.FlagList.Images.SetKeyName(18, "drap_BEL.png")
        Me.FlagList.Images.SetKeyName(19, "drap_BEN.png")
        Me.FlagList.Images.SetKeyName(20, "drap_BFA.png")
        Me.FlagList.Images.SetKeyName(21, "drap_BGD.png")
        Me.FlagList.Images.SetKeyName(22, "drap_BGR.png")
        Me.FlagList.Images.SetKeyName(23, "drap_BHR.png")
        Me.FlagList.Images.SetKeyName(24, "drap_BHS.png")
        Me.FlagList.Images.SetKeyName(25, "drap_BIH.png")
        Me.FlagList.Images.SetKeyName(26, "drap_BLM.png")
        Me.FlagList.Images.SetKeyName(27, "drap_BLR.png")
        Me.FlagList.Images.SetKeyName(28, "drap_BLZ.png")
        Me.FlagList.Images.SetKeyName(29, "drap_BMU.png")
        Me.FlagList.Images.SetKeyName(30, "drap_BOL.png")
        Me.FlagList.Images.SetKeyName(31, "drap_BRA.png")
        Me.FlagList.Images.SetKeyName(32, "drap_BRB.png")
        Me.FlagList.Images.SetKeyName(33, "drap_BTN.png")
        Me.FlagList.Images.SetKeyName(34, "drap_BWA.png")
        Me.FlagList.Images.SetKeyName(35, "drap_CAF.png")
        Me.FlagList.Images.SetKeyName(36, "drap_CAN.png")
        Me.FlagList.Images.SetKeyName(37, "drap_CCK.png")
        Me.FlagList.Images.SetKeyName(38, "drap_CHE.png")
        Me.FlagList.Images.SetKeyName(39, "drap_CHL.png")
        Me.FlagList.Images.SetKeyName(40, "drap_CHN.png")
        Me.FlagList.Images.SetKeyName(41, "drap_CIV.png")
        Me.FlagList.Images.SetKeyName(42, "drap_CMR.png")
        Me.FlagList.Images.SetKeyName(43, "drap_COG.png")
        Me.FlagList.Images.SetKeyName(44, "drap_COK.png")
        Me.FlagList.Images.SetKeyName(45, "drap_COL.png")
        Me.FlagList.Images.SetKeyName(46, "drap_COM.png")
        Me.FlagList.Images.SetKeyName(47, "drap_CPV.png")
        Me.FlagList.Images.SetKeyName(48, "drap_CRI.png")
        Me.FlagList.Images.SetKeyName(49, "drap_CUB.png")
        Me.FlagList.Images.SetKeyName(50, "drap_CUW.png")
        Me.FlagList.Images.SetKeyName(51, "drap_CXR.png")
        Me.FlagList.Images.SetKeyName(52, "drap_CYM.png")
        Me.FlagList.Images.SetKeyName(53, "drap_CYP.png")
        Me.FlagList.Images.SetKeyName(54, "drap_CZE.png")
        Me.FlagList.Images.SetKeyName(55, "drap_DEU.png")
        Me.FlagList.Images.SetKeyName(56, "drap_DJI.png")
        Me.FlagList.Images.SetKeyName(57, "drap_DMA.png")
        Me.FlagList.Images.SetKeyName(58, "drap_DNK.png")
        Me.FlagList.Images.SetKeyName(59, "drap_DOM.png")
        Me.FlagList.Images.SetKeyName(60, "drap_DZA.png")
        Me.FlagList.Images.SetKeyName(61, "drap_ECU.png")
        Me.FlagList.Images.SetKeyName(62, "drap_EGY.png")
        Me.FlagList.Images.SetKeyName(63, "drap_ERI.png")
        Me.FlagList.Images.SetKeyName(64, "drap_ESH.png")
        Me.FlagList.Images.SetKeyName(65, "drap_ESP.png")
        Me.FlagList.Images.SetKeyName(66, "drap_EST.png")
        Me.FlagList.Images.SetKeyName(67, "drap_ETH.png")
        Me.FlagList.Images.SetKeyName(68, "drap_EUR.png")
        Me.FlagList.Images.SetKeyName(69, "drap_FIN.png")
        Me.FlagList.Images.SetKeyName(70, "drap_FJI.png")
        Me.FlagList.Images.SetKeyName(71, "drap_FLK.png")
        Me.FlagList.Images.SetKeyName(72, "drap_FRA.png")
        Me.FlagList.Images.SetKeyName(73, "drap_FRO.png")
        Me.FlagList.Images.SetKeyName(74, "drap_FSM.png")
        Me.FlagList.Images.SetKeyName(75, "drap_GAB.png")
        Me.FlagList.Images.SetKeyName(76, "drap_GBR.png")
        Me.FlagList.Images.SetKeyName(77, "drap_GEO.png")
        Me.FlagList.Images.SetKeyName(78, "drap_GGY.png")
        Me.FlagList.Images.SetKeyName(79, "drap_GHA.png")
        Me.FlagList.Images.SetKeyName(80, "drap_GIB.png")
        Me.FlagList.Images.SetKeyName(81, "drap_GIN.png")
        Me.FlagList.Images.SetKeyName(82, "drap_GMB.png")
        Me.FlagList.Images.SetKeyName(83, "drap_GNB.png")
        Me.FlagList.Images.SetKeyName(84, "drap_GNQ.png")
        Me.FlagList.Images.SetKeyName(85, "drap_GRC.png")
        Me.FlagList.Images.SetKeyName(86, "drap_GRD.png")
        Me.FlagList.Images.SetKeyName(87, "drap_GRL.png")
        Me.FlagList.Images.SetKeyName(88, "drap_GTM.png")
        Me.FlagList.Images.SetKeyName(89, "drap_GUM.png")
        Me.FlagList.Images.SetKeyName(90, "drap_GUY.png")
        Me.FlagList.Images.SetKeyName(91, "drap_HKG.png")
        Me.FlagList.Images.SetKeyName(92, "drap_HND.png")
        Me.FlagList.Images.SetKeyName(93, "drap_HRV.png")
        Me.FlagList.Images.SetKeyName(94, "drap_HTI.png")
        Me.FlagList.Images.SetKeyName(95, "drap_HUN.png")
        Me.FlagList.Images.SetKeyName(96, "drap_IDN.png")
        Me.FlagList.Images.SetKeyName(97, "drap_IMN.png")
        Me.FlagList.Images.SetKeyName(98, "drap_IND.png")
        Me.FlagList.Images.SetKeyName(99, "drap_IRL.png")
        Me.FlagList.Images.SetKeyName(100, "drap_IRN.png")
        Me.FlagList.Images.SetKeyName(101, "drap_IRQ.png")
        Me.FlagList.Images.SetKeyName(102, "drap_ISL.png")
        Me.FlagList.Images.SetKeyName(103, "drap_ISR.png")
        Me.FlagList.Images.SetKeyName(104, "drap_ITA.png")
        Me.FlagList.Images.SetKeyName(105, "drap_JAM.png")
        Me.FlagList.Images.SetKeyName(106, "drap_JEY.png")
        Me.FlagList.Images.SetKeyName(107, "drap_JOR.png")
        Me.FlagList.Images.SetKeyName(108, "drap_JPN.png")
        Me.FlagList.Images.SetKeyName(109, "drap_KAZ.png")
        Me.FlagList.Images.SetKeyName(110, "drap_KEN.png")
        Me.FlagList.Images.SetKeyName(111, "drap_KGZ.png")
        Me.FlagList.Images.SetKeyName(112, "drap_KHM.png")
        Me.FlagList.Images.SetKeyName(113, "drap_KIR.png")
        Me.FlagList.Images.SetKeyName(114, "drap_KNA.png")
        Me.FlagList.Images.SetKeyName(115, "drap_KOR.png")
        Me.FlagList.Images.SetKeyName(116, "drap_KWT.png")
        Me.FlagList.Images.SetKeyName(117, "drap_LBN.png")
        Me.FlagList.Images.SetKeyName(118, "drap_LBR.png")
        Me.FlagList.Images.SetKeyName(119, "drap_LBY.png")
        Me.FlagList.Images.SetKeyName(120, "drap_LCA.png")
        Me.FlagList.Images.SetKeyName(121, "drap_LIE.png")
        Me.FlagList.Images.SetKeyName(122, "drap_LKA.png")
        Me.FlagList.Images.SetKeyName(123, "drap_LSO.png")
        Me.FlagList.Images.SetKeyName(124, "drap_LTU.png")
        Me.FlagList.Images.SetKeyName(125, "drap_LUX.png")
        Me.FlagList.Images.SetKeyName(126, "drap_LVA.png")
        Me.FlagList.Images.SetKeyName(127, "drap_MAC.png")
        Me.FlagList.Images.SetKeyName(128, "drap_MAF.png")
        Me.FlagList.Images.SetKeyName(129, "drap_MAR.png")
        Me.FlagList.Images.SetKeyName(130, "drap_MCO.png")
        Me.FlagList.Images.SetKeyName(131, "drap_MDA.png")
        Me.FlagList.Images.SetKeyName(132, "drap_MDG.png")
        Me.FlagList.Images.SetKeyName(133, "drap_MDV.png")
        Me.FlagList.Images.SetKeyName(134, "drap_MEX.png")
        Me.FlagList.Images.SetKeyName(135, "drap_MHL.png")
        Me.FlagList.Images.SetKeyName(136, "drap_MKD.png")
        Me.FlagList.Images.SetKeyName(137, "drap_MLI.png")
        Me.FlagList.Images.SetKeyName(138, "drap_MLT.png")
        Me.FlagList.Images.SetKeyName(139, "drap_MMR.png")
        Me.FlagList.Images.SetKeyName(140, "drap_MNE.png")
        Me.FlagList.Images.SetKeyName(141, "drap_MNG.png")
        Me.FlagList.Images.SetKeyName(142, "drap_MNP.png")
        Me.FlagList.Images.SetKeyName(143, "drap_MOZ.png")
        Me.FlagList.Images.SetKeyName(144, "drap_MRT.png")
        Me.FlagList.Images.SetKeyName(145, "drap_MSR.png")
        Me.FlagList.Images.SetKeyName(146, "drap_MTQ.png")
        Me.FlagList.Images.SetKeyName(147, "drap_MUS.png")
        Me.FlagList.Images.SetKeyName(148, "drap_MWI.png")
        Me.FlagList.Images.SetKeyName(149, "drap_MYS.png")
        Me.FlagList.Images.SetKeyName(150, "drap_MYT.png")
        Me.FlagList.Images.SetKeyName(151, "drap_NAM.png")
        Me.FlagList.Images.SetKeyName(152, "drap_NCL.png")
        Me.FlagList.Images.SetKeyName(153, "drap_NER.png")
        Me.FlagList.Images.SetKeyName(154, "drap_NFK.png")
        Me.FlagList.Images.SetKeyName(155, "drap_NGA.png")
        Me.FlagList.Images.SetKeyName(156, "drap_NIC.png")
        Me.FlagList.Images.SetKeyName(157, "drap_NIU.png")
        Me.FlagList.Images.SetKeyName(158, "drap_NLD.png")
        Me.FlagList.Images.SetKeyName(159, "drap_NOR.png")
        Me.FlagList.Images.SetKeyName(160, "drap_NPL.png")
        Me.FlagList.Images.SetKeyName(161, "drap_NRU.png")
        Me.FlagList.Images.SetKeyName(162, "drap_NZL.png")
        Me.FlagList.Images.SetKeyName(163, "drap_OMN.png")
        Me.FlagList.Images.SetKeyName(164, "drap_PAK.png")
        Me.FlagList.Images.SetKeyName(165, "drap_PAN.png")
        Me.FlagList.Images.SetKeyName(166, "drap_PCN.png")
        Me.FlagList.Images.SetKeyName(167, "drap_PER.png")
        Me.FlagList.Images.SetKeyName(168, "drap_PHL.png")
        Me.FlagList.Images.SetKeyName(169, "drap_PLW.png")
        Me.FlagList.Images.SetKeyName(170, "drap_PNG.png")
        Me.FlagList.Images.SetKeyName(171, "drap_POL.png")
        Me.FlagList.Images.SetKeyName(172, "drap_PRI.png")
        Me.FlagList.Images.SetKeyName(173, "drap_PRK.png")
        Me.FlagList.Images.SetKeyName(174, "drap_PRT.png")
        Me.FlagList.Images.SetKeyName(175, "drap_PRY.png")
        Me.FlagList.Images.SetKeyName(176, "drap_PSE.png")
        Me.FlagList.Images.SetKeyName(177, "drap_PYF.png")
        Me.FlagList.Images.SetKeyName(178, "drap_QAT.png")
        Me.FlagList.Images.SetKeyName(179, "drap_ROU.png")
        Me.FlagList.Images.SetKeyName(180, "drap_RUS.png")
        Me.FlagList.Images.SetKeyName(181, "drap_RWA.png")
        Me.FlagList.Images.SetKeyName(182, "drap_SAU.png")
        Me.FlagList.Images.SetKeyName(183, "drap_SDN.png")
        Me.FlagList.Images.SetKeyName(184, "drap_SEN.png")
        Me.FlagList.Images.SetKeyName(185, "drap_SGP.png")
        Me.FlagList.Images.SetKeyName(186, "drap_SHN.png")
        Me.FlagList.Images.SetKeyName(187, "drap_SLB.png")
        Me.FlagList.Images.SetKeyName(188, "drap_SLE.png")
        Me.FlagList.Images.SetKeyName(189, "drap_SLV.png")
        Me.FlagList.Images.SetKeyName(190, "drap_SMR.png")
        Me.FlagList.Images.SetKeyName(191, "drap_SOM.png")
        Me.FlagList.Images.SetKeyName(192, "drap_SRB.png")
        Me.FlagList.Images.SetKeyName(193, "drap_STP.png")
        Me.FlagList.Images.SetKeyName(194, "drap_SUR.png")
        Me.FlagList.Images.SetKeyName(195, "drap_SVK.png")
        Me.FlagList.Images.SetKeyName(196, "drap_SVN.png")
        Me.FlagList.Images.SetKeyName(197, "drap_SWE.png")
        Me.FlagList.Images.SetKeyName(198, "drap_SWZ.png")
        Me.FlagList.Images.SetKeyName(199, "drap_SYC.png")
        Me.FlagList.Images.SetKeyName(200, "drap_SYR.png")
        Me.FlagList.Images.SetKeyName(201, "drap_TCA.png")
        Me.FlagList.Images.SetKeyName(202, "drap_TCD.png")
        Me.FlagList.Images.SetKeyName(203, "drap_TGO.png")
        Me.FlagList.Images.SetKeyName(204, "drap_THA.png")
        Me.FlagList.Images.SetKeyName(205, "drap_TJK.png")
        Me.FlagList.Images.SetKeyName(206, "drap_TKL.png")
        Me.FlagList.Images.SetKeyName(207, "drap_TKM.png")
        Me.FlagList.Images.SetKeyName(208, "drap_TLS.png")
        Me.FlagList.Images.SetKeyName(209, "drap_TON.png")
        Me.FlagList.Images.SetKeyName(210, "drap_TTO.png")
        Me.FlagList.Images.SetKeyName(211, "drap_TUN.png")
        Me.FlagList.Images.SetKeyName(212, "drap_TUR.png")
        Me.FlagList.Images.SetKeyName(213, "drap_TUV.png")
        Me.FlagList.Images.SetKeyName(214, "drap_TWN.png")
        Me.FlagList.Images.SetKeyName(215, "drap_TZA.png")
        Me.FlagList.Images.SetKeyName(216, "drap_UGA.png")
        Me.FlagList.Images.SetKeyName(217, "drap_UKR.png")
        Me.FlagList.Images.SetKeyName(218, "drap_URY.png")
        Me.FlagList.Images.SetKeyName(219, "drap_USA.png")
        Me.FlagList.Images.SetKeyName(220, "drap_UZB.png")
        Me.FlagList.Images.SetKeyName(221, "drap_VAT.png")
        Me.FlagList.Images.SetKeyName(222, "drap_VCT.png")
        Me.FlagList.Images.SetKeyName(223, "drap_VEN.png")
        Me.FlagList.Images.SetKeyName(224, "drap_VGB.png")
        Me.FlagList.Images.SetKeyName(225, "drap_VIR.png")
        Me.FlagList.Images.SetKeyName(226, "drap_VNM.png")
        Me.FlagList.Images.SetKeyName(227, "drap_VUT.png")
        Me.FlagList.Images.SetKeyName(228, "drap_WLF.png")
        Me.FlagList.Images.SetKeyName(229, "drap_WSM.png")
        Me.FlagList.Images.SetKeyName(230, "drap_YEM.png")
        Me.FlagList.Images.SetKeyName(231, "drap_ZAF.png")
        Me.FlagList.Images.SetKeyName(232, "drap_ZMB.png")
        Me.FlagList.Images.SetKeyName(233, "drap_ZWE.png")
        '
        'BtnSearchDefPG
        '
        Me.BtnSearchDefPG.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BtnSearchDefPG.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BtnSearchDefPG.FlatAppearance.BorderSize = 0
        Me.BtnSearchDefPG.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BtnSearchDefPG.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BtnSearchDefPG.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.BtnSearchDefPG.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnSearchDefPG.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnSearchDefPG.ForeColor = System.Drawing.Color.Black
        Me.BtnSearchDefPG.Location = New System.Drawing.Point(229, 25)
        Me.BtnSearchDefPG.Name = "BtnSearchDefPG"
        Me.BtnSearchDefPG.Size = New System.Drawing.Size(54, 20)
        Me.BtnSearchDefPG.TabIndex = 63
        Me.BtnSearchDefPG.Text = "&Search"
        Me.BtnSearchDefPG.UseVisualStyleBackColor = False
        '
        'TXTSeachCompDefPG
        '
        Me.TXTSeachCompDefPG.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.TXTSeachCompDefPG.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.TXTSeachCompDefPG.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.TXTSeachCompDefPG.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXTSeachCompDefPG.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXTSeachCompDefPG.ForeColor = System.Drawing.Color.White
        Me.TXTSeachCompDefPG.Location = New System.Drawing.Point(9, 25)
        Me.TXTSeachCompDefPG.Name = "TXTSeachCompDefPG"
        Me.TXTSeachCompDefPG.Size = New System.Drawing.Size(215, 22)
        Me.TXTSeachCompDefPG.TabIndex = 62
        Me.TXTSeachCompDefPG.Text = "Company Name / EfCode / Isin / Ticker ..."
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(5, 63)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(121, 14)
        Me.Label9.TabIndex = 61
        Me.Label9.Text = "My Lists Constituents"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(6, 28)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(95, 14)
        Me.Label4.TabIndex = 60
        Me.Label4.Text = "Company Search"
        '
        'ComboList
        '
        Me.ComboList.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.ComboList.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboList.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboList.ForeColor = System.Drawing.Color.White
        Me.ComboList.FormattingEnabled = True
        Me.ComboList.IntegralHeight = False
        Me.ComboList.Items.AddRange(New Object() {"Domestic", "International", "Regional"})
        Me.ComboList.Location = New System.Drawing.Point(7, 84)
        Me.ComboList.MaxDropDownItems = 10
        Me.ComboList.Name = "ComboList"
        Me.ComboList.Size = New System.Drawing.Size(216, 22)
        Me.ComboList.Sorted = True
        Me.ComboList.TabIndex = 57
        '
        'FormModelLibrary
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(2, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(851, 291)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.OpenModel)
        Me.Controls.Add(Me.TxtDetails)
        Me.Controls.Add(Me.lstModel)
        Me.Controls.Add(Me.lstCateg)
        Me.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormModelLibrary"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Analytics Library"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lstCateg As ListView
    Friend WithEvents lstModel As System.Windows.Forms.ListView
    Friend WithEvents TxtDetails As System.Windows.Forms.TextBox
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents OpenModel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ComboList As System.Windows.Forms.ComboBox
    Friend WithEvents LVIDefPG As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents BtnSearchDefPG As System.Windows.Forms.Button
    Friend WithEvents TXTSeachCompDefPG As System.Windows.Forms.TextBox
    Friend WithEvents FlagList As System.Windows.Forms.ImageList
End Class
