Partial Class FormQuickReportWizard
    Inherits System.Windows.Forms.Form
    
    '''<summary>
    '''Required method for Designer support - do not modify
    '''the contents of this method with the code editor.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormQuickReportWizard))
        Me.FlagList = New System.Windows.Forms.ImageList(Me.components)
        Me.MenuUnivers = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageListField = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.MenuItems = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Delete = New System.Windows.Forms.ToolStripMenuItem()
        Me.LinkTitleThree = New System.Windows.Forms.LinkLabel()
        Me.LinkTitleTwo = New System.Windows.Forms.LinkLabel()
        Me.LinkTitleOne = New System.Windows.Forms.LinkLabel()
        Me.lblSeparetor = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ButtonDownItems = New System.Windows.Forms.Button()
        Me.ButtonUpItems = New System.Windows.Forms.Button()
        Me.ButtonUpUnivers = New System.Windows.Forms.Button()
        Me.ButtonDownUnivers = New System.Windows.Forms.Button()
        Me.FlpUniversGroup = New System.Windows.Forms.FlowLayoutPanel()
        Me.UniversGroup = New System.Windows.Forms.Panel()
        Me.lblWarningDeprecated = New System.Windows.Forms.Label()
        Me.gifWait = New System.Windows.Forms.PictureBox()
        Me.linkBrowseIndexConstituents = New System.Windows.Forms.LinkLabel()
        Me.linkBrowseList = New System.Windows.Forms.LinkLabel()
        Me.btnRemoveAllInstruments = New System.Windows.Forms.Button()
        Me.chkExcludeInactive = New System.Windows.Forms.CheckBox()
        Me.lblWarningNoComp = New System.Windows.Forms.Label()
        Me.txtCompanySearch = New System.Windows.Forms.TextBox()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.btnGoToStepTwo = New System.Windows.Forms.Button()
        Me.AutoCompleteListView = New System.Windows.Forms.ListView()
        Me.colName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColType = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.UniverseSelection = New System.Windows.Forms.ListView()
        Me.colUnivName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colUnivType = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lblUniverseSelection = New System.Windows.Forms.Label()
        Me.FlpItemGroup = New System.Windows.Forms.FlowLayoutPanel()
        Me.ItemGroup = New System.Windows.Forms.Panel()
        Me.lblWarningNoItems = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.lblTemplateName = New System.Windows.Forms.Label()
        Me.cmdDeleteTemplate = New System.Windows.Forms.Button()
        Me.lblTemplateCreation = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.btnRemoveAllFields = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnFieldSearch = New System.Windows.Forms.Button()
        Me.txtFieldSearch = New System.Windows.Forms.TextBox()
        Me.GBFilter = New System.Windows.Forms.GroupBox()
        Me.PictBS = New System.Windows.Forms.PictureBox()
        Me.ChkSandP = New System.Windows.Forms.CheckBox()
        Me.PictBTS = New System.Windows.Forms.PictureBox()
        Me.ChkTS = New System.Windows.Forms.CheckBox()
        Me.PictBW = New System.Windows.Forms.PictureBox()
        Me.ChkJaltarel = New System.Windows.Forms.CheckBox()
        Me.PictBM = New System.Windows.Forms.PictureBox()
        Me.PictBI = New System.Windows.Forms.PictureBox()
        Me.ChkWvb = New System.Windows.Forms.CheckBox()
        Me.ChkWVBReported = New System.Windows.Forms.CheckBox()
        Me.ChkMorningStar = New System.Windows.Forms.CheckBox()
        Me.PictBWReported = New System.Windows.Forms.PictureBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.lblFieldCategory = New System.Windows.Forms.Label()
        Me.lblFieldPeriod = New System.Windows.Forms.Label()
        Me.lblFieldProvider = New System.Windows.Forms.Label()
        Me.lblFieldFamily = New System.Windows.Forms.Label()
        Me.lblFieldName = New System.Windows.Forms.Label()
        Me.lblFieldID = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.lblCategName = New System.Windows.Forms.Label()
        Me.lstfield = New System.Windows.Forms.ListView()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.btnAddField = New System.Windows.Forms.Button()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TreeView = New System.Windows.Forms.TreeView()
        Me.btnRemoveField = New System.Windows.Forms.Button()
        Me.LabelitemSelected = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.LoadTemplate = New System.Windows.Forms.Button()
        Me.cmbMyTemplate = New System.Windows.Forms.ComboBox()
        Me.ItemsSelection = New System.Windows.Forms.ListView()
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader8 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader9 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader10 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.btn_item_8 = New System.Windows.Forms.Button()
        Me.btnBackToStepOne = New System.Windows.Forms.Button()
        Me.txtSaveTemplate = New System.Windows.Forms.TextBox()
        Me.SaveTemplate = New System.Windows.Forms.Button()
        Me.btnGoToStepThree = New System.Windows.Forms.Button()
        Me.btn_item_7 = New System.Windows.Forms.Button()
        Me.btn_item_4 = New System.Windows.Forms.Button()
        Me.btn_item_5 = New System.Windows.Forms.Button()
        Me.btn_item_3 = New System.Windows.Forms.Button()
        Me.btn_item_1 = New System.Windows.Forms.Button()
        Me.btn_item_2 = New System.Windows.Forms.Button()
        Me.FlpOptionsGroup = New System.Windows.Forms.FlowLayoutPanel()
        Me.OptionsGroup = New System.Windows.Forms.Panel()
        Me.InfosComment = New System.Windows.Forms.PictureBox()
        Me.InfosCompanyCode = New System.Windows.Forms.PictureBox()
        Me.InfoHeader = New System.Windows.Forms.PictureBox()
        Me.cmbTsComment = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cmbLastY = New System.Windows.Forms.ComboBox()
        Me.CMBMergeEfcode = New System.Windows.Forms.ComboBox()
        Me.lblHeaderContent = New System.Windows.Forms.Label()
        Me.cmbHeaderContent = New System.Windows.Forms.ComboBox()
        Me.InfoCurrency = New System.Windows.Forms.PictureBox()
        Me.lblOutputLocation = New System.Windows.Forms.Label()
        Me.cmbOutputLocation = New System.Windows.Forms.ComboBox()
        Me.lblCurrency = New System.Windows.Forms.Label()
        Me.lblNAValue = New System.Windows.Forms.Label()
        Me.txtNAValue = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.lblTableFormat = New System.Windows.Forms.Label()
        Me.lblUnits = New System.Windows.Forms.Label()
        Me.cmbDataUnit = New System.Windows.Forms.ComboBox()
        Me.cmbCurrency = New FenraLin.MultiColumnComboBox()
        Me.Preview = New System.Windows.Forms.PictureBox()
        Me.cmbFormat = New System.Windows.Forms.ComboBox()
        Me.btnBackToStepTwo = New System.Windows.Forms.Button()
        Me.lblWarningActiveSheet = New System.Windows.Forms.Label()
        Me.GenerateQR = New System.Windows.Forms.Button()
        Me.MenuUnivers.SuspendLayout()
        Me.MenuItems.SuspendLayout()
        Me.FlpUniversGroup.SuspendLayout()
        Me.UniversGroup.SuspendLayout()
        CType(Me.gifWait, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FlpItemGroup.SuspendLayout()
        Me.ItemGroup.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GBFilter.SuspendLayout()
        CType(Me.PictBS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictBTS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictBW, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictBM, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictBI, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictBWReported, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        Me.FlpOptionsGroup.SuspendLayout()
        Me.OptionsGroup.SuspendLayout()
        CType(Me.InfosComment, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InfosCompanyCode, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InfoHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InfoCurrency, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Preview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        'FlagList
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
        Me.FlagList.Images.SetKeyName(234, "MyIcon")
        'MenuUnivers
        Me.MenuUnivers.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1})
        Me.MenuUnivers.Name = "MenuUnivers"
        Me.MenuUnivers.Size = New System.Drawing.Size(118, 26)
        'ToolStripMenuItem1
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(117, 22)
        Me.ToolStripMenuItem1.Text = "Remove"
        'ImageListField
        Me.ImageListField.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageListField.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageListField.TransparentColor = System.Drawing.Color.Transparent
        'ImageList
        Me.ImageList.ImageStream = CType(resources.GetObject("ImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList.Images.SetKeyName(0, "21.png")
        Me.ImageList.Images.SetKeyName(1, "20.png")
        Me.ImageList.Images.SetKeyName(2, "FieldF.png")
        Me.ImageList.Images.SetKeyName(3, "FieldI.png")
        Me.ImageList.Images.SetKeyName(4, "FieldW.png")
        Me.ImageList.Images.SetKeyName(5, "TS.png")
        Me.ImageList.Images.SetKeyName(6, "FieldM.png")
        Me.ImageList.Images.SetKeyName(7, "FieldS.png")
        'MenuItems
        Me.MenuItems.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Delete})
        Me.MenuItems.Name = "MenuUnivers"
        Me.MenuItems.Size = New System.Drawing.Size(118, 26)
        'Delete
        Me.Delete.Name = "Delete"
        Me.Delete.Size = New System.Drawing.Size(117, 22)
        Me.Delete.Text = "Remove"
        'LinkTitleThree
        Me.LinkTitleThree.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(173, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.LinkTitleThree.AutoSize = True
        Me.LinkTitleThree.BackColor = System.Drawing.Color.Transparent
        Me.LinkTitleThree.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkTitleThree.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.LinkTitleThree.LinkColor = System.Drawing.Color.LightGray
        Me.LinkTitleThree.Location = New System.Drawing.Point(243, 5)
        Me.LinkTitleThree.Name = "LinkTitleThree"
        Me.LinkTitleThree.Size = New System.Drawing.Size(110, 19)
        Me.LinkTitleThree.TabIndex = 28
        Me.LinkTitleThree.TabStop = True
        Me.LinkTitleThree.Text = "Output Settings"
        'LinkTitleTwo
        Me.LinkTitleTwo.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(173, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.LinkTitleTwo.AutoSize = True
        Me.LinkTitleTwo.BackColor = System.Drawing.Color.Transparent
        Me.LinkTitleTwo.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkTitleTwo.ForeColor = System.Drawing.Color.White
        Me.LinkTitleTwo.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.LinkTitleTwo.LinkColor = System.Drawing.Color.LightGray
        Me.LinkTitleTwo.Location = New System.Drawing.Point(151, 5)
        Me.LinkTitleTwo.Name = "LinkTitleTwo"
        Me.LinkTitleTwo.Size = New System.Drawing.Size(80, 19)
        Me.LinkTitleTwo.TabIndex = 29
        Me.LinkTitleTwo.TabStop = True
        Me.LinkTitleTwo.Text = "Data Items"
        'LinkTitleOne
        Me.LinkTitleOne.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(173, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.LinkTitleOne.AutoSize = True
        Me.LinkTitleOne.BackColor = System.Drawing.Color.Transparent
        Me.LinkTitleOne.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkTitleOne.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.LinkTitleOne.LinkColor = System.Drawing.Color.White
        Me.LinkTitleOne.Location = New System.Drawing.Point(8, 5)
        Me.LinkTitleOne.Name = "LinkTitleOne"
        Me.LinkTitleOne.Size = New System.Drawing.Size(132, 19)
        Me.LinkTitleOne.TabIndex = 30
        Me.LinkTitleOne.TabStop = True
        Me.LinkTitleOne.Text = "Company Selection"
        'lblSeparetor
        Me.lblSeparetor.AutoSize = True
        Me.lblSeparetor.BackColor = System.Drawing.Color.Transparent
        Me.lblSeparetor.Font = New System.Drawing.Font("Calibri", 12.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSeparetor.ForeColor = System.Drawing.Color.LightGray
        Me.lblSeparetor.Location = New System.Drawing.Point(136, 5)
        Me.lblSeparetor.Name = "lblSeparetor"
        Me.lblSeparetor.Size = New System.Drawing.Size(18, 21)
        Me.lblSeparetor.TabIndex = 79
        Me.lblSeparetor.Text = ">"
        'Label2
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Calibri", 12.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.LightGray
        Me.Label2.Location = New System.Drawing.Point(229, 5)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(18, 21)
        Me.Label2.TabIndex = 80
        Me.Label2.Text = ">"
        'ButtonDownItems
        Me.ButtonDownItems.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ButtonDownItems.BackgroundImage = CType(resources.GetObject("ButtonDownItems.BackgroundImage"), System.Drawing.Image)
        Me.ButtonDownItems.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.ButtonDownItems.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ButtonDownItems.FlatAppearance.BorderSize = 0
        Me.ButtonDownItems.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ButtonDownItems.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ButtonDownItems.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ButtonDownItems.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonDownItems.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonDownItems.ForeColor = System.Drawing.Color.Black
        Me.ButtonDownItems.Location = New System.Drawing.Point(360, 613)
        Me.ButtonDownItems.Name = "ButtonDownItems"
        Me.ButtonDownItems.Size = New System.Drawing.Size(35, 23)
        Me.ButtonDownItems.TabIndex = 87
        Me.ToolTip1.SetToolTip(Me.ButtonDownItems, "Down")
        Me.ButtonDownItems.UseVisualStyleBackColor = False
        'ButtonUpItems
        Me.ButtonUpItems.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ButtonUpItems.BackgroundImage = CType(resources.GetObject("ButtonUpItems.BackgroundImage"), System.Drawing.Image)
        Me.ButtonUpItems.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.ButtonUpItems.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ButtonUpItems.FlatAppearance.BorderSize = 0
        Me.ButtonUpItems.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ButtonUpItems.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ButtonUpItems.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ButtonUpItems.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonUpItems.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonUpItems.ForeColor = System.Drawing.Color.Black
        Me.ButtonUpItems.Location = New System.Drawing.Point(319, 613)
        Me.ButtonUpItems.Name = "ButtonUpItems"
        Me.ButtonUpItems.Size = New System.Drawing.Size(35, 23)
        Me.ButtonUpItems.TabIndex = 86
        Me.ToolTip1.SetToolTip(Me.ButtonUpItems, "Up")
        Me.ButtonUpItems.UseVisualStyleBackColor = False
        'ButtonUpUnivers
        Me.ButtonUpUnivers.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ButtonUpUnivers.BackgroundImage = CType(resources.GetObject("ButtonUpUnivers.BackgroundImage"), System.Drawing.Image)
        Me.ButtonUpUnivers.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.ButtonUpUnivers.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ButtonUpUnivers.FlatAppearance.BorderSize = 0
        Me.ButtonUpUnivers.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ButtonUpUnivers.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ButtonUpUnivers.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ButtonUpUnivers.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonUpUnivers.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonUpUnivers.ForeColor = System.Drawing.Color.Black
        Me.ButtonUpUnivers.Location = New System.Drawing.Point(11, 580)
        Me.ButtonUpUnivers.Name = "ButtonUpUnivers"
        Me.ButtonUpUnivers.Size = New System.Drawing.Size(35, 23)
        Me.ButtonUpUnivers.TabIndex = 87
        Me.ToolTip1.SetToolTip(Me.ButtonUpUnivers, "Up")
        Me.ButtonUpUnivers.UseVisualStyleBackColor = False
        'ButtonDownUnivers
        Me.ButtonDownUnivers.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ButtonDownUnivers.BackgroundImage = CType(resources.GetObject("ButtonDownUnivers.BackgroundImage"), System.Drawing.Image)
        Me.ButtonDownUnivers.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.ButtonDownUnivers.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ButtonDownUnivers.FlatAppearance.BorderSize = 0
        Me.ButtonDownUnivers.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ButtonDownUnivers.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ButtonDownUnivers.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ButtonDownUnivers.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonDownUnivers.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonDownUnivers.ForeColor = System.Drawing.Color.Black
        Me.ButtonDownUnivers.Location = New System.Drawing.Point(52, 580)
        Me.ButtonDownUnivers.Name = "ButtonDownUnivers"
        Me.ButtonDownUnivers.Size = New System.Drawing.Size(35, 23)
        Me.ButtonDownUnivers.TabIndex = 88
        Me.ToolTip1.SetToolTip(Me.ButtonDownUnivers, "Down")
        Me.ButtonDownUnivers.UseVisualStyleBackColor = False
        'FlpUniversGroup
        Me.FlpUniversGroup.AutoScroll = True
        Me.FlpUniversGroup.Controls.Add(Me.UniversGroup)
        Me.FlpUniversGroup.Location = New System.Drawing.Point(13, 27)
        Me.FlpUniversGroup.Name = "FlpUniversGroup"
        Me.FlpUniversGroup.Size = New System.Drawing.Size(366, 696)
        Me.FlpUniversGroup.TabIndex = 82
        'UniversGroup
        Me.UniversGroup.AutoScroll = True
        Me.UniversGroup.BackColor = System.Drawing.Color.Transparent
        Me.UniversGroup.Controls.Add(Me.lblWarningDeprecated)
        Me.UniversGroup.Controls.Add(Me.ButtonDownUnivers)
        Me.UniversGroup.Controls.Add(Me.ButtonUpUnivers)
        Me.UniversGroup.Controls.Add(Me.gifWait)
        Me.UniversGroup.Controls.Add(Me.linkBrowseIndexConstituents)
        Me.UniversGroup.Controls.Add(Me.linkBrowseList)
        Me.UniversGroup.Controls.Add(Me.btnRemoveAllInstruments)
        Me.UniversGroup.Controls.Add(Me.chkExcludeInactive)
        Me.UniversGroup.Controls.Add(Me.lblWarningNoComp)
        Me.UniversGroup.Controls.Add(Me.txtCompanySearch)
        Me.UniversGroup.Controls.Add(Me.btnSearch)
        Me.UniversGroup.Controls.Add(Me.btnGoToStepTwo)
        Me.UniversGroup.Controls.Add(Me.AutoCompleteListView)
        Me.UniversGroup.Controls.Add(Me.UniverseSelection)
        Me.UniversGroup.Controls.Add(Me.lblUniverseSelection)
        Me.UniversGroup.ForeColor = System.Drawing.Color.White
        Me.UniversGroup.Location = New System.Drawing.Point(3, 3)
        Me.UniversGroup.Name = "UniversGroup"
        Me.UniversGroup.Size = New System.Drawing.Size(360, 690)
        Me.UniversGroup.TabIndex = 25
        'lblWarningDeprecated
        Me.lblWarningDeprecated.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblWarningDeprecated.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lblWarningDeprecated.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarningDeprecated.ForeColor = System.Drawing.Color.Black
        Me.lblWarningDeprecated.Location = New System.Drawing.Point(11, 611)
        Me.lblWarningDeprecated.Name = "lblWarningDeprecated"
        Me.lblWarningDeprecated.Size = New System.Drawing.Size(338, 32)
        Me.lblWarningDeprecated.TabIndex = 89
        Me.lblWarningDeprecated.Text = "Quick Report will be deprecated end of 2021." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Please use INFGET() function instead."
        Me.lblWarningDeprecated.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'gifWait
        Me.gifWait.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gifWait.Image = CType(resources.GetObject("gifWait.Image"), System.Drawing.Image)
        Me.gifWait.Location = New System.Drawing.Point(220, 578)
        Me.gifWait.Name = "gifWait"
        Me.gifWait.Size = New System.Drawing.Size(24, 24)
        Me.gifWait.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.gifWait.TabIndex = 80
        Me.gifWait.TabStop = False
        Me.gifWait.Visible = False
        'linkBrowseIndexConstituents
        Me.linkBrowseIndexConstituents.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(173, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.linkBrowseIndexConstituents.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.linkBrowseIndexConstituents.AutoSize = True
        Me.linkBrowseIndexConstituents.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.linkBrowseIndexConstituents.LinkColor = System.Drawing.Color.Gainsboro
        Me.linkBrowseIndexConstituents.Location = New System.Drawing.Point(198, 74)
        Me.linkBrowseIndexConstituents.Name = "linkBrowseIndexConstituents"
        Me.linkBrowseIndexConstituents.Size = New System.Drawing.Size(151, 14)
        Me.linkBrowseIndexConstituents.TabIndex = 79
        Me.linkBrowseIndexConstituents.TabStop = True
        Me.linkBrowseIndexConstituents.Text = "Browse Index Constituents"
        Me.linkBrowseIndexConstituents.VisitedLinkColor = System.Drawing.Color.Gainsboro
        Me.linkBrowseIndexConstituents.Visible = False
        'linkBrowseList
        Me.linkBrowseList.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(173, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.linkBrowseList.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.linkBrowseList.AutoSize = True
        Me.linkBrowseList.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.linkBrowseList.LinkColor = System.Drawing.Color.Gainsboro
        Me.linkBrowseList.Location = New System.Drawing.Point(256, 52)
        Me.linkBrowseList.Name = "linkBrowseList"
        Me.linkBrowseList.Size = New System.Drawing.Size(93, 14)
        Me.linkBrowseList.TabIndex = 78
        Me.linkBrowseList.TabStop = True
        Me.linkBrowseList.Text = "Browse My Lists"
        Me.linkBrowseList.VisitedLinkColor = System.Drawing.Color.Gainsboro
        'btnRemoveAllInstruments
        Me.btnRemoveAllInstruments.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRemoveAllInstruments.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnRemoveAllInstruments.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnRemoveAllInstruments.FlatAppearance.BorderSize = 0
        Me.btnRemoveAllInstruments.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnRemoveAllInstruments.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnRemoveAllInstruments.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnRemoveAllInstruments.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRemoveAllInstruments.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRemoveAllInstruments.ForeColor = System.Drawing.Color.Black
        Me.btnRemoveAllInstruments.Location = New System.Drawing.Point(250, 578)
        Me.btnRemoveAllInstruments.Name = "btnRemoveAllInstruments"
        Me.btnRemoveAllInstruments.Size = New System.Drawing.Size(99, 23)
        Me.btnRemoveAllInstruments.TabIndex = 5
        Me.btnRemoveAllInstruments.Text = "Remove All"
        Me.btnRemoveAllInstruments.UseVisualStyleBackColor = False
        'chkExcludeInactive
        Me.chkExcludeInactive.AutoSize = True
        Me.chkExcludeInactive.Checked = True
        Me.chkExcludeInactive.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkExcludeInactive.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkExcludeInactive.Location = New System.Drawing.Point(11, 51)
        Me.chkExcludeInactive.Name = "chkExcludeInactive"
        Me.chkExcludeInactive.Size = New System.Drawing.Size(175, 18)
        Me.chkExcludeInactive.TabIndex = 3
        Me.chkExcludeInactive.Text = "Exclude inactive companies"
        Me.chkExcludeInactive.UseVisualStyleBackColor = True
        'lblWarningNoComp
        Me.lblWarningNoComp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblWarningNoComp.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(75, Byte), Integer))
        Me.lblWarningNoComp.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarningNoComp.ForeColor = System.Drawing.Color.White
        Me.lblWarningNoComp.Location = New System.Drawing.Point(11, 650)
        Me.lblWarningNoComp.Name = "lblWarningNoComp"
        Me.lblWarningNoComp.Size = New System.Drawing.Size(252, 32)
        Me.lblWarningNoComp.TabIndex = 77
        Me.lblWarningNoComp.Text = "Please select instruments" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "before moving to step 2"
        Me.lblWarningNoComp.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtCompanySearch
        Me.txtCompanySearch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCompanySearch.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.txtCompanySearch.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.txtCompanySearch.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.txtCompanySearch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCompanySearch.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCompanySearch.ForeColor = System.Drawing.Color.White
        Me.txtCompanySearch.Location = New System.Drawing.Point(11, 17)
        Me.txtCompanySearch.Name = "txtCompanySearch"
        Me.txtCompanySearch.Size = New System.Drawing.Size(278, 22)
        Me.txtCompanySearch.TabIndex = 1
        Me.txtCompanySearch.Text = "Enter a Company Name, Code, ISIN or Ticker"
        'btnSearch
        Me.btnSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSearch.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnSearch.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnSearch.FlatAppearance.BorderSize = 0
        Me.btnSearch.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnSearch.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnSearch.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnSearch.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSearch.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSearch.ForeColor = System.Drawing.Color.Black
        Me.btnSearch.Location = New System.Drawing.Point(295, 17)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(54, 22)
        Me.btnSearch.TabIndex = 2
        Me.btnSearch.Text = "Search"
        Me.btnSearch.UseVisualStyleBackColor = False
        'btnGoToStepTwo
        Me.btnGoToStepTwo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnGoToStepTwo.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnGoToStepTwo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnGoToStepTwo.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnGoToStepTwo.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnGoToStepTwo.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnGoToStepTwo.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnGoToStepTwo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGoToStepTwo.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGoToStepTwo.ForeColor = System.Drawing.Color.Black
        Me.btnGoToStepTwo.Location = New System.Drawing.Point(269, 650)
        Me.btnGoToStepTwo.Name = "btnGoToStepTwo"
        Me.btnGoToStepTwo.Size = New System.Drawing.Size(80, 32)
        Me.btnGoToStepTwo.TabIndex = 6
        Me.btnGoToStepTwo.Text = "Next"
        Me.btnGoToStepTwo.UseVisualStyleBackColor = False
        'AutoCompleteListView
        Me.AutoCompleteListView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AutoCompleteListView.AutoArrange = False
        Me.AutoCompleteListView.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.AutoCompleteListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colName, Me.ColType})
        Me.AutoCompleteListView.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AutoCompleteListView.ForeColor = System.Drawing.Color.White
        Me.AutoCompleteListView.FullRowSelect = True
        Me.AutoCompleteListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.AutoCompleteListView.HideSelection = False
        Me.AutoCompleteListView.LargeImageList = Me.FlagList
        Me.AutoCompleteListView.Location = New System.Drawing.Point(11, 41)
        Me.AutoCompleteListView.MultiSelect = False
        Me.AutoCompleteListView.Name = "AutoCompleteListView"
        Me.AutoCompleteListView.ShowItemToolTips = True
        Me.AutoCompleteListView.Size = New System.Drawing.Size(338, 50)
        Me.AutoCompleteListView.SmallImageList = Me.FlagList
        Me.AutoCompleteListView.TabIndex = 8
        Me.AutoCompleteListView.TileSize = New System.Drawing.Size(250, 10)
        Me.AutoCompleteListView.UseCompatibleStateImageBehavior = False
        Me.AutoCompleteListView.View = System.Windows.Forms.View.Details
        'colName
        Me.colName.Text = "Company Name"
        Me.colName.Width = 240
        'ColType
        Me.ColType.Text = "Ticker"
        Me.ColType.Width = 73
        'UniverseSelection
        Me.UniverseSelection.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UniverseSelection.AutoArrange = False
        Me.UniverseSelection.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.UniverseSelection.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.UniverseSelection.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colUnivName, Me.colUnivType})
        Me.UniverseSelection.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UniverseSelection.ForeColor = System.Drawing.Color.White
        Me.UniverseSelection.FullRowSelect = True
        Me.UniverseSelection.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.UniverseSelection.HideSelection = False
        Me.UniverseSelection.LargeImageList = Me.FlagList
        Me.UniverseSelection.Location = New System.Drawing.Point(11, 109)
        Me.UniverseSelection.Name = "UniverseSelection"
        Me.UniverseSelection.ShowItemToolTips = True
        Me.UniverseSelection.Size = New System.Drawing.Size(338, 463)
        Me.UniverseSelection.SmallImageList = Me.FlagList
        Me.UniverseSelection.TabIndex = 4
        Me.UniverseSelection.TileSize = New System.Drawing.Size(235, 20)
        Me.UniverseSelection.UseCompatibleStateImageBehavior = False
        Me.UniverseSelection.View = System.Windows.Forms.View.Details
        'colUnivName
        Me.colUnivName.Text = "Company Name"
        Me.colUnivName.Width = 239
        'colUnivType
        Me.colUnivType.Text = "Ticker"
        Me.colUnivType.Width = 73
        'lblUniverseSelection
        Me.lblUniverseSelection.AutoSize = True
        Me.lblUniverseSelection.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUniverseSelection.Location = New System.Drawing.Point(11, 91)
        Me.lblUniverseSelection.Name = "lblUniverseSelection"
        Me.lblUniverseSelection.Size = New System.Drawing.Size(75, 14)
        Me.lblUniverseSelection.TabIndex = 52
        Me.lblUniverseSelection.Text = "My Selection"
        'FlpItemGroup
        Me.FlpItemGroup.AutoScroll = True
        Me.FlpItemGroup.Controls.Add(Me.ItemGroup)
        Me.FlpItemGroup.Location = New System.Drawing.Point(384, 27)
        Me.FlpItemGroup.Name = "FlpItemGroup"
        Me.FlpItemGroup.Size = New System.Drawing.Size(745, 696)
        Me.FlpItemGroup.TabIndex = 83
        'ItemGroup
        Me.ItemGroup.Controls.Add(Me.ButtonDownItems)
        Me.ItemGroup.Controls.Add(Me.ButtonUpItems)
        Me.ItemGroup.Controls.Add(Me.lblWarningNoItems)
        Me.ItemGroup.Controls.Add(Me.Label21)
        Me.ItemGroup.Controls.Add(Me.GroupBox4)
        Me.ItemGroup.Controls.Add(Me.btnRemoveAllFields)
        Me.ItemGroup.Controls.Add(Me.GroupBox2)
        Me.ItemGroup.Controls.Add(Me.btnRemoveField)
        Me.ItemGroup.Controls.Add(Me.LabelitemSelected)
        Me.ItemGroup.Controls.Add(Me.Label11)
        Me.ItemGroup.Controls.Add(Me.LoadTemplate)
        Me.ItemGroup.Controls.Add(Me.cmbMyTemplate)
        Me.ItemGroup.Controls.Add(Me.ItemsSelection)
        Me.ItemGroup.Controls.Add(Me.btn_item_8)
        Me.ItemGroup.Controls.Add(Me.btnBackToStepOne)
        Me.ItemGroup.Controls.Add(Me.txtSaveTemplate)
        Me.ItemGroup.Controls.Add(Me.SaveTemplate)
        Me.ItemGroup.Controls.Add(Me.btnGoToStepThree)
        Me.ItemGroup.Controls.Add(Me.btn_item_7)
        Me.ItemGroup.Controls.Add(Me.btn_item_4)
        Me.ItemGroup.Controls.Add(Me.btn_item_5)
        Me.ItemGroup.Controls.Add(Me.btn_item_3)
        Me.ItemGroup.Controls.Add(Me.btn_item_1)
        Me.ItemGroup.Controls.Add(Me.btn_item_2)
        Me.ItemGroup.ForeColor = System.Drawing.Color.White
        Me.ItemGroup.Location = New System.Drawing.Point(3, 3)
        Me.ItemGroup.Name = "ItemGroup"
        Me.ItemGroup.Size = New System.Drawing.Size(739, 690)
        Me.ItemGroup.TabIndex = 11
        'lblWarningNoItems
        Me.lblWarningNoItems.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblWarningNoItems.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(75, Byte), Integer))
        Me.lblWarningNoItems.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarningNoItems.ForeColor = System.Drawing.Color.White
        Me.lblWarningNoItems.Location = New System.Drawing.Point(398, 650)
        Me.lblWarningNoItems.Name = "lblWarningNoItems"
        Me.lblWarningNoItems.Size = New System.Drawing.Size(248, 32)
        Me.lblWarningNoItems.TabIndex = 85
        Me.lblWarningNoItems.Text = "Please select items before moving to step 3"
        Me.lblWarningNoItems.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblWarningNoItems.Visible = False
        'Label21
        Me.Label21.AutoSize = True
        Me.Label21.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(3, 490)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(123, 14)
        Me.Label21.TabIndex = 84
        Me.Label21.Text = "Template Description"
        Me.Label21.Visible = False
        'GroupBox4
        Me.GroupBox4.Controls.Add(Me.lblTemplateName)
        Me.GroupBox4.Controls.Add(Me.cmdDeleteTemplate)
        Me.GroupBox4.Controls.Add(Me.lblTemplateCreation)
        Me.GroupBox4.Controls.Add(Me.Label31)
        Me.GroupBox4.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox4.Location = New System.Drawing.Point(6, 500)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(307, 102)
        Me.GroupBox4.TabIndex = 83
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Visible = False
        'lblTemplateName
        Me.lblTemplateName.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTemplateName.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTemplateName.Location = New System.Drawing.Point(3, 18)
        Me.lblTemplateName.Name = "lblTemplateName"
        Me.lblTemplateName.Size = New System.Drawing.Size(301, 32)
        Me.lblTemplateName.TabIndex = 47
        Me.lblTemplateName.Text = "Label21"
        Me.lblTemplateName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        'cmdDeleteTemplate
        Me.cmdDeleteTemplate.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdDeleteTemplate.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdDeleteTemplate.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdDeleteTemplate.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdDeleteTemplate.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.cmdDeleteTemplate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdDeleteTemplate.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDeleteTemplate.ForeColor = System.Drawing.Color.Black
        Me.cmdDeleteTemplate.Location = New System.Drawing.Point(240, 74)
        Me.cmdDeleteTemplate.Name = "cmdDeleteTemplate"
        Me.cmdDeleteTemplate.Size = New System.Drawing.Size(61, 22)
        Me.cmdDeleteTemplate.TabIndex = 46
        Me.cmdDeleteTemplate.Text = "Delete"
        Me.cmdDeleteTemplate.UseVisualStyleBackColor = False
        'lblTemplateCreation
        Me.lblTemplateCreation.AutoSize = True
        Me.lblTemplateCreation.Location = New System.Drawing.Point(92, 58)
        Me.lblTemplateCreation.Name = "lblTemplateCreation"
        Me.lblTemplateCreation.Size = New System.Drawing.Size(49, 14)
        Me.lblTemplateCreation.TabIndex = 7
        Me.lblTemplateCreation.Text = "Label22"
        'Label31
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(6, 58)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(81, 14)
        Me.Label31.TabIndex = 1
        Me.Label31.Text = "Creation Date"
        'btnRemoveAllFields
        Me.btnRemoveAllFields.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnRemoveAllFields.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnRemoveAllFields.FlatAppearance.BorderSize = 0
        Me.btnRemoveAllFields.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnRemoveAllFields.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnRemoveAllFields.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnRemoveAllFields.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRemoveAllFields.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRemoveAllFields.ForeColor = System.Drawing.Color.Black
        Me.btnRemoveAllFields.Location = New System.Drawing.Point(493, 613)
        Me.btnRemoveAllFields.Name = "btnRemoveAllFields"
        Me.btnRemoveAllFields.Size = New System.Drawing.Size(85, 23)
        Me.btnRemoveAllFields.TabIndex = 82
        Me.btnRemoveAllFields.Text = "Remove All"
        Me.btnRemoveAllFields.UseVisualStyleBackColor = False
        'GroupBox2
        Me.GroupBox2.Controls.Add(Me.Label20)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.btnFieldSearch)
        Me.GroupBox2.Controls.Add(Me.txtFieldSearch)
        Me.GroupBox2.Controls.Add(Me.GBFilter)
        Me.GroupBox2.Controls.Add(Me.GroupBox3)
        Me.GroupBox2.Controls.Add(Me.Button1)
        Me.GroupBox2.Controls.Add(Me.lblCategName)
        Me.GroupBox2.Controls.Add(Me.lstfield)
        Me.GroupBox2.Controls.Add(Me.Label13)
        Me.GroupBox2.Controls.Add(Me.btnAddField)
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.TreeView)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 66)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(727, 346)
        Me.GroupBox2.TabIndex = 81
        Me.GroupBox2.TabStop = False
        'Label20
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(4, 208)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(147, 14)
        Me.Label20.TabIndex = 79
        Me.Label20.Text = "Selected Item Description"
        'Label1
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(5, 51)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(81, 14)
        Me.Label1.TabIndex = 78
        Me.Label1.Text = "Search Filters"
        'btnFieldSearch
        Me.btnFieldSearch.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnFieldSearch.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnFieldSearch.FlatAppearance.BorderSize = 0
        Me.btnFieldSearch.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnFieldSearch.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnFieldSearch.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnFieldSearch.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnFieldSearch.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnFieldSearch.ForeColor = System.Drawing.Color.Black
        Me.btnFieldSearch.Location = New System.Drawing.Point(228, 28)
        Me.btnFieldSearch.Name = "btnFieldSearch"
        Me.btnFieldSearch.Size = New System.Drawing.Size(54, 22)
        Me.btnFieldSearch.TabIndex = 27
        Me.btnFieldSearch.Text = "&Search"
        Me.btnFieldSearch.UseVisualStyleBackColor = False
        'txtFieldSearch
        Me.txtFieldSearch.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.txtFieldSearch.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.txtFieldSearch.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.txtFieldSearch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtFieldSearch.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFieldSearch.ForeColor = System.Drawing.Color.White
        Me.txtFieldSearch.Location = New System.Drawing.Point(6, 28)
        Me.txtFieldSearch.Name = "txtFieldSearch"
        Me.txtFieldSearch.Size = New System.Drawing.Size(216, 22)
        Me.txtFieldSearch.TabIndex = 12
        'GBFilter
        Me.GBFilter.Controls.Add(Me.PictBS)
        Me.GBFilter.Controls.Add(Me.ChkSandP)
        Me.GBFilter.Controls.Add(Me.PictBTS)
        Me.GBFilter.Controls.Add(Me.ChkTS)
        Me.GBFilter.Controls.Add(Me.PictBW)
        Me.GBFilter.Controls.Add(Me.ChkJaltarel)
        Me.GBFilter.Controls.Add(Me.PictBM)
        Me.GBFilter.Controls.Add(Me.PictBI)
        Me.GBFilter.Controls.Add(Me.ChkWvb)
        Me.GBFilter.Controls.Add(Me.ChkWVBReported)
        Me.GBFilter.Controls.Add(Me.ChkMorningStar)
        Me.GBFilter.Controls.Add(Me.PictBWReported)
        Me.GBFilter.Location = New System.Drawing.Point(6, 61)
        Me.GBFilter.Name = "GBFilter"
        Me.GBFilter.Size = New System.Drawing.Size(421, 142)
        Me.GBFilter.TabIndex = 77
        Me.GBFilter.TabStop = False
        'PictBS
        Me.PictBS.Image = CType(resources.GetObject("PictBS.Image"), System.Drawing.Image)
        Me.PictBS.InitialImage = CType(resources.GetObject("PictBS.InitialImage"), System.Drawing.Image)
        Me.PictBS.Location = New System.Drawing.Point(7, 57)
        Me.PictBS.Name = "PictBS"
        Me.PictBS.Size = New System.Drawing.Size(19, 16)
        Me.PictBS.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictBS.TabIndex = 79
        Me.PictBS.TabStop = False
        'ChkSandP
        Me.ChkSandP.AutoSize = True
        Me.ChkSandP.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkSandP.Location = New System.Drawing.Point(31, 57)
        Me.ChkSandP.Name = "ChkSandP"
        Me.ChkSandP.Size = New System.Drawing.Size(102, 18)
        Me.ChkSandP.TabIndex = 78
        Me.ChkSandP.Text = "S&&P Estimates"
        Me.ChkSandP.UseVisualStyleBackColor = True
        'PictBTS
        Me.PictBTS.Image = CType(resources.GetObject("PictBTS.Image"), System.Drawing.Image)
        Me.PictBTS.InitialImage = CType(resources.GetObject("PictBTS.InitialImage"), System.Drawing.Image)
        Me.PictBTS.Location = New System.Drawing.Point(7, 98)
        Me.PictBTS.Name = "PictBTS"
        Me.PictBTS.Size = New System.Drawing.Size(19, 16)
        Me.PictBTS.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictBTS.TabIndex = 69
        Me.PictBTS.TabStop = False
        'ChkTS
        Me.ChkTS.AutoSize = True
        Me.ChkTS.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkTS.Location = New System.Drawing.Point(31, 97)
        Me.ChkTS.Name = "ChkTS"
        Me.ChkTS.Size = New System.Drawing.Size(90, 18)
        Me.ChkTS.TabIndex = 31
        Me.ChkTS.Text = "Time Series"
        Me.ChkTS.UseVisualStyleBackColor = True
        'PictBW
        Me.PictBW.Image = CType(resources.GetObject("PictBW.Image"), System.Drawing.Image)
        Me.PictBW.InitialImage = CType(resources.GetObject("PictBW.InitialImage"), System.Drawing.Image)
        Me.PictBW.Location = New System.Drawing.Point(7, 78)
        Me.PictBW.Name = "PictBW"
        Me.PictBW.Size = New System.Drawing.Size(19, 16)
        Me.PictBW.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictBW.TabIndex = 71
        Me.PictBW.TabStop = False
        'ChkJaltarel
        Me.ChkJaltarel.AutoSize = True
        Me.ChkJaltarel.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkJaltarel.Location = New System.Drawing.Point(31, 15)
        Me.ChkJaltarel.Name = "ChkJaltarel"
        Me.ChkJaltarel.Size = New System.Drawing.Size(114, 18)
        Me.ChkJaltarel.TabIndex = 28
        Me.ChkJaltarel.Text = "Lantetix Analytics"
        Me.ChkJaltarel.UseVisualStyleBackColor = True
        'PictBM
        Me.PictBM.Image = My.Resources.Resources.FieldM
        Me.PictBM.InitialImage = CType(resources.GetObject("PictBM.InitialImage"), System.Drawing.Image)
        Me.PictBM.Location = New System.Drawing.Point(7, 37)
        Me.PictBM.Name = "PictBM"
        Me.PictBM.Size = New System.Drawing.Size(19, 16)
        Me.PictBM.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictBM.TabIndex = 72
        Me.PictBM.TabStop = False
        'PictBI
        Me.PictBI.Image = CType(resources.GetObject("PictBI.Image"), System.Drawing.Image)
        Me.PictBI.InitialImage = CType(resources.GetObject("PictBI.InitialImage"), System.Drawing.Image)
        Me.PictBI.Location = New System.Drawing.Point(7, 15)
        Me.PictBI.Name = "PictBI"
        Me.PictBI.Size = New System.Drawing.Size(19, 16)
        Me.PictBI.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictBI.TabIndex = 77
        Me.PictBI.TabStop = False
        'ChkWvb
        Me.ChkWvb.AutoSize = True
        Me.ChkWvb.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkWvb.Location = New System.Drawing.Point(31, 77)
        Me.ChkWvb.Name = "ChkWvb"
        Me.ChkWvb.Size = New System.Drawing.Size(127, 18)
        Me.ChkWvb.TabIndex = 30
        Me.ChkWvb.Text = "WVB Fundamental"
        Me.ChkWvb.UseVisualStyleBackColor = True
        'ChkWVBReported
        Me.ChkWVBReported.AutoSize = True
        Me.ChkWVBReported.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkWVBReported.Location = New System.Drawing.Point(31, 119)
        Me.ChkWVBReported.Name = "ChkWVBReported"
        Me.ChkWVBReported.Size = New System.Drawing.Size(120, 18)
        Me.ChkWVBReported.TabIndex = 32
        Me.ChkWVBReported.Text = "WVB as Reported"
        Me.ChkWVBReported.UseVisualStyleBackColor = True
        Me.ChkWVBReported.Visible = False
        'ChkMorningStar
        Me.ChkMorningStar.AutoSize = True
        Me.ChkMorningStar.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkMorningStar.Location = New System.Drawing.Point(31, 37)
        Me.ChkMorningStar.Name = "ChkMorningStar"
        Me.ChkMorningStar.Size = New System.Drawing.Size(171, 18)
        Me.ChkMorningStar.TabIndex = 29
        Me.ChkMorningStar.Text = "Morning Star Fundamental"
        Me.ChkMorningStar.UseVisualStyleBackColor = True
        'PictBWReported
        Me.PictBWReported.Image = CType(resources.GetObject("PictBWReported.Image"), System.Drawing.Image)
        Me.PictBWReported.InitialImage = CType(resources.GetObject("PictBWReported.InitialImage"), System.Drawing.Image)
        Me.PictBWReported.Location = New System.Drawing.Point(7, 120)
        Me.PictBWReported.Name = "PictBWReported"
        Me.PictBWReported.Size = New System.Drawing.Size(19, 16)
        Me.PictBWReported.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictBWReported.TabIndex = 75
        Me.PictBWReported.TabStop = False
        Me.PictBWReported.Visible = False
        'GroupBox3
        Me.GroupBox3.Controls.Add(Me.lblFieldCategory)
        Me.GroupBox3.Controls.Add(Me.lblFieldPeriod)
        Me.GroupBox3.Controls.Add(Me.lblFieldProvider)
        Me.GroupBox3.Controls.Add(Me.lblFieldFamily)
        Me.GroupBox3.Controls.Add(Me.lblFieldName)
        Me.GroupBox3.Controls.Add(Me.lblFieldID)
        Me.GroupBox3.Controls.Add(Me.Label19)
        Me.GroupBox3.Controls.Add(Me.Label18)
        Me.GroupBox3.Controls.Add(Me.Label17)
        Me.GroupBox3.Controls.Add(Me.Label10)
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(6, 217)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(421, 123)
        Me.GroupBox3.TabIndex = 75
        Me.GroupBox3.TabStop = False
        'lblFieldCategory
        Me.lblFieldCategory.Location = New System.Drawing.Point(92, 101)
        Me.lblFieldCategory.Name = "lblFieldCategory"
        Me.lblFieldCategory.Size = New System.Drawing.Size(326, 20)
        Me.lblFieldCategory.TabIndex = 10
        Me.lblFieldCategory.Text = "Label24"
        'lblFieldPeriod
        Me.lblFieldPeriod.AutoSize = True
        Me.lblFieldPeriod.Location = New System.Drawing.Point(92, 87)
        Me.lblFieldPeriod.Name = "lblFieldPeriod"
        Me.lblFieldPeriod.Size = New System.Drawing.Size(49, 14)
        Me.lblFieldPeriod.TabIndex = 9
        Me.lblFieldPeriod.Text = "Label23"
        'lblFieldProvider
        Me.lblFieldProvider.AutoSize = True
        Me.lblFieldProvider.Location = New System.Drawing.Point(92, 73)
        Me.lblFieldProvider.Name = "lblFieldProvider"
        Me.lblFieldProvider.Size = New System.Drawing.Size(49, 14)
        Me.lblFieldProvider.TabIndex = 8
        Me.lblFieldProvider.Text = "Label21"
        'lblFieldFamily
        Me.lblFieldFamily.AutoSize = True
        Me.lblFieldFamily.Location = New System.Drawing.Point(92, 59)
        Me.lblFieldFamily.Name = "lblFieldFamily"
        Me.lblFieldFamily.Size = New System.Drawing.Size(49, 14)
        Me.lblFieldFamily.TabIndex = 7
        Me.lblFieldFamily.Text = "Label22"
        'lblFieldName
        Me.lblFieldName.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFieldName.Location = New System.Drawing.Point(3, 12)
        Me.lblFieldName.Name = "lblFieldName"
        Me.lblFieldName.Size = New System.Drawing.Size(415, 25)
        Me.lblFieldName.TabIndex = 6
        Me.lblFieldName.Text = "Label21"
        Me.lblFieldName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        'lblFieldID
        Me.lblFieldID.AutoSize = True
        Me.lblFieldID.Location = New System.Drawing.Point(92, 45)
        Me.lblFieldID.Name = "lblFieldID"
        Me.lblFieldID.Size = New System.Drawing.Size(49, 14)
        Me.lblFieldID.TabIndex = 5
        Me.lblFieldID.Text = "Label20"
        'Label19
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(6, 101)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(53, 14)
        Me.Label19.TabIndex = 4
        Me.Label19.Text = "Category"
        'Label18
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(6, 87)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(42, 14)
        Me.Label18.TabIndex = 3
        Me.Label18.Text = "Period"
        'Label17
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(6, 73)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(51, 14)
        Me.Label17.TabIndex = 2
        Me.Label17.Text = "Provider"
        'Label10
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 59)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(43, 14)
        Me.Label10.TabIndex = 1
        Me.Label10.Text = "Family"
        'Label9
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(6, 45)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(34, 14)
        Me.Label9.TabIndex = 0
        Me.Label9.Text = "Code"
        'Button1
        Me.Button1.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.Button1.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.Button1.FlatAppearance.BorderSize = 0
        Me.Button1.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.Button1.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.Button1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.ForeColor = System.Drawing.Color.Black
        Me.Button1.Location = New System.Drawing.Point(513, 313)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(79, 23)
        Me.Button1.TabIndex = 34
        Me.Button1.Text = "Add All"
        Me.Button1.UseVisualStyleBackColor = False
        Me.Button1.Visible = False
        'lblCategName
        Me.lblCategName.AutoSize = True
        Me.lblCategName.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCategName.Location = New System.Drawing.Point(127, 11)
        Me.lblCategName.Name = "lblCategName"
        Me.lblCategName.Size = New System.Drawing.Size(0, 14)
        Me.lblCategName.TabIndex = 72
        'lstfield
        Me.lstfield.AllowDrop = True
        Me.lstfield.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.lstfield.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstfield.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstfield.ForeColor = System.Drawing.Color.White
        Me.lstfield.FullRowSelect = True
        Me.lstfield.HideSelection = False
        Me.lstfield.LargeImageList = Me.ImageListField
        Me.lstfield.Location = New System.Drawing.Point(433, 29)
        Me.lstfield.Name = "lstfield"
        Me.lstfield.Size = New System.Drawing.Size(288, 278)
        Me.lstfield.SmallImageList = Me.ImageListField
        Me.lstfield.TabIndex = 15
        Me.lstfield.TileSize = New System.Drawing.Size(270, 20)
        Me.lstfield.UseCompatibleStateImageBehavior = False
        Me.lstfield.View = System.Windows.Forms.View.Tile
        'Label13
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(430, 11)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(87, 14)
        Me.Label13.TabIndex = 70
        Me.Label13.Text = "Search Results"
        'btnAddField
        Me.btnAddField.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnAddField.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnAddField.FlatAppearance.BorderSize = 0
        Me.btnAddField.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnAddField.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnAddField.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnAddField.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAddField.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddField.ForeColor = System.Drawing.Color.Black
        Me.btnAddField.Location = New System.Drawing.Point(598, 313)
        Me.btnAddField.Name = "btnAddField"
        Me.btnAddField.Size = New System.Drawing.Size(123, 23)
        Me.btnAddField.TabIndex = 35
        Me.btnAddField.Text = "Add Selected Items"
        Me.btnAddField.UseVisualStyleBackColor = False
        'Label12
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(6, 11)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(123, 14)
        Me.Label12.TabIndex = 69
        Me.Label12.Text = "Search for data items"
        'TreeView
        Me.TreeView.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.TreeView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TreeView.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeView.ForeColor = System.Drawing.Color.White
        Me.TreeView.ImageIndex = 0
        Me.TreeView.ImageList = Me.ImageList
        Me.TreeView.ItemHeight = 20
        Me.TreeView.Location = New System.Drawing.Point(6, 56)
        Me.TreeView.Name = "TreeView"
        Me.TreeView.SelectedImageIndex = 0
        Me.TreeView.Size = New System.Drawing.Size(421, 147)
        Me.TreeView.TabIndex = 14
        Me.TreeView.Visible = False
        'btnRemoveField
        Me.btnRemoveField.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnRemoveField.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnRemoveField.FlatAppearance.BorderSize = 0
        Me.btnRemoveField.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnRemoveField.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnRemoveField.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnRemoveField.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRemoveField.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRemoveField.ForeColor = System.Drawing.Color.Black
        Me.btnRemoveField.Location = New System.Drawing.Point(584, 613)
        Me.btnRemoveField.Name = "btnRemoveField"
        Me.btnRemoveField.Size = New System.Drawing.Size(149, 23)
        Me.btnRemoveField.TabIndex = 72
        Me.btnRemoveField.Text = "Remove Selected Items"
        Me.btnRemoveField.UseVisualStyleBackColor = False
        'LabelitemSelected
        Me.LabelitemSelected.AutoSize = True
        Me.LabelitemSelected.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelitemSelected.Location = New System.Drawing.Point(316, 415)
        Me.LabelitemSelected.Name = "LabelitemSelected"
        Me.LabelitemSelected.Size = New System.Drawing.Size(88, 14)
        Me.LabelitemSelected.TabIndex = 54
        Me.LabelitemSelected.Text = "Selected Items"
        'Label11
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(3, 417)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(82, 14)
        Me.Label11.TabIndex = 53
        Me.Label11.Text = "My Templates"
        'LoadTemplate
        Me.LoadTemplate.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.LoadTemplate.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.LoadTemplate.FlatAppearance.BorderSize = 0
        Me.LoadTemplate.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.LoadTemplate.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.LoadTemplate.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.LoadTemplate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LoadTemplate.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LoadTemplate.ForeColor = System.Drawing.Color.Black
        Me.LoadTemplate.Location = New System.Drawing.Point(214, 436)
        Me.LoadTemplate.Name = "LoadTemplate"
        Me.LoadTemplate.Size = New System.Drawing.Size(61, 21)
        Me.LoadTemplate.TabIndex = 50
        Me.LoadTemplate.Text = "Load"
        Me.LoadTemplate.UseVisualStyleBackColor = False
        Me.LoadTemplate.Visible = False
        'cmbMyTemplate
        Me.cmbMyTemplate.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.cmbMyTemplate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbMyTemplate.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbMyTemplate.ForeColor = System.Drawing.Color.White
        Me.cmbMyTemplate.FormattingEnabled = True
        Me.cmbMyTemplate.IntegralHeight = False
        Me.cmbMyTemplate.Location = New System.Drawing.Point(6, 435)
        Me.cmbMyTemplate.MaxDropDownItems = 10
        Me.cmbMyTemplate.Name = "cmbMyTemplate"
        Me.cmbMyTemplate.Size = New System.Drawing.Size(202, 22)
        Me.cmbMyTemplate.Sorted = True
        Me.cmbMyTemplate.TabIndex = 49
        'ItemsSelection
        Me.ItemsSelection.AllowColumnReorder = True
        Me.ItemsSelection.AllowDrop = True
        Me.ItemsSelection.AutoArrange = False
        Me.ItemsSelection.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.ItemsSelection.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ItemsSelection.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader5, Me.ColumnHeader8, Me.ColumnHeader9, Me.ColumnHeader10})
        Me.ItemsSelection.ContextMenuStrip = Me.MenuItems
        Me.ItemsSelection.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ItemsSelection.ForeColor = System.Drawing.Color.White
        Me.ItemsSelection.FullRowSelect = True
        Me.ItemsSelection.HideSelection = False
        Me.ItemsSelection.LargeImageList = Me.ImageListField
        Me.ItemsSelection.Location = New System.Drawing.Point(319, 435)
        Me.ItemsSelection.Name = "ItemsSelection"
        Me.ItemsSelection.Size = New System.Drawing.Size(414, 167)
        Me.ItemsSelection.SmallImageList = Me.ImageListField
        Me.ItemsSelection.TabIndex = 48
        Me.ItemsSelection.TileSize = New System.Drawing.Size(380, 20)
        Me.ItemsSelection.UseCompatibleStateImageBehavior = False
        Me.ItemsSelection.View = System.Windows.Forms.View.Tile
        'ColumnHeader5
        Me.ColumnHeader5.Text = "Field Name"
        Me.ColumnHeader5.Width = 230
        'ColumnHeader8
        Me.ColumnHeader8.Text = "Period"
        Me.ColumnHeader8.Width = 140
        'ColumnHeader9
        Me.ColumnHeader9.Text = "KeyPeriod"
        Me.ColumnHeader9.Width = 0
        'ColumnHeader10
        Me.ColumnHeader10.Text = "Refresh"
        Me.ColumnHeader10.Width = 0
        'btn_item_8
        Me.btn_item_8.BackColor = System.Drawing.Color.FromArgb(CType(CType(3, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(183, Byte), Integer))
        Me.btn_item_8.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btn_item_8.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(3, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(183, Byte), Integer))
        Me.btn_item_8.FlatAppearance.BorderSize = 0
        Me.btn_item_8.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btn_item_8.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(3, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(183, Byte), Integer))
        Me.btn_item_8.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(3, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(183, Byte), Integer))
        Me.btn_item_8.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btn_item_8.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_item_8.ForeColor = System.Drawing.Color.White
        Me.btn_item_8.Location = New System.Drawing.Point(6, 20)
        Me.btn_item_8.Name = "btn_item_8"
        Me.btn_item_8.Size = New System.Drawing.Size(103, 40)
        Me.btn_item_8.TabIndex = 11
        Me.btn_item_8.Text = "All Items"
        Me.btn_item_8.UseVisualStyleBackColor = False
        'btnBackToStepOne
        Me.btnBackToStepOne.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnBackToStepOne.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnBackToStepOne.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnBackToStepOne.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnBackToStepOne.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnBackToStepOne.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnBackToStepOne.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnBackToStepOne.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBackToStepOne.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBackToStepOne.ForeColor = System.Drawing.Color.Black
        Me.btnBackToStepOne.Location = New System.Drawing.Point(6, 650)
        Me.btnBackToStepOne.Name = "btnBackToStepOne"
        Me.btnBackToStepOne.Size = New System.Drawing.Size(80, 32)
        Me.btnBackToStepOne.TabIndex = 47
        Me.btnBackToStepOne.Text = "Previous"
        Me.btnBackToStepOne.UseVisualStyleBackColor = False
        'txtSaveTemplate
        Me.txtSaveTemplate.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.txtSaveTemplate.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.txtSaveTemplate.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.txtSaveTemplate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSaveTemplate.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSaveTemplate.ForeColor = System.Drawing.Color.White
        Me.txtSaveTemplate.Location = New System.Drawing.Point(6, 463)
        Me.txtSaveTemplate.Name = "txtSaveTemplate"
        Me.txtSaveTemplate.Size = New System.Drawing.Size(202, 22)
        Me.txtSaveTemplate.TabIndex = 46
        'SaveTemplate
        Me.SaveTemplate.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.SaveTemplate.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.SaveTemplate.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.SaveTemplate.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.SaveTemplate.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.SaveTemplate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SaveTemplate.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SaveTemplate.ForeColor = System.Drawing.Color.Black
        Me.SaveTemplate.Location = New System.Drawing.Point(214, 463)
        Me.SaveTemplate.Name = "SaveTemplate"
        Me.SaveTemplate.Size = New System.Drawing.Size(61, 22)
        Me.SaveTemplate.TabIndex = 45
        Me.SaveTemplate.Text = "Save Template"
        Me.SaveTemplate.UseVisualStyleBackColor = False
        'btnGoToStepThree
        Me.btnGoToStepThree.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnGoToStepThree.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnGoToStepThree.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnGoToStepThree.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnGoToStepThree.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnGoToStepThree.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnGoToStepThree.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnGoToStepThree.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGoToStepThree.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGoToStepThree.ForeColor = System.Drawing.Color.Black
        Me.btnGoToStepThree.Location = New System.Drawing.Point(652, 650)
        Me.btnGoToStepThree.Name = "btnGoToStepThree"
        Me.btnGoToStepThree.Size = New System.Drawing.Size(80, 32)
        Me.btnGoToStepThree.TabIndex = 16
        Me.btnGoToStepThree.Text = "Next"
        Me.btnGoToStepThree.UseVisualStyleBackColor = False
        'btn_item_7
        Me.btn_item_7.BackColor = System.Drawing.Color.FromArgb(CType(CType(3, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(183, Byte), Integer))
        Me.btn_item_7.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btn_item_7.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(3, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(183, Byte), Integer))
        Me.btn_item_7.FlatAppearance.BorderSize = 0
        Me.btn_item_7.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btn_item_7.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(3, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(183, Byte), Integer))
        Me.btn_item_7.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(3, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(183, Byte), Integer))
        Me.btn_item_7.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btn_item_7.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_item_7.ForeColor = System.Drawing.Color.White
        Me.btn_item_7.Location = New System.Drawing.Point(630, 20)
        Me.btn_item_7.Name = "btn_item_7"
        Me.btn_item_7.Size = New System.Drawing.Size(103, 40)
        Me.btn_item_7.TabIndex = 26
        Me.btn_item_7.Text = "GPRV"
        Me.btn_item_7.UseVisualStyleBackColor = False
        'btn_item_4
        Me.btn_item_4.BackColor = System.Drawing.Color.FromArgb(CType(CType(3, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(183, Byte), Integer))
        Me.btn_item_4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btn_item_4.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(3, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(183, Byte), Integer))
        Me.btn_item_4.FlatAppearance.BorderSize = 0
        Me.btn_item_4.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btn_item_4.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(3, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(183, Byte), Integer))
        Me.btn_item_4.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(3, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(183, Byte), Integer))
        Me.btn_item_4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btn_item_4.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_item_4.ForeColor = System.Drawing.Color.White
        Me.btn_item_4.Location = New System.Drawing.Point(422, 20)
        Me.btn_item_4.Name = "btn_item_4"
        Me.btn_item_4.Size = New System.Drawing.Size(103, 40)
        Me.btn_item_4.TabIndex = 24
        Me.btn_item_4.Text = "Estimates"
        Me.btn_item_4.UseVisualStyleBackColor = False
        'btn_item_5
        Me.btn_item_5.BackColor = System.Drawing.Color.FromArgb(CType(CType(3, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(183, Byte), Integer))
        Me.btn_item_5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btn_item_5.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(3, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(183, Byte), Integer))
        Me.btn_item_5.FlatAppearance.BorderSize = 0
        Me.btn_item_5.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btn_item_5.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(3, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(183, Byte), Integer))
        Me.btn_item_5.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(3, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(183, Byte), Integer))
        Me.btn_item_5.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btn_item_5.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_item_5.ForeColor = System.Drawing.Color.White
        Me.btn_item_5.Location = New System.Drawing.Point(526, 20)
        Me.btn_item_5.Name = "btn_item_5"
        Me.btn_item_5.Size = New System.Drawing.Size(103, 40)
        Me.btn_item_5.TabIndex = 25
        Me.btn_item_5.Text = "Multiples && Ratios"
        Me.btn_item_5.UseVisualStyleBackColor = False
        'btn_item_3
        Me.btn_item_3.BackColor = System.Drawing.Color.FromArgb(CType(CType(3, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(183, Byte), Integer))
        Me.btn_item_3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btn_item_3.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(3, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(183, Byte), Integer))
        Me.btn_item_3.FlatAppearance.BorderSize = 0
        Me.btn_item_3.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btn_item_3.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(3, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(183, Byte), Integer))
        Me.btn_item_3.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(3, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(183, Byte), Integer))
        Me.btn_item_3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btn_item_3.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_item_3.ForeColor = System.Drawing.Color.White
        Me.btn_item_3.Location = New System.Drawing.Point(318, 20)
        Me.btn_item_3.Name = "btn_item_3"
        Me.btn_item_3.Size = New System.Drawing.Size(103, 40)
        Me.btn_item_3.TabIndex = 23
        Me.btn_item_3.Text = "Market Data"
        Me.btn_item_3.UseVisualStyleBackColor = False
        'btn_item_1
        Me.btn_item_1.BackColor = System.Drawing.Color.FromArgb(CType(CType(3, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(183, Byte), Integer))
        Me.btn_item_1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btn_item_1.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(3, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(183, Byte), Integer))
        Me.btn_item_1.FlatAppearance.BorderSize = 0
        Me.btn_item_1.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btn_item_1.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(3, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(183, Byte), Integer))
        Me.btn_item_1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(3, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(183, Byte), Integer))
        Me.btn_item_1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btn_item_1.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_item_1.ForeColor = System.Drawing.Color.White
        Me.btn_item_1.Location = New System.Drawing.Point(110, 20)
        Me.btn_item_1.Name = "btn_item_1"
        Me.btn_item_1.Size = New System.Drawing.Size(103, 40)
        Me.btn_item_1.TabIndex = 21
        Me.btn_item_1.Text = "Company Profile"
        Me.btn_item_1.UseVisualStyleBackColor = False
        'btn_item_2
        Me.btn_item_2.BackColor = System.Drawing.Color.FromArgb(CType(CType(3, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(183, Byte), Integer))
        Me.btn_item_2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btn_item_2.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(3, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(183, Byte), Integer))
        Me.btn_item_2.FlatAppearance.BorderSize = 0
        Me.btn_item_2.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btn_item_2.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(3, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(183, Byte), Integer))
        Me.btn_item_2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(3, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(183, Byte), Integer))
        Me.btn_item_2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btn_item_2.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_item_2.ForeColor = System.Drawing.Color.White
        Me.btn_item_2.Location = New System.Drawing.Point(214, 20)
        Me.btn_item_2.Name = "btn_item_2"
        Me.btn_item_2.Size = New System.Drawing.Size(103, 40)
        Me.btn_item_2.TabIndex = 22
        Me.btn_item_2.Text = "Financial Statements"
        Me.btn_item_2.UseVisualStyleBackColor = False
        'FlpOptionsGroup
        Me.FlpOptionsGroup.AutoScroll = True
        Me.FlpOptionsGroup.Controls.Add(Me.OptionsGroup)
        Me.FlpOptionsGroup.Location = New System.Drawing.Point(1134, 28)
        Me.FlpOptionsGroup.Name = "FlpOptionsGroup"
        Me.FlpOptionsGroup.Size = New System.Drawing.Size(398, 696)
        Me.FlpOptionsGroup.TabIndex = 84
        'OptionsGroup
        Me.OptionsGroup.Controls.Add(Me.InfosComment)
        Me.OptionsGroup.Controls.Add(Me.InfosCompanyCode)
        Me.OptionsGroup.Controls.Add(Me.InfoHeader)
        Me.OptionsGroup.Controls.Add(Me.cmbTsComment)
        Me.OptionsGroup.Controls.Add(Me.Label6)
        Me.OptionsGroup.Controls.Add(Me.Label8)
        Me.OptionsGroup.Controls.Add(Me.Label7)
        Me.OptionsGroup.Controls.Add(Me.cmbLastY)
        Me.OptionsGroup.Controls.Add(Me.CMBMergeEfcode)
        Me.OptionsGroup.Controls.Add(Me.lblHeaderContent)
        Me.OptionsGroup.Controls.Add(Me.cmbHeaderContent)
        Me.OptionsGroup.Controls.Add(Me.InfoCurrency)
        Me.OptionsGroup.Controls.Add(Me.lblOutputLocation)
        Me.OptionsGroup.Controls.Add(Me.cmbOutputLocation)
        Me.OptionsGroup.Controls.Add(Me.lblCurrency)
        Me.OptionsGroup.Controls.Add(Me.lblNAValue)
        Me.OptionsGroup.Controls.Add(Me.txtNAValue)
        Me.OptionsGroup.Controls.Add(Me.Label14)
        Me.OptionsGroup.Controls.Add(Me.lblTableFormat)
        Me.OptionsGroup.Controls.Add(Me.lblUnits)
        Me.OptionsGroup.Controls.Add(Me.cmbDataUnit)
        Me.OptionsGroup.Controls.Add(Me.cmbCurrency)
        Me.OptionsGroup.Controls.Add(Me.Preview)
        Me.OptionsGroup.Controls.Add(Me.cmbFormat)
        Me.OptionsGroup.Controls.Add(Me.btnBackToStepTwo)
        Me.OptionsGroup.Controls.Add(Me.lblWarningActiveSheet)
        Me.OptionsGroup.Controls.Add(Me.GenerateQR)
        Me.OptionsGroup.ForeColor = System.Drawing.Color.White
        Me.OptionsGroup.Location = New System.Drawing.Point(3, 3)
        Me.OptionsGroup.Name = "OptionsGroup"
        Me.OptionsGroup.Size = New System.Drawing.Size(390, 690)
        Me.OptionsGroup.TabIndex = 19
        'InfosComment
        Me.InfosComment.Image = My.Resources.Resources.help_icon
        Me.InfosComment.Location = New System.Drawing.Point(358, 603)
        Me.InfosComment.Name = "InfosComment"
        Me.InfosComment.Size = New System.Drawing.Size(22, 22)
        Me.InfosComment.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.InfosComment.TabIndex = 119
        Me.InfosComment.TabStop = False
        'InfosCompanyCode
        Me.InfosCompanyCode.Image = My.Resources.Resources.help_icon
        Me.InfosCompanyCode.Location = New System.Drawing.Point(358, 542)
        Me.InfosCompanyCode.Name = "InfosCompanyCode"
        Me.InfosCompanyCode.Size = New System.Drawing.Size(22, 22)
        Me.InfosCompanyCode.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.InfosCompanyCode.TabIndex = 118
        Me.InfosCompanyCode.TabStop = False
        'InfoHeader
        Me.InfoHeader.Image = My.Resources.Resources.help_icon
        Me.InfoHeader.Location = New System.Drawing.Point(358, 443)
        Me.InfoHeader.Name = "InfoHeader"
        Me.InfoHeader.Size = New System.Drawing.Size(22, 22)
        Me.InfoHeader.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.InfoHeader.TabIndex = 117
        Me.InfoHeader.TabStop = False
        'cmbTsComment
        Me.cmbTsComment.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.cmbTsComment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTsComment.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbTsComment.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbTsComment.ForeColor = System.Drawing.Color.White
        Me.cmbTsComment.FormattingEnabled = True
        Me.cmbTsComment.IntegralHeight = False
        Me.cmbTsComment.Location = New System.Drawing.Point(10, 603)
        Me.cmbTsComment.MaxDropDownItems = 10
        Me.cmbTsComment.Name = "cmbTsComment"
        Me.cmbTsComment.Size = New System.Drawing.Size(343, 22)
        Me.cmbTsComment.Sorted = True
        Me.cmbTsComment.TabIndex = 116
        'Label6
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.White
        Me.Label6.Location = New System.Drawing.Point(10, 583)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(238, 14)
        Me.Label6.TabIndex = 113
        Me.Label6.Text = "Cell Comment for ""At Date"" Historical Data"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'Label8
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.White
        Me.Label8.Location = New System.Drawing.Point(11, 523)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(129, 14)
        Me.Label8.TabIndex = 112
        Me.Label8.Text = "Company Code Change"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'Label7
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.White
        Me.Label7.Location = New System.Drawing.Point(10, 486)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(67, 14)
        Me.Label7.TabIndex = 111
        Me.Label7.Text = "Last-Y Pivot"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'cmbLastY
        Me.cmbLastY.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.cmbLastY.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLastY.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbLastY.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbLastY.ForeColor = System.Drawing.Color.White
        Me.cmbLastY.FormattingEnabled = True
        Me.cmbLastY.Location = New System.Drawing.Point(106, 483)
        Me.cmbLastY.Name = "cmbLastY"
        Me.cmbLastY.Size = New System.Drawing.Size(247, 22)
        Me.cmbLastY.TabIndex = 114
        'CMBMergeEfcode
        Me.CMBMergeEfcode.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.CMBMergeEfcode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CMBMergeEfcode.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMBMergeEfcode.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMBMergeEfcode.ForeColor = System.Drawing.Color.White
        Me.CMBMergeEfcode.FormattingEnabled = True
        Me.CMBMergeEfcode.Location = New System.Drawing.Point(10, 543)
        Me.CMBMergeEfcode.Name = "CMBMergeEfcode"
        Me.CMBMergeEfcode.Size = New System.Drawing.Size(343, 22)
        Me.CMBMergeEfcode.TabIndex = 115
        'lblHeaderContent
        Me.lblHeaderContent.AutoSize = True
        Me.lblHeaderContent.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHeaderContent.ForeColor = System.Drawing.Color.White
        Me.lblHeaderContent.Location = New System.Drawing.Point(10, 446)
        Me.lblHeaderContent.Name = "lblHeaderContent"
        Me.lblHeaderContent.Size = New System.Drawing.Size(80, 14)
        Me.lblHeaderContent.TabIndex = 110
        Me.lblHeaderContent.Text = "Table Header"
        Me.lblHeaderContent.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'cmbHeaderContent
        Me.cmbHeaderContent.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.cmbHeaderContent.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbHeaderContent.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbHeaderContent.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbHeaderContent.ForeColor = System.Drawing.Color.White
        Me.cmbHeaderContent.FormattingEnabled = True
        Me.cmbHeaderContent.IntegralHeight = False
        Me.cmbHeaderContent.Location = New System.Drawing.Point(106, 443)
        Me.cmbHeaderContent.MaxDropDownItems = 10
        Me.cmbHeaderContent.Name = "cmbHeaderContent"
        Me.cmbHeaderContent.Size = New System.Drawing.Size(247, 22)
        Me.cmbHeaderContent.TabIndex = 109
        'InfoCurrency
        Me.InfoCurrency.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.InfoCurrency.Image = My.Resources.Resources.help_icon
        Me.InfoCurrency.Location = New System.Drawing.Point(358, 10)
        Me.InfoCurrency.Name = "InfoCurrency"
        Me.InfoCurrency.Size = New System.Drawing.Size(22, 22)
        Me.InfoCurrency.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.InfoCurrency.TabIndex = 98
        Me.InfoCurrency.TabStop = False
        'lblOutputLocation
        Me.lblOutputLocation.AutoSize = True
        Me.lblOutputLocation.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOutputLocation.Location = New System.Drawing.Point(10, 406)
        Me.lblOutputLocation.Name = "lblOutputLocation"
        Me.lblOutputLocation.Size = New System.Drawing.Size(92, 14)
        Me.lblOutputLocation.TabIndex = 95
        Me.lblOutputLocation.Text = "Output Location"
        Me.lblOutputLocation.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'cmbOutputLocation
        Me.cmbOutputLocation.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.cmbOutputLocation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOutputLocation.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbOutputLocation.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbOutputLocation.ForeColor = System.Drawing.Color.White
        Me.cmbOutputLocation.FormattingEnabled = True
        Me.cmbOutputLocation.IntegralHeight = False
        Me.cmbOutputLocation.Location = New System.Drawing.Point(106, 403)
        Me.cmbOutputLocation.MaxDropDownItems = 10
        Me.cmbOutputLocation.Name = "cmbOutputLocation"
        Me.cmbOutputLocation.Size = New System.Drawing.Size(247, 22)
        Me.cmbOutputLocation.TabIndex = 55
        'lblCurrency
        Me.lblCurrency.AutoSize = True
        Me.lblCurrency.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCurrency.Location = New System.Drawing.Point(10, 13)
        Me.lblCurrency.Name = "lblCurrency"
        Me.lblCurrency.Size = New System.Drawing.Size(52, 14)
        Me.lblCurrency.TabIndex = 89
        Me.lblCurrency.Text = "Currency"
        Me.lblCurrency.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'lblNAValue
        Me.lblNAValue.AutoSize = True
        Me.lblNAValue.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNAValue.Location = New System.Drawing.Point(10, 93)
        Me.lblNAValue.Name = "lblNAValue"
        Me.lblNAValue.Size = New System.Drawing.Size(56, 14)
        Me.lblNAValue.TabIndex = 87
        Me.lblNAValue.Text = "NA Value"
        Me.lblNAValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'txtNAValue
        Me.txtNAValue.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.txtNAValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNAValue.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNAValue.ForeColor = System.Drawing.Color.White
        Me.txtNAValue.Location = New System.Drawing.Point(106, 90)
        Me.txtNAValue.Name = "txtNAValue"
        Me.txtNAValue.Size = New System.Drawing.Size(247, 22)
        Me.txtNAValue.TabIndex = 52
        'Label14
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(10, 174)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(147, 14)
        Me.Label14.TabIndex = 35
        Me.Label14.Text = "Format Preview (Example)"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'lblTableFormat
        Me.lblTableFormat.AutoSize = True
        Me.lblTableFormat.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTableFormat.Location = New System.Drawing.Point(10, 133)
        Me.lblTableFormat.Name = "lblTableFormat"
        Me.lblTableFormat.Size = New System.Drawing.Size(78, 14)
        Me.lblTableFormat.TabIndex = 34
        Me.lblTableFormat.Text = "Table Format"
        Me.lblTableFormat.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'lblUnits
        Me.lblUnits.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUnits.Location = New System.Drawing.Point(10, 53)
        Me.lblUnits.Name = "lblUnits"
        Me.lblUnits.Size = New System.Drawing.Size(45, 23)
        Me.lblUnits.TabIndex = 33
        Me.lblUnits.Text = "Units"
        Me.lblUnits.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'cmbDataUnit
        Me.cmbDataUnit.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.cmbDataUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDataUnit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbDataUnit.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbDataUnit.ForeColor = System.Drawing.Color.White
        Me.cmbDataUnit.FormattingEnabled = True
        Me.cmbDataUnit.IntegralHeight = False
        Me.cmbDataUnit.Items.AddRange(New Object() {"Millions", "Thousands"})
        Me.cmbDataUnit.Location = New System.Drawing.Point(106, 50)
        Me.cmbDataUnit.MaxDropDownItems = 10
        Me.cmbDataUnit.Name = "cmbDataUnit"
        Me.cmbDataUnit.Size = New System.Drawing.Size(247, 22)
        Me.cmbDataUnit.Sorted = True
        Me.cmbDataUnit.TabIndex = 51
        'cmbCurrency
        Me.cmbCurrency.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.cmbCurrency.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbCurrency.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbCurrency.ForeColor = System.Drawing.Color.White
        Me.cmbCurrency.FormattingEnabled = True
        Me.cmbCurrency.IntegralHeight = False
        Me.cmbCurrency.Location = New System.Drawing.Point(106, 10)
        Me.cmbCurrency.MaxDropDownItems = 10
        Me.cmbCurrency.Name = "cmbCurrency"
        Me.cmbCurrency.Size = New System.Drawing.Size(247, 23)
        Me.cmbCurrency.TabIndex = 50
        'Preview
        Me.Preview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Preview.Image = CType(resources.GetObject("Preview.Image"), System.Drawing.Image)
        Me.Preview.Location = New System.Drawing.Point(10, 191)
        Me.Preview.Name = "Preview"
        Me.Preview.Size = New System.Drawing.Size(343, 192)
        Me.Preview.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Preview.TabIndex = 20
        Me.Preview.TabStop = False
        'cmbFormat
        Me.cmbFormat.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.cmbFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFormat.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbFormat.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbFormat.ForeColor = System.Drawing.Color.White
        Me.cmbFormat.FormattingEnabled = True
        Me.cmbFormat.IntegralHeight = False
        Me.cmbFormat.Location = New System.Drawing.Point(106, 130)
        Me.cmbFormat.MaxDropDownItems = 10
        Me.cmbFormat.Name = "cmbFormat"
        Me.cmbFormat.Size = New System.Drawing.Size(247, 22)
        Me.cmbFormat.TabIndex = 53
        'btnBackToStepTwo
        Me.btnBackToStepTwo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnBackToStepTwo.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnBackToStepTwo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnBackToStepTwo.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnBackToStepTwo.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnBackToStepTwo.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnBackToStepTwo.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnBackToStepTwo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBackToStepTwo.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBackToStepTwo.ForeColor = System.Drawing.Color.Black
        Me.btnBackToStepTwo.Location = New System.Drawing.Point(10, 650)
        Me.btnBackToStepTwo.Name = "btnBackToStepTwo"
        Me.btnBackToStepTwo.Size = New System.Drawing.Size(80, 32)
        Me.btnBackToStepTwo.TabIndex = 60
        Me.btnBackToStepTwo.Text = "Previous"
        Me.btnBackToStepTwo.UseVisualStyleBackColor = False
        'lblWarningActiveSheet
        Me.lblWarningActiveSheet.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblWarningActiveSheet.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(75, Byte), Integer))
        Me.lblWarningActiveSheet.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarningActiveSheet.ForeColor = System.Drawing.Color.White
        Me.lblWarningActiveSheet.Location = New System.Drawing.Point(127, 650)
        Me.lblWarningActiveSheet.Name = "lblWarningActiveSheet"
        Me.lblWarningActiveSheet.Size = New System.Drawing.Size(167, 32)
        Me.lblWarningActiveSheet.TabIndex = 77
        Me.lblWarningActiveSheet.Text = "This option will override content of the active cell"
        Me.lblWarningActiveSheet.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblWarningActiveSheet.Visible = False
        'GenerateQR
        Me.GenerateQR.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GenerateQR.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GenerateQR.Cursor = System.Windows.Forms.Cursors.Hand
        Me.GenerateQR.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GenerateQR.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GenerateQR.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GenerateQR.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GenerateQR.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GenerateQR.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GenerateQR.ForeColor = System.Drawing.Color.Black
        Me.GenerateQR.Location = New System.Drawing.Point(300, 650)
        Me.GenerateQR.Name = "GenerateQR"
        Me.GenerateQR.Size = New System.Drawing.Size(80, 32)
        Me.GenerateQR.TabIndex = 59
        Me.GenerateQR.Text = "Generate"
        Me.GenerateQR.UseVisualStyleBackColor = False
        'FormQuickReportWizard
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(2, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1544, 727)
        Me.Controls.Add(Me.FlpOptionsGroup)
        Me.Controls.Add(Me.FlpItemGroup)
        Me.Controls.Add(Me.FlpUniversGroup)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblSeparetor)
        Me.Controls.Add(Me.LinkTitleThree)
        Me.Controls.Add(Me.LinkTitleTwo)
        Me.Controls.Add(Me.LinkTitleOne)
        Me.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.White
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormQuickReportWizard"
        Me.Opacity = 0R
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Quick Report"
        Me.MenuUnivers.ResumeLayout(False)
        Me.MenuItems.ResumeLayout(False)
        Me.FlpUniversGroup.ResumeLayout(False)
        Me.UniversGroup.ResumeLayout(False)
        Me.UniversGroup.PerformLayout()
        CType(Me.gifWait, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FlpItemGroup.ResumeLayout(False)
        Me.ItemGroup.ResumeLayout(False)
        Me.ItemGroup.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GBFilter.ResumeLayout(False)
        Me.GBFilter.PerformLayout()
        CType(Me.PictBS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictBTS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictBW, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictBM, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictBI, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictBWReported, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.FlpOptionsGroup.ResumeLayout(False)
        Me.OptionsGroup.ResumeLayout(False)
        Me.OptionsGroup.PerformLayout()
        CType(Me.InfosComment, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InfosCompanyCode, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InfoHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InfoCurrency, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Preview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    
End Class
