Partial Class FormTSWizard
    Inherits System.Windows.Forms.Form

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormTSWizard))
        Me.FlagList = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.FrequencyInfo = New System.Windows.Forms.PictureBox()
        Me.imgBackPaddingQuestion = New System.Windows.Forms.PictureBox()
        Me.HeaderInfo = New System.Windows.Forms.PictureBox()
        Me.InfosCentsAdj = New System.Windows.Forms.PictureBox()
        Me.ButtonDownUnivers = New System.Windows.Forms.Button()
        Me.ButtonUpUnivers = New System.Windows.Forms.Button()
        Me.LinkTitleOne = New System.Windows.Forms.LinkLabel()
        Me.LinkTitleTwo = New System.Windows.Forms.LinkLabel()
        Me.LinkTitleThree = New System.Windows.Forms.LinkLabel()
        Me.lblSeparetor = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.FlpStepOne = New System.Windows.Forms.FlowLayoutPanel()
        Me.GroupBoxStepOne = New System.Windows.Forms.Panel()
        Me.linkBrowseIndexConstituents = New System.Windows.Forms.LinkLabel()
        Me.linkBrowseList = New System.Windows.Forms.LinkLabel()
        Me.btnRemoveAll = New System.Windows.Forms.Button()
        Me.chkExcludeInactive = New System.Windows.Forms.CheckBox()
        Me.lblWarningNoComp = New System.Windows.Forms.Label()
        Me.txtCompanySearch = New System.Windows.Forms.TextBox()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.gifWait = New System.Windows.Forms.PictureBox()
        Me.btnGoToStepTwo = New System.Windows.Forms.Button()
        Me.AutoCompleteListView = New System.Windows.Forms.ListView()
        Me.colName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colType = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.UniverseSelection = New System.Windows.Forms.ListView()
        Me.colCompanyName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colTypeInstrument = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lblUniverseSelection = New System.Windows.Forms.Label()
        Me.FlpStepTwo = New System.Windows.Forms.FlowLayoutPanel()
        Me.GroupBoxStepTwo = New System.Windows.Forms.Panel()
        Me.lnkAdjustDividendWarning = New System.Windows.Forms.LinkLabel()
        Me.pnlPeriod = New System.Windows.Forms.Panel()
        Me.dtEndPeriod = New FenraLin.DateTimeLantetix()
        Me.dtStartPeriod = New FenraLin.DateTimeLantetix()
        Me.cmbDateEnd = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.rbPeriodFullHistory = New System.Windows.Forms.RadioButton()
        Me.CMBPeriod = New System.Windows.Forms.ComboBox()
        Me.CMBNb = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.rbPeriodLast = New System.Windows.Forms.RadioButton()
        Me.rbPeriodRange = New System.Windows.Forms.RadioButton()
        Me.pnlIntervalIntraday = New System.Windows.Forms.Panel()
        Me.lnkIntradayWarning = New System.Windows.Forms.LinkLabel()
        Me.lblInterval = New System.Windows.Forms.Label()
        Me.lblRange = New System.Windows.Forms.Label()
        Me.cmbRangeIntraday = New System.Windows.Forms.ComboBox()
        Me.cmbIntervalIntraday = New System.Windows.Forms.ComboBox()
        Me.pnlDataFields = New System.Windows.Forms.Panel()
        Me.ChkAdjusteDividend = New System.Windows.Forms.CheckBox()
        Me.rbBasicNonAdjustedData = New System.Windows.Forms.RadioButton()
        Me.rbBasicAdjustedData = New System.Windows.Forms.RadioButton()
        Me.rbFullAdjustedData = New System.Windows.Forms.RadioButton()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.pnlDataType = New System.Windows.Forms.Panel()
        Me.rbIntradayQuotes = New System.Windows.Forms.RadioButton()
        Me.rbDividend = New System.Windows.Forms.RadioButton()
        Me.rbQuotes = New System.Windows.Forms.RadioButton()
        Me.rbMarketCapitalisation = New System.Windows.Forms.RadioButton()
        Me.rbETA = New System.Windows.Forms.RadioButton()
        Me.rbTargetPrice = New System.Windows.Forms.RadioButton()
        Me.rbEstimatesSP = New System.Windows.Forms.RadioButton()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.pnlFrequency = New System.Windows.Forms.Panel()
        Me.rbEndOfPeriod = New System.Windows.Forms.RadioButton()
        Me.rbRolling = New System.Windows.Forms.RadioButton()
        Me.cmbFrequency = New System.Windows.Forms.ComboBox()
        Me.lblFrequency = New System.Windows.Forms.Label()
        Me.pnlFormat = New System.Windows.Forms.Panel()
        Me.lblFormat = New System.Windows.Forms.Label()
        Me.rbVertical = New System.Windows.Forms.RadioButton()
        Me.rbHorizontal = New System.Windows.Forms.RadioButton()
        Me.lblBackPadding = New System.Windows.Forms.Label()
        Me.txtBackPadding = New System.Windows.Forms.TextBox()
        Me.btnBackToStepOne = New System.Windows.Forms.Button()
        Me.btnGoToStepThree = New System.Windows.Forms.Button()
        Me.Preview = New System.Windows.Forms.PictureBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.FlpStepThree = New System.Windows.Forms.FlowLayoutPanel()
        Me.GroupBoxStepThree = New System.Windows.Forms.Panel()
        Me.lblWarningCurrency = New System.Windows.Forms.Label()
        Me.InfoCurrency = New System.Windows.Forms.PictureBox()
        Me.lblOutputLocation = New System.Windows.Forms.Label()
        Me.cmbOutputLocation = New System.Windows.Forms.ComboBox()
        Me.lblHeaderContent = New System.Windows.Forms.Label()
        Me.cmbTableHeader = New System.Windows.Forms.ComboBox()
        Me.cmbSorting = New System.Windows.Forms.ComboBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.ChkConvertGBXGBP = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtNAValue = New System.Windows.Forms.TextBox()
        Me.cmbCurrency = New FenraLin.MultiColumnComboBox()
        Me.btnBackToStepTwo = New System.Windows.Forms.Button()
        Me.lblWarningActiveSheet = New System.Windows.Forms.Label()
        Me.GenerateTS = New System.Windows.Forms.Button()
        CType(Me.FrequencyInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgBackPaddingQuestion, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HeaderInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InfosCentsAdj, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FlpStepOne.SuspendLayout()
        Me.GroupBoxStepOne.SuspendLayout()
        CType(Me.gifWait, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FlpStepTwo.SuspendLayout()
        Me.GroupBoxStepTwo.SuspendLayout()
        Me.pnlPeriod.SuspendLayout()
        Me.pnlIntervalIntraday.SuspendLayout()
        Me.pnlDataFields.SuspendLayout()
        Me.pnlDataType.SuspendLayout()
        Me.pnlFrequency.SuspendLayout()
        Me.pnlFormat.SuspendLayout()
        CType(Me.Preview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FlpStepThree.SuspendLayout()
        Me.GroupBoxStepThree.SuspendLayout()
        CType(Me.InfoCurrency, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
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
        Me.FlagList.Images.SetKeyName(PADDING_GROUP, "drap_ATG.png")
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
        Me.FlagList.Images.SetKeyName(PADDING_SIZE, "drap_BRB.png")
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
        '
        'FrequencyInfo
        '
        Me.FrequencyInfo.Image = My.Resources.Resources.help_icon
        Me.FrequencyInfo.Location = New System.Drawing.Point(297, 28)
        Me.FrequencyInfo.Name = "FrequencyInfo"
        Me.FrequencyInfo.Size = New System.Drawing.Size(22, 22)
        Me.FrequencyInfo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.FrequencyInfo.TabIndex = 101
        Me.FrequencyInfo.TabStop = False
        Me.ToolTip1.SetToolTip(Me.FrequencyInfo, resources.GetString("FrequencyInfo.ToolTip"))
        '
        'imgBackPaddingQuestion
        '
        Me.imgBackPaddingQuestion.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.imgBackPaddingQuestion.Image = My.Resources.Resources.help_icon
        Me.imgBackPaddingQuestion.Location = New System.Drawing.Point(231, 549)
        Me.imgBackPaddingQuestion.Name = "imgBackPaddingQuestion"
        Me.imgBackPaddingQuestion.Size = New System.Drawing.Size(24, 24)
        Me.imgBackPaddingQuestion.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.imgBackPaddingQuestion.TabIndex = 46
        Me.imgBackPaddingQuestion.TabStop = False
        Me.ToolTip1.SetToolTip(Me.imgBackPaddingQuestion, "If no Close Price is available, retrieves the last available Close" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Price" & _
        " within the specified number of days. Useful for illiquid" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "companies")
        '
        'HeaderInfo
        '
        Me.HeaderInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.HeaderInfo.Image = My.Resources.Resources.help_icon
        Me.HeaderInfo.Location = New System.Drawing.Point(326, 186)
        Me.HeaderInfo.Name = "HeaderInfo"
        Me.HeaderInfo.Size = New System.Drawing.Size(22, 22)
        Me.HeaderInfo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.HeaderInfo.TabIndex = 101
        Me.HeaderInfo.TabStop = False
        Me.ToolTip1.SetToolTip(Me.HeaderInfo, "Company identifier in the column or row header of the output table.")
        '
        'InfosCentsAdj
        '
        Me.InfosCentsAdj.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.InfosCentsAdj.Image = My.Resources.Resources.help_icon
        Me.InfosCentsAdj.Location = New System.Drawing.Point(131, 262)
        Me.InfosCentsAdj.Name = "InfosCentsAdj"
        Me.InfosCentsAdj.Size = New System.Drawing.Size(24, 24)
        Me.InfosCentsAdj.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.InfosCentsAdj.TabIndex = 100
        Me.InfosCentsAdj.TabStop = False
        Me.ToolTip1.SetToolTip(Me.InfosCentsAdj, "Convert GBX quotes To GBP, ZAC to ZAR And ILA to ILS" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(for example G" & _
        "BX to GBP, prices are multiplied by 100)")
        '
        'ButtonDownUnivers
        '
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
        Me.ButtonDownUnivers.Location = New System.Drawing.Point(52, 510)
        Me.ButtonDownUnivers.Name = "ButtonDownUnivers"
        Me.ButtonDownUnivers.Size = New System.Drawing.Size(35, 23)
        Me.ButtonDownUnivers.TabIndex = 90
        Me.ToolTip1.SetToolTip(Me.ButtonDownUnivers, "Down")
        Me.ButtonDownUnivers.UseVisualStyleBackColor = False
        '
        'ButtonUpUnivers
        '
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
        Me.ButtonUpUnivers.Location = New System.Drawing.Point(11, 510)
        Me.ButtonUpUnivers.Name = "ButtonUpUnivers"
        Me.ButtonUpUnivers.Size = New System.Drawing.Size(35, 23)
        Me.ButtonUpUnivers.TabIndex = 89
        Me.ToolTip1.SetToolTip(Me.ButtonUpUnivers, "Up")
        Me.ButtonUpUnivers.UseVisualStyleBackColor = False
        '
        'LinkTitleOne
        '
        Me.LinkTitleOne.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(173, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.LinkTitleOne.AutoSize = True
        Me.LinkTitleOne.BackColor = System.Drawing.Color.Transparent
        Me.LinkTitleOne.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkTitleOne.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.LinkTitleOne.LinkColor = System.Drawing.Color.White
        Me.LinkTitleOne.Location = New System.Drawing.Point(8, 5)
        Me.LinkTitleOne.Name = "LinkTitleOne"
        Me.LinkTitleOne.Size = New System.Drawing.Size(142, 19)
        Me.LinkTitleOne.TabIndex = 50
        Me.LinkTitleOne.TabStop = True
        Me.LinkTitleOne.Text = "Instrument Selection"
        '
        'LinkTitleTwo
        '
        Me.LinkTitleTwo.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(173, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.LinkTitleTwo.AutoSize = True
        Me.LinkTitleTwo.BackColor = System.Drawing.Color.Transparent
        Me.LinkTitleTwo.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkTitleTwo.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.LinkTitleTwo.LinkColor = System.Drawing.Color.LightGray
        Me.LinkTitleTwo.Location = New System.Drawing.Point(158, 5)
        Me.LinkTitleTwo.Name = "LinkTitleTwo"
        Me.LinkTitleTwo.Size = New System.Drawing.Size(89, 19)
        Me.LinkTitleTwo.TabIndex = 51
        Me.LinkTitleTwo.TabStop = True
        Me.LinkTitleTwo.Text = "Data Format"
        '
        'LinkTitleThree
        '
        Me.LinkTitleThree.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(173, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.LinkTitleThree.AutoSize = True
        Me.LinkTitleThree.BackColor = System.Drawing.Color.Transparent
        Me.LinkTitleThree.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkTitleThree.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.LinkTitleThree.LinkColor = System.Drawing.Color.LightGray
        Me.LinkTitleThree.Location = New System.Drawing.Point(258, 5)
        Me.LinkTitleThree.Name = "LinkTitleThree"
        Me.LinkTitleThree.Size = New System.Drawing.Size(110, 19)
        Me.LinkTitleThree.TabIndex = 52
        Me.LinkTitleThree.TabStop = True
        Me.LinkTitleThree.Text = "Output Settings"
        '
        'lblSeparetor
        '
        Me.lblSeparetor.AutoSize = True
        Me.lblSeparetor.BackColor = System.Drawing.Color.Transparent
        Me.lblSeparetor.Font = New System.Drawing.Font("Calibri", 12.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSeparetor.ForeColor = System.Drawing.Color.LightGray
        Me.lblSeparetor.Location = New System.Drawing.Point(145, 5)
        Me.lblSeparetor.Name = "lblSeparetor"
        Me.lblSeparetor.Size = New System.Drawing.Size(18, 21)
        Me.lblSeparetor.TabIndex = 80
        Me.lblSeparetor.Text = ">"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Calibri", 12.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.LightGray
        Me.Label1.Location = New System.Drawing.Point(245, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(18, 21)
        Me.Label1.TabIndex = 81
        Me.Label1.Text = ">"
        '
        'FlpStepOne
        '
        Me.FlpStepOne.AutoScroll = True
        Me.FlpStepOne.Controls.Add(Me.GroupBoxStepOne)
        Me.FlpStepOne.Location = New System.Drawing.Point(8, 28)
        Me.FlpStepOne.Name = "FlpStepOne"
        Me.FlpStepOne.Size = New System.Drawing.Size(366, 631)
        Me.FlpStepOne.TabIndex = 82
        '
        'GroupBoxStepOne
        '
        Me.GroupBoxStepOne.BackColor = System.Drawing.Color.FromArgb(CType(CType(2, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.GroupBoxStepOne.Controls.Add(Me.ButtonDownUnivers)
        Me.GroupBoxStepOne.Controls.Add(Me.ButtonUpUnivers)
        Me.GroupBoxStepOne.Controls.Add(Me.linkBrowseIndexConstituents)
        Me.GroupBoxStepOne.Controls.Add(Me.linkBrowseList)
        Me.GroupBoxStepOne.Controls.Add(Me.btnRemoveAll)
        Me.GroupBoxStepOne.Controls.Add(Me.chkExcludeInactive)
        Me.GroupBoxStepOne.Controls.Add(Me.lblWarningNoComp)
        Me.GroupBoxStepOne.Controls.Add(Me.txtCompanySearch)
        Me.GroupBoxStepOne.Controls.Add(Me.btnSearch)
        Me.GroupBoxStepOne.Controls.Add(Me.gifWait)
        Me.GroupBoxStepOne.Controls.Add(Me.btnGoToStepTwo)
        Me.GroupBoxStepOne.Controls.Add(Me.AutoCompleteListView)
        Me.GroupBoxStepOne.Controls.Add(Me.UniverseSelection)
        Me.GroupBoxStepOne.Controls.Add(Me.lblUniverseSelection)
        Me.GroupBoxStepOne.ForeColor = System.Drawing.Color.White
        Me.GroupBoxStepOne.Location = New System.Drawing.Point(3, 3)
        Me.GroupBoxStepOne.Name = "GroupBoxStepOne"
        Me.GroupBoxStepOne.Size = New System.Drawing.Size(360, 625)
        Me.GroupBoxStepOne.TabIndex = 1
        '
        'linkBrowseIndexConstituents
        '
        Me.linkBrowseIndexConstituents.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(173, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.linkBrowseIndexConstituents.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.linkBrowseIndexConstituents.AutoSize = True
        Me.linkBrowseIndexConstituents.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.linkBrowseIndexConstituents.LinkColor = System.Drawing.Color.Gainsboro
        Me.linkBrowseIndexConstituents.Location = New System.Drawing.Point(198, 74)
        Me.linkBrowseIndexConstituents.Name = "linkBrowseIndexConstituents"
        Me.linkBrowseIndexConstituents.Size = New System.Drawing.Size(151, 14)
        Me.linkBrowseIndexConstituents.TabIndex = 5
        Me.linkBrowseIndexConstituents.TabStop = True
        Me.linkBrowseIndexConstituents.Text = "Browse Index Constituents"
        Me.linkBrowseIndexConstituents.VisitedLinkColor = System.Drawing.Color.Gainsboro
        Me.linkBrowseIndexConstituents.Visible = False
        '
        'linkBrowseList
        '
        Me.linkBrowseList.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(173, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.linkBrowseList.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.linkBrowseList.AutoSize = True
        Me.linkBrowseList.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.linkBrowseList.LinkColor = System.Drawing.Color.Gainsboro
        Me.linkBrowseList.Location = New System.Drawing.Point(256, 52)
        Me.linkBrowseList.Name = "linkBrowseList"
        Me.linkBrowseList.Size = New System.Drawing.Size(93, 14)
        Me.linkBrowseList.TabIndex = 4
        Me.linkBrowseList.TabStop = True
        Me.linkBrowseList.Text = "Browse My Lists"
        Me.linkBrowseList.VisitedLinkColor = System.Drawing.Color.Gainsboro
        '
        'btnRemoveAll
        '
        Me.btnRemoveAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRemoveAll.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnRemoveAll.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnRemoveAll.FlatAppearance.BorderSize = 0
        Me.btnRemoveAll.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnRemoveAll.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnRemoveAll.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.btnRemoveAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRemoveAll.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRemoveAll.ForeColor = System.Drawing.Color.Black
        Me.btnRemoveAll.Location = New System.Drawing.Point(250, 510)
        Me.btnRemoveAll.Name = "btnRemoveAll"
        Me.btnRemoveAll.Size = New System.Drawing.Size(99, 23)
        Me.btnRemoveAll.TabIndex = 7
        Me.btnRemoveAll.Text = "Remove All"
        Me.btnRemoveAll.UseVisualStyleBackColor = False
        '
        'chkExcludeInactive
        '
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
        '
        'lblWarningNoComp
        '
        Me.lblWarningNoComp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblWarningNoComp.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(75, Byte), Integer))
        Me.lblWarningNoComp.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarningNoComp.ForeColor = System.Drawing.Color.White
        Me.lblWarningNoComp.Location = New System.Drawing.Point(10, 582)
        Me.lblWarningNoComp.Name = "lblWarningNoComp"
        Me.lblWarningNoComp.Size = New System.Drawing.Size(252, PADDING_SIZE)
        Me.lblWarningNoComp.TabIndex = 77
        Me.lblWarningNoComp.Text = "Please select instruments" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "before moving to step 2"
        Me.lblWarningNoComp.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCompanySearch
        '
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
        '
        'btnSearch
        '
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
        '
        'gifWait
        '
        Me.gifWait.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gifWait.Image = CType(resources.GetObject("gifWait.Image"), System.Drawing.Image)
        Me.gifWait.Location = New System.Drawing.Point(220, 509)
        Me.gifWait.Name = "gifWait"
        Me.gifWait.Size = New System.Drawing.Size(24, 24)
        Me.gifWait.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.gifWait.TabIndex = 46
        Me.gifWait.TabStop = False
        Me.gifWait.Visible = False
        '
        'btnGoToStepTwo
        '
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
        Me.btnGoToStepTwo.Location = New System.Drawing.Point(269, 582)
        Me.btnGoToStepTwo.Name = "btnGoToStepTwo"
        Me.btnGoToStepTwo.Size = New System.Drawing.Size(80, PADDING_SIZE)
        Me.btnGoToStepTwo.TabIndex = 8
        Me.btnGoToStepTwo.Text = "Next"
        Me.btnGoToStepTwo.UseVisualStyleBackColor = False
        '
        'AutoCompleteListView
        '
        Me.AutoCompleteListView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AutoCompleteListView.AutoArrange = False
        Me.AutoCompleteListView.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.AutoCompleteListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colName, Me.colType})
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
        Me.AutoCompleteListView.Size = New System.Drawing.Size(338, 47)
        Me.AutoCompleteListView.SmallImageList = Me.FlagList
        Me.AutoCompleteListView.TabIndex = 8
        Me.AutoCompleteListView.TileSize = New System.Drawing.Size(250, 15)
        Me.AutoCompleteListView.UseCompatibleStateImageBehavior = False
        Me.AutoCompleteListView.View = System.Windows.Forms.View.Details
        '
        'colName
        '
        Me.colName.Text = "Company Name"
        Me.colName.Width = 240
        '
        'colType
        '
        Me.colType.Text = "Ticker"
        Me.colType.Width = 73
        '
        'UniverseSelection
        '
        Me.UniverseSelection.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UniverseSelection.AutoArrange = False
        Me.UniverseSelection.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.UniverseSelection.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.UniverseSelection.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colCompanyName, Me.colTypeInstrument})
        Me.UniverseSelection.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UniverseSelection.ForeColor = System.Drawing.Color.White
        Me.UniverseSelection.FullRowSelect = True
        Me.UniverseSelection.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.UniverseSelection.HideSelection = False
        Me.UniverseSelection.LargeImageList = Me.FlagList
        Me.UniverseSelection.Location = New System.Drawing.Point(11, 109)
        Me.UniverseSelection.Name = "UniverseSelection"
        Me.UniverseSelection.ShowItemToolTips = True
        Me.UniverseSelection.Size = New System.Drawing.Size(338, 394)
        Me.UniverseSelection.SmallImageList = Me.FlagList
        Me.UniverseSelection.TabIndex = 6
        Me.UniverseSelection.TileSize = New System.Drawing.Size(235, 20)
        Me.UniverseSelection.UseCompatibleStateImageBehavior = False
        Me.UniverseSelection.View = System.Windows.Forms.View.Details
        '
        'colCompanyName
        '
        Me.colCompanyName.Text = "Company Name"
        Me.colCompanyName.Width = 239
        '
        'colTypeInstrument
        '
        Me.colTypeInstrument.Text = "Ticker"
        Me.colTypeInstrument.Width = 99
        '
        'lblUniverseSelection
        '
        Me.lblUniverseSelection.AutoSize = True
        Me.lblUniverseSelection.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUniverseSelection.Location = New System.Drawing.Point(11, 91)
        Me.lblUniverseSelection.Name = "lblUniverseSelection"
        Me.lblUniverseSelection.Size = New System.Drawing.Size(75, 14)
        Me.lblUniverseSelection.TabIndex = 52
        Me.lblUniverseSelection.Text = "My Selection"
        '
        'FlpStepTwo
        '
        Me.FlpStepTwo.AutoScroll = True
        Me.FlpStepTwo.Controls.Add(Me.GroupBoxStepTwo)
        Me.FlpStepTwo.Location = New System.Drawing.Point(379, 28)
        Me.FlpStepTwo.Name = "FlpStepTwo"
        Me.FlpStepTwo.Size = New System.Drawing.Size(366, 631)
        Me.FlpStepTwo.TabIndex = 83
        '
        'GroupBoxStepTwo
        '
        Me.GroupBoxStepTwo.Controls.Add(Me.lnkAdjustDividendWarning)
        Me.GroupBoxStepTwo.Controls.Add(Me.pnlPeriod)
        Me.GroupBoxStepTwo.Controls.Add(Me.pnlIntervalIntraday)
        Me.GroupBoxStepTwo.Controls.Add(Me.pnlDataFields)
        Me.GroupBoxStepTwo.Controls.Add(Me.pnlDataType)
        Me.GroupBoxStepTwo.Controls.Add(Me.pnlFrequency)
        Me.GroupBoxStepTwo.Controls.Add(Me.pnlFormat)
        Me.GroupBoxStepTwo.Controls.Add(Me.imgBackPaddingQuestion)
        Me.GroupBoxStepTwo.Controls.Add(Me.lblBackPadding)
        Me.GroupBoxStepTwo.Controls.Add(Me.txtBackPadding)
        Me.GroupBoxStepTwo.Controls.Add(Me.btnBackToStepOne)
        Me.GroupBoxStepTwo.Controls.Add(Me.btnGoToStepThree)
        Me.GroupBoxStepTwo.Controls.Add(Me.Preview)
        Me.GroupBoxStepTwo.Controls.Add(Me.Label14)
        Me.GroupBoxStepTwo.ForeColor = System.Drawing.Color.White
        Me.GroupBoxStepTwo.Location = New System.Drawing.Point(3, 3)
        Me.GroupBoxStepTwo.Name = "GroupBoxStepTwo"
        Me.GroupBoxStepTwo.Size = New System.Drawing.Size(360, 625)
        Me.GroupBoxStepTwo.TabIndex = 11
        '
        'lnkAdjustDividendWarning
        '
        Me.lnkAdjustDividendWarning.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(75, Byte), Integer))
        Me.lnkAdjustDividendWarning.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkAdjustDividendWarning.LinkArea = New System.Windows.Forms.LinkArea(36, 20)
        Me.lnkAdjustDividendWarning.LinkColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lnkAdjustDividendWarning.Location = New System.Drawing.Point(93, 582)
        Me.lnkAdjustDividendWarning.Name = "lnkAdjustDividendWarning"
        Me.lnkAdjustDividendWarning.Size = New System.Drawing.Size(173, PADDING_SIZE)
        Me.lnkAdjustDividendWarning.TabIndex = 102
        Me.lnkAdjustDividendWarning.TabStop = True
        Me.lnkAdjustDividendWarning.Text = "Adjust Dividend has effect" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "only on InstrumentCodes"
        Me.lnkAdjustDividendWarning.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lnkAdjustDividendWarning.UseCompatibleTextRendering = True
        '
        'pnlPeriod
        '
        Me.pnlPeriod.Controls.Add(Me.dtEndPeriod)
        Me.pnlPeriod.Controls.Add(Me.dtStartPeriod)
        Me.pnlPeriod.Controls.Add(Me.cmbDateEnd)
        Me.pnlPeriod.Controls.Add(Me.Label7)
        Me.pnlPeriod.Controls.Add(Me.rbPeriodFullHistory)
        Me.pnlPeriod.Controls.Add(Me.CMBPeriod)
        Me.pnlPeriod.Controls.Add(Me.CMBNb)
        Me.pnlPeriod.Controls.Add(Me.Label11)
        Me.pnlPeriod.Controls.Add(Me.rbPeriodLast)
        Me.pnlPeriod.Controls.Add(Me.rbPeriodRange)
        Me.pnlPeriod.Location = New System.Drawing.Point(9, 424)
        Me.pnlPeriod.Name = "pnlPeriod"
        Me.pnlPeriod.Size = New System.Drawing.Size(344, 124)
        Me.pnlPeriod.TabIndex = 88
        '
        'dtEndPeriod
        '
        Me.dtEndPeriod.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.dtEndPeriod.BackDisabledColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.dtEndPeriod.ForeColor = System.Drawing.Color.White
        Me.dtEndPeriod.ForeDisabledColor = System.Drawing.Color.White
        Me.dtEndPeriod.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtEndPeriod.Location = New System.Drawing.Point(185, 98)
        Me.dtEndPeriod.Name = "dtEndPeriod"
        Me.dtEndPeriod.Size = New System.Drawing.Size(129, 21)
        Me.dtEndPeriod.TabIndex = 35
        Me.dtEndPeriod.TabStop = False
        Me.dtEndPeriod.Visible = False
        '
        'dtStartPeriod
        '
        Me.dtStartPeriod.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.dtStartPeriod.BackDisabledColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.dtStartPeriod.ForeColor = System.Drawing.Color.White
        Me.dtStartPeriod.ForeDisabledColor = System.Drawing.Color.White
        Me.dtStartPeriod.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtStartPeriod.Location = New System.Drawing.Point(78, 72)
        Me.dtStartPeriod.Name = "dtStartPeriod"
        Me.dtStartPeriod.Size = New System.Drawing.Size(80, 21)
        Me.dtStartPeriod.TabIndex = 27
        '
        'cmbDateEnd
        '
        Me.cmbDateEnd.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.cmbDateEnd.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDateEnd.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbDateEnd.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbDateEnd.ForeColor = System.Drawing.Color.White
        Me.cmbDateEnd.FormattingEnabled = True
        Me.cmbDateEnd.Location = New System.Drawing.Point(185, 72)
        Me.cmbDateEnd.Name = "cmbDateEnd"
        Me.cmbDateEnd.Size = New System.Drawing.Size(130, 22)
        Me.cmbDateEnd.TabIndex = 28
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(10, 4)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(42, 14)
        Me.Label7.TabIndex = 95
        Me.Label7.Text = "Period"
        '
        'rbPeriodFullHistory
        '
        Me.rbPeriodFullHistory.AutoSize = True
        Me.rbPeriodFullHistory.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbPeriodFullHistory.Location = New System.Drawing.Point(10, 50)
        Me.rbPeriodFullHistory.Name = "rbPeriodFullHistory"
        Me.rbPeriodFullHistory.Size = New System.Drawing.Size(142, 18)
        Me.rbPeriodFullHistory.TabIndex = 25
        Me.rbPeriodFullHistory.TabStop = True
        Me.rbPeriodFullHistory.Text = "&Full History available"
        Me.rbPeriodFullHistory.UseVisualStyleBackColor = True
        '
        'CMBPeriod
        '
        Me.CMBPeriod.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.CMBPeriod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CMBPeriod.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMBPeriod.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMBPeriod.ForeColor = System.Drawing.Color.White
        Me.CMBPeriod.FormattingEnabled = True
        Me.CMBPeriod.Location = New System.Drawing.Point(136, 24)
        Me.CMBPeriod.Name = "CMBPeriod"
        Me.CMBPeriod.Size = New System.Drawing.Size(128, 22)
        Me.CMBPeriod.TabIndex = 24
        '
        'CMBNb
        '
        Me.CMBNb.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.CMBNb.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMBNb.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMBNb.ForeColor = System.Drawing.Color.White
        Me.CMBNb.FormattingEnabled = True
        Me.CMBNb.Location = New System.Drawing.Point(78, 24)
        Me.CMBNb.Name = "CMBNb"
        Me.CMBNb.Size = New System.Drawing.Size(52, 22)
        Me.CMBNb.TabIndex = 23
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(163, 77)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(19, 14)
        Me.Label11.TabIndex = 93
        Me.Label11.Text = "To"
        '
        'rbPeriodLast
        '
        Me.rbPeriodLast.AutoSize = True
        Me.rbPeriodLast.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbPeriodLast.Location = New System.Drawing.Point(10, 25)
        Me.rbPeriodLast.Name = "rbPeriodLast"
        Me.rbPeriodLast.Size = New System.Drawing.Size(47, 18)
        Me.rbPeriodLast.TabIndex = 22
        Me.rbPeriodLast.TabStop = True
        Me.rbPeriodLast.Text = "&Last"
        Me.rbPeriodLast.UseVisualStyleBackColor = True
        '
        'rbPeriodRange
        '
        Me.rbPeriodRange.AutoSize = True
        Me.rbPeriodRange.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbPeriodRange.Location = New System.Drawing.Point(10, 75)
        Me.rbPeriodRange.Name = "rbPeriodRange"
        Me.rbPeriodRange.Size = New System.Drawing.Size(52, 18)
        Me.rbPeriodRange.TabIndex = 26
        Me.rbPeriodRange.TabStop = True
        Me.rbPeriodRange.Text = "&From"
        Me.rbPeriodRange.UseVisualStyleBackColor = True
        '
        'pnlIntervalIntraday
        '
        Me.pnlIntervalIntraday.BackColor = System.Drawing.Color.FromArgb(CType(CType(2, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.pnlIntervalIntraday.Controls.Add(Me.lnkIntradayWarning)
        Me.pnlIntervalIntraday.Controls.Add(Me.lblInterval)
        Me.pnlIntervalIntraday.Controls.Add(Me.lblRange)
        Me.pnlIntervalIntraday.Controls.Add(Me.cmbRangeIntraday)
        Me.pnlIntervalIntraday.Controls.Add(Me.cmbIntervalIntraday)
        Me.pnlIntervalIntraday.Location = New System.Drawing.Point(292, 554)
        Me.pnlIntervalIntraday.Name = "pnlIntervalIntraday"
        Me.pnlIntervalIntraday.Size = New System.Drawing.Size(344, 144)
        Me.pnlIntervalIntraday.TabIndex = 102
        '
        'lnkIntradayWarning
        '
        Me.lnkIntradayWarning.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(75, Byte), Integer))
        Me.lnkIntradayWarning.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkIntradayWarning.LinkArea = New System.Windows.Forms.LinkArea(40, 15)
        Me.lnkIntradayWarning.LinkColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lnkIntradayWarning.Location = New System.Drawing.Point(PADDING_GROUP, 94)
        Me.lnkIntradayWarning.Name = "lnkIntradayWarning"
        Me.lnkIntradayWarning.Size = New System.Drawing.Size(290, 35)
        Me.lnkIntradayWarning.TabIndex = 103
        Me.lnkIntradayWarning.TabStop = True
        Me.lnkIntradayWarning.Text = "Quotes Intraday retrieves data" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "only of InstrumentCodes"
        Me.lnkIntradayWarning.UseCompatibleTextRendering = True
        '
        'lblInterval
        '
        Me.lblInterval.AutoSize = True
        Me.lblInterval.BackColor = System.Drawing.Color.Transparent
        Me.lblInterval.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInterval.Location = New System.Drawing.Point(10, 63)
        Me.lblInterval.Name = "lblInterval"
        Me.lblInterval.Size = New System.Drawing.Size(49, 14)
        Me.lblInterval.TabIndex = 96
        Me.lblInterval.Text = "Interval"
        '
        'lblRange
        '
        Me.lblRange.AutoSize = True
        Me.lblRange.BackColor = System.Drawing.Color.Transparent
        Me.lblRange.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRange.Location = New System.Drawing.Point(10, 23)
        Me.lblRange.Name = "lblRange"
        Me.lblRange.Size = New System.Drawing.Size(41, 14)
        Me.lblRange.TabIndex = 95
        Me.lblRange.Text = "Range"
        '
        'cmbRangeIntraday
        '
        Me.cmbRangeIntraday.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.cmbRangeIntraday.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbRangeIntraday.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbRangeIntraday.ForeColor = System.Drawing.Color.White
        Me.cmbRangeIntraday.FormattingEnabled = True
        Me.cmbRangeIntraday.Location = New System.Drawing.Point(62, 20)
        Me.cmbRangeIntraday.Name = "cmbRangeIntraday"
        Me.cmbRangeIntraday.Size = New System.Drawing.Size(241, 22)
        Me.cmbRangeIntraday.TabIndex = 24
        '
        'cmbIntervalIntraday
        '
        Me.cmbIntervalIntraday.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.cmbIntervalIntraday.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbIntervalIntraday.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbIntervalIntraday.ForeColor = System.Drawing.Color.White
        Me.cmbIntervalIntraday.FormattingEnabled = True
        Me.cmbIntervalIntraday.Location = New System.Drawing.Point(62, 60)
        Me.cmbIntervalIntraday.Name = "cmbIntervalIntraday"
        Me.cmbIntervalIntraday.Size = New System.Drawing.Size(241, 22)
        Me.cmbIntervalIntraday.TabIndex = 23
        '
        'pnlDataFields
        '
        Me.pnlDataFields.Controls.Add(Me.ChkAdjusteDividend)
        Me.pnlDataFields.Controls.Add(Me.rbBasicNonAdjustedData)
        Me.pnlDataFields.Controls.Add(Me.rbBasicAdjustedData)
        Me.pnlDataFields.Controls.Add(Me.rbFullAdjustedData)
        Me.pnlDataFields.Controls.Add(Me.Label6)
        Me.pnlDataFields.Location = New System.Drawing.Point(184, 15)
        Me.pnlDataFields.Name = "pnlDataFields"
        Me.pnlDataFields.Size = New System.Drawing.Size(171, 120)
        Me.pnlDataFields.TabIndex = 87
        '
        'ChkAdjusteDividend
        '
        Me.ChkAdjusteDividend.AutoSize = True
        Me.ChkAdjusteDividend.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkAdjusteDividend.Location = New System.Drawing.Point(10, 100)
        Me.ChkAdjusteDividend.Name = "ChkAdjusteDividend"
        Me.ChkAdjusteDividend.Size = New System.Drawing.Size(112, 18)
        Me.ChkAdjusteDividend.TabIndex = 102
        Me.ChkAdjusteDividend.Text = "&Adjust Dividend"
        Me.ChkAdjusteDividend.UseVisualStyleBackColor = True
        '
        'rbBasicNonAdjustedData
        '
        Me.rbBasicNonAdjustedData.AutoSize = True
        Me.rbBasicNonAdjustedData.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbBasicNonAdjustedData.Location = New System.Drawing.Point(10, 75)
        Me.rbBasicNonAdjustedData.Name = "rbBasicNonAdjustedData"
        Me.rbBasicNonAdjustedData.Size = New System.Drawing.Size(130, 18)
        Me.rbBasicNonAdjustedData.TabIndex = 19
        Me.rbBasicNonAdjustedData.TabStop = True
        Me.rbBasicNonAdjustedData.Text = "Basic Non Adjusted"
        Me.rbBasicNonAdjustedData.UseVisualStyleBackColor = True
        '
        'rbBasicAdjustedData
        '
        Me.rbBasicAdjustedData.AutoSize = True
        Me.rbBasicAdjustedData.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbBasicAdjustedData.Location = New System.Drawing.Point(10, 25)
        Me.rbBasicAdjustedData.Name = "rbBasicAdjustedData"
        Me.rbBasicAdjustedData.Size = New System.Drawing.Size(133, 18)
        Me.rbBasicAdjustedData.TabIndex = 17
        Me.rbBasicAdjustedData.TabStop = True
        Me.rbBasicAdjustedData.Text = "Basic Split Adjusted"
        Me.rbBasicAdjustedData.UseVisualStyleBackColor = True
        '
        'rbFullAdjustedData
        '
        Me.rbFullAdjustedData.AutoSize = True
        Me.rbFullAdjustedData.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbFullAdjustedData.Location = New System.Drawing.Point(10, 50)
        Me.rbFullAdjustedData.Name = "rbFullAdjustedData"
        Me.rbFullAdjustedData.Size = New System.Drawing.Size(125, 18)
        Me.rbFullAdjustedData.TabIndex = 18
        Me.rbFullAdjustedData.TabStop = True
        Me.rbFullAdjustedData.Text = "Full Split Adjusted"
        Me.rbFullAdjustedData.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(10, 4)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(70, 14)
        Me.Label6.TabIndex = 79
        Me.Label6.Text = "Data Fields"
        '
        'pnlDataType
        '
        Me.pnlDataType.Controls.Add(Me.rbIntradayQuotes)
        Me.pnlDataType.Controls.Add(Me.rbDividend)
        Me.pnlDataType.Controls.Add(Me.rbQuotes)
        Me.pnlDataType.Controls.Add(Me.rbMarketCapitalisation)
        Me.pnlDataType.Controls.Add(Me.rbETA)
        Me.pnlDataType.Controls.Add(Me.rbTargetPrice)
        Me.pnlDataType.Controls.Add(Me.rbEstimatesSP)
        Me.pnlDataType.Controls.Add(Me.Label4)
        Me.pnlDataType.Location = New System.Drawing.Point(9, 15)
        Me.pnlDataType.Name = "pnlDataType"
        Me.pnlDataType.Size = New System.Drawing.Size(154, 177)
        Me.pnlDataType.TabIndex = 88
        Me.rbTargetPrice.Visible = False
        Me.rbMarketCapitalisation.Visible = False
        Me.rbEstimatesSP.Visible = False
        '
        'rbIntradayQuotes
        '
        Me.rbIntradayQuotes.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rbIntradayQuotes.AutoSize = True
        Me.rbIntradayQuotes.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbIntradayQuotes.Location = New System.Drawing.Point(10, 75)
        Me.rbIntradayQuotes.Name = "rbIntradayQuotes"
        Me.rbIntradayQuotes.Size = New System.Drawing.Size(112, 18)
        Me.rbIntradayQuotes.TabIndex = 79
        Me.rbIntradayQuotes.TabStop = True
        Me.rbIntradayQuotes.Text = "Quotes Intraday"
        Me.rbIntradayQuotes.UseVisualStyleBackColor = True
        '
        'rbDividend
        '
        Me.rbDividend.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rbDividend.AutoSize = True
        Me.rbDividend.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbDividend.Location = New System.Drawing.Point(10, 50)
        Me.rbDividend.Name = "rbDividend"
        Me.rbDividend.Size = New System.Drawing.Size(74, 18)
        Me.rbDividend.TabIndex = PADDING_GROUP
        Me.rbDividend.TabStop = True
        Me.rbDividend.Text = "Dividend"
        Me.rbDividend.UseVisualStyleBackColor = True
        '
        'rbQuotes
        '
        Me.rbQuotes.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rbQuotes.AutoSize = True
        Me.rbQuotes.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbQuotes.Location = New System.Drawing.Point(10, 25)
        Me.rbQuotes.Name = "rbQuotes"
        Me.rbQuotes.Size = New System.Drawing.Size(95, 18)
        Me.rbQuotes.TabIndex = 11
        Me.rbQuotes.TabStop = True
        Me.rbQuotes.Text = "Quotes Daily"
        Me.rbQuotes.UseVisualStyleBackColor = True
        '
        'rbMarketCapitalisation
        '
        Me.rbMarketCapitalisation.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rbMarketCapitalisation.AutoSize = True
        Me.rbMarketCapitalisation.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbMarketCapitalisation.Location = New System.Drawing.Point(10, 150)
        Me.rbMarketCapitalisation.Name = "rbMarketCapitalisation"
        Me.rbMarketCapitalisation.Size = New System.Drawing.Size(142, 18)
        Me.rbMarketCapitalisation.TabIndex = 12
        Me.rbMarketCapitalisation.TabStop = True
        Me.rbMarketCapitalisation.Text = "Market Capitalization"
        Me.rbMarketCapitalisation.UseVisualStyleBackColor = True
        '
        'rbETA
        '
        Me.rbETA.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rbETA.AutoSize = True
        Me.rbETA.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbETA.Location = New System.Drawing.Point(87, 5)
        Me.rbETA.Name = "rbETA"
        Me.rbETA.Size = New System.Drawing.Size(43, 18)
        Me.rbETA.TabIndex = 16
        Me.rbETA.TabStop = True
        Me.rbETA.Text = "ETA"
        Me.rbETA.UseVisualStyleBackColor = True
        '
        'rbTargetPrice
        '
        Me.rbTargetPrice.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rbTargetPrice.AutoSize = True
        Me.rbTargetPrice.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbTargetPrice.Location = New System.Drawing.Point(10, 125)
        Me.rbTargetPrice.Name = "rbTargetPrice"
        Me.rbTargetPrice.Size = New System.Drawing.Size(87, 18)
        Me.rbTargetPrice.TabIndex = 15
        Me.rbTargetPrice.TabStop = True
        Me.rbTargetPrice.Text = "Target Price"
        Me.rbTargetPrice.UseVisualStyleBackColor = True
        '
        'rbEstimatesSP
        '
        Me.rbEstimatesSP.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.rbEstimatesSP.AutoSize = True
        Me.rbEstimatesSP.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbEstimatesSP.Location = New System.Drawing.Point(10, 100)
        Me.rbEstimatesSP.Name = "rbEstimatesSP"
        Me.rbEstimatesSP.Size = New System.Drawing.Size(101, 18)
        Me.rbEstimatesSP.TabIndex = 14
        Me.rbEstimatesSP.TabStop = True
        Me.rbEstimatesSP.Text = "Estimates S&&P"
        Me.rbEstimatesSP.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(10, 4)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(60, 14)
        Me.Label4.TabIndex = 78
        Me.Label4.Text = "Data Type"
        '
        'pnlFrequency
        '
        Me.pnlFrequency.AutoSize = True
        Me.pnlFrequency.Controls.Add(Me.FrequencyInfo)
        Me.pnlFrequency.Controls.Add(Me.rbEndOfPeriod)
        Me.pnlFrequency.Controls.Add(Me.rbRolling)
        Me.pnlFrequency.Controls.Add(Me.cmbFrequency)
        Me.pnlFrequency.Controls.Add(Me.lblFrequency)
        Me.pnlFrequency.Location = New System.Drawing.Point(9, 365)
        Me.pnlFrequency.Name = "pnlFrequency"
        Me.pnlFrequency.Size = New System.Drawing.Size(344, 55)
        Me.pnlFrequency.TabIndex = 89
        '
        'rbEndOfPeriod
        '
        Me.rbEndOfPeriod.AutoSize = True
        Me.rbEndOfPeriod.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbEndOfPeriod.Location = New System.Drawing.Point(78, 30)
        Me.rbEndOfPeriod.Name = "rbEndOfPeriod"
        Me.rbEndOfPeriod.Size = New System.Drawing.Size(97, 18)
        Me.rbEndOfPeriod.TabIndex = 20
        Me.rbEndOfPeriod.TabStop = True
        Me.rbEndOfPeriod.Text = "End of Period"
        Me.rbEndOfPeriod.UseVisualStyleBackColor = True
        '
        'rbRolling
        '
        Me.rbRolling.AutoSize = True
        Me.rbRolling.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbRolling.Location = New System.Drawing.Point(205, 30)
        Me.rbRolling.Name = "rbRolling"
        Me.rbRolling.Size = New System.Drawing.Size(64, 18)
        Me.rbRolling.TabIndex = 21
        Me.rbRolling.TabStop = True
        Me.rbRolling.Text = "Rolling"
        Me.rbRolling.UseVisualStyleBackColor = True
        '
        'cmbFrequency
        '
        Me.cmbFrequency.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.cmbFrequency.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFrequency.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbFrequency.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbFrequency.ForeColor = System.Drawing.Color.White
        Me.cmbFrequency.FormattingEnabled = True
        Me.cmbFrequency.IntegralHeight = False
        Me.cmbFrequency.Location = New System.Drawing.Point(78, 4)
        Me.cmbFrequency.MaxDropDownItems = 10
        Me.cmbFrequency.Name = "cmbFrequency"
        Me.cmbFrequency.Size = New System.Drawing.Size(241, 22)
        Me.cmbFrequency.TabIndex = 29
        '
        'lblFrequency
        '
        Me.lblFrequency.AutoSize = True
        Me.lblFrequency.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFrequency.Location = New System.Drawing.Point(10, 7)
        Me.lblFrequency.Name = "lblFrequency"
        Me.lblFrequency.Size = New System.Drawing.Size(62, 14)
        Me.lblFrequency.TabIndex = 96
        Me.lblFrequency.Text = "Frequency"
        '
        'pnlFormat
        '
        Me.pnlFormat.AutoSize = True
        Me.pnlFormat.Controls.Add(Me.lblFormat)
        Me.pnlFormat.Controls.Add(Me.rbVertical)
        Me.pnlFormat.Controls.Add(Me.rbHorizontal)
        Me.pnlFormat.Location = New System.Drawing.Point(184, 140)
        Me.pnlFormat.Name = "pnlFormat"
        Me.pnlFormat.Size = New System.Drawing.Size(171, 74)
        Me.pnlFormat.TabIndex = 89
        '
        'lblFormat
        '
        Me.lblFormat.AutoSize = True
        Me.lblFormat.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFormat.Location = New System.Drawing.Point(10, 4)
        Me.lblFormat.Name = "lblFormat"
        Me.lblFormat.Size = New System.Drawing.Size(78, 14)
        Me.lblFormat.TabIndex = 81
        Me.lblFormat.Text = "Table Format"
        Me.lblFormat.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'rbVertical
        '
        Me.rbVertical.AutoSize = True
        Me.rbVertical.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbVertical.Location = New System.Drawing.Point(10, 25)
        Me.rbVertical.Name = "rbVertical"
        Me.rbVertical.Size = New System.Drawing.Size(65, 18)
        Me.rbVertical.TabIndex = 20
        Me.rbVertical.TabStop = True
        Me.rbVertical.Text = "Vertical"
        Me.rbVertical.UseVisualStyleBackColor = True
        '
        'rbHorizontal
        '
        Me.rbHorizontal.AutoSize = True
        Me.rbHorizontal.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbHorizontal.Location = New System.Drawing.Point(10, 50)
        Me.rbHorizontal.Name = "rbHorizontal"
        Me.rbHorizontal.Size = New System.Drawing.Size(82, 18)
        Me.rbHorizontal.TabIndex = 21
        Me.rbHorizontal.TabStop = True
        Me.rbHorizontal.Text = "Horizontal"
        Me.rbHorizontal.UseVisualStyleBackColor = True
        '
        'lblBackPadding
        '
        Me.lblBackPadding.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblBackPadding.AutoSize = True
        Me.lblBackPadding.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBackPadding.Location = New System.Drawing.Point(16, 552)
        Me.lblBackPadding.Name = "lblBackPadding"
        Me.lblBackPadding.Size = New System.Drawing.Size(173, 14)
        Me.lblBackPadding.TabIndex = 43
        Me.lblBackPadding.Text = "Back Padding Number of days :"
        '
        'txtBackPadding
        '
        Me.txtBackPadding.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtBackPadding.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(27, Byte), Integer), CType(CType(38, Byte), Integer))
        Me.txtBackPadding.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBackPadding.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBackPadding.ForeColor = System.Drawing.Color.White
        Me.txtBackPadding.Location = New System.Drawing.Point(194, 550)
        Me.txtBackPadding.MaxLength = 3
        Me.txtBackPadding.Name = "txtBackPadding"
        Me.txtBackPadding.Size = New System.Drawing.Size(31, 22)
        Me.txtBackPadding.TabIndex = 30
        Me.txtBackPadding.Text = "10"
        '
        'btnBackToStepOne
        '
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
        Me.btnBackToStepOne.Location = New System.Drawing.Point(10, 582)
        Me.btnBackToStepOne.Name = "btnBackToStepOne"
        Me.btnBackToStepOne.Size = New System.Drawing.Size(80, PADDING_SIZE)
        Me.btnBackToStepOne.TabIndex = 31
        Me.btnBackToStepOne.Text = "Previous"
        Me.btnBackToStepOne.UseVisualStyleBackColor = False
        '
        'btnGoToStepThree
        '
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
        Me.btnGoToStepThree.Location = New System.Drawing.Point(269, 582)
        Me.btnGoToStepThree.Name = "btnGoToStepThree"
        Me.btnGoToStepThree.Size = New System.Drawing.Size(80, PADDING_SIZE)
        Me.btnGoToStepThree.TabIndex = PADDING_SIZE
        Me.btnGoToStepThree.Text = "Next"
        Me.btnGoToStepThree.UseVisualStyleBackColor = False
        '
        'Preview
        '
        Me.Preview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Preview.Image = CType(resources.GetObject("Preview.Image"), System.Drawing.Image)
        Me.Preview.InitialImage = Nothing
        Me.Preview.Location = New System.Drawing.Point(10, 226)
        Me.Preview.Name = "Preview"
        Me.Preview.Size = New System.Drawing.Size(340, 130)
        Me.Preview.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Preview.TabIndex = 20
        Me.Preview.TabStop = False
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(10, 204)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(147, 14)
        Me.Label14.TabIndex = 35
        Me.Label14.Text = "Format Preview (Example)"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FlpStepThree
        '
        Me.FlpStepThree.AutoScroll = True
        Me.FlpStepThree.Controls.Add(Me.GroupBoxStepThree)
        Me.FlpStepThree.Location = New System.Drawing.Point(752, 28)
        Me.FlpStepThree.Name = "FlpStepThree"
        Me.FlpStepThree.Size = New System.Drawing.Size(366, 631)
        Me.FlpStepThree.TabIndex = 84
        '
        'GroupBoxStepThree
        '
        Me.GroupBoxStepThree.BackColor = System.Drawing.Color.FromArgb(CType(CType(2, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.GroupBoxStepThree.Controls.Add(Me.lblWarningCurrency)
        Me.GroupBoxStepThree.Controls.Add(Me.HeaderInfo)
        Me.GroupBoxStepThree.Controls.Add(Me.InfosCentsAdj)
        Me.GroupBoxStepThree.Controls.Add(Me.InfoCurrency)
        Me.GroupBoxStepThree.Controls.Add(Me.lblOutputLocation)
        Me.GroupBoxStepThree.Controls.Add(Me.cmbOutputLocation)
        Me.GroupBoxStepThree.Controls.Add(Me.lblHeaderContent)
        Me.GroupBoxStepThree.Controls.Add(Me.cmbTableHeader)
        Me.GroupBoxStepThree.Controls.Add(Me.cmbSorting)
        Me.GroupBoxStepThree.Controls.Add(Me.Label22)
        Me.GroupBoxStepThree.Controls.Add(Me.ChkConvertGBXGBP)
        Me.GroupBoxStepThree.Controls.Add(Me.Label2)
        Me.GroupBoxStepThree.Controls.Add(Me.Label3)
        Me.GroupBoxStepThree.Controls.Add(Me.txtNAValue)
        Me.GroupBoxStepThree.Controls.Add(Me.cmbCurrency)
        Me.GroupBoxStepThree.Controls.Add(Me.btnBackToStepTwo)
        Me.GroupBoxStepThree.Controls.Add(Me.lblWarningActiveSheet)
        Me.GroupBoxStepThree.Controls.Add(Me.GenerateTS)
        Me.GroupBoxStepThree.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBoxStepThree.ForeColor = System.Drawing.Color.White
        Me.GroupBoxStepThree.Location = New System.Drawing.Point(3, 3)
        Me.GroupBoxStepThree.Name = "GroupBoxStepThree"
        Me.GroupBoxStepThree.Size = New System.Drawing.Size(360, 625)
        Me.GroupBoxStepThree.TabIndex = 41
        '
        'lblWarningCurrency
        '
        Me.lblWarningCurrency.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblWarningCurrency.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(75, Byte), Integer))
        Me.lblWarningCurrency.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarningCurrency.ForeColor = System.Drawing.Color.White
        Me.lblWarningCurrency.Location = New System.Drawing.Point(115, 69)
        Me.lblWarningCurrency.Name = "lblWarningCurrency"
        Me.lblWarningCurrency.Size = New System.Drawing.Size(205, 30)
        Me.lblWarningCurrency.TabIndex = 103
        Me.lblWarningCurrency.Text = "Your list contains one currency. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "The conversion available is i" & _
        "n USD."
        Me.lblWarningCurrency.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblWarningCurrency.Visible = False
        '
        'InfoCurrency
        '
        Me.InfoCurrency.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.InfoCurrency.Image = My.Resources.Resources.help_icon
        Me.InfoCurrency.Location = New System.Drawing.Point(326, 40)
        Me.InfoCurrency.Name = "InfoCurrency"
        Me.InfoCurrency.Size = New System.Drawing.Size(22, 22)
        Me.InfoCurrency.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.InfoCurrency.TabIndex = 99
        Me.InfoCurrency.TabStop = False
        '
        'lblOutputLocation
        '
        Me.lblOutputLocation.AutoSize = True
        Me.lblOutputLocation.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOutputLocation.Location = New System.Drawing.Point(10, 229)
        Me.lblOutputLocation.Name = "lblOutputLocation"
        Me.lblOutputLocation.Size = New System.Drawing.Size(92, 14)
        Me.lblOutputLocation.TabIndex = 91
        Me.lblOutputLocation.Text = "Output Location"
        Me.lblOutputLocation.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbOutputLocation
        '
        Me.cmbOutputLocation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbOutputLocation.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.cmbOutputLocation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOutputLocation.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbOutputLocation.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbOutputLocation.ForeColor = System.Drawing.Color.White
        Me.cmbOutputLocation.FormattingEnabled = True
        Me.cmbOutputLocation.IntegralHeight = False
        Me.cmbOutputLocation.Location = New System.Drawing.Point(115, 226)
        Me.cmbOutputLocation.MaxDropDownItems = 10
        Me.cmbOutputLocation.Name = "cmbOutputLocation"
        Me.cmbOutputLocation.Size = New System.Drawing.Size(205, 22)
        Me.cmbOutputLocation.TabIndex = 45
        '
        'lblHeaderContent
        '
        Me.lblHeaderContent.AutoSize = True
        Me.lblHeaderContent.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHeaderContent.Location = New System.Drawing.Point(10, 191)
        Me.lblHeaderContent.Name = "lblHeaderContent"
        Me.lblHeaderContent.Size = New System.Drawing.Size(80, 14)
        Me.lblHeaderContent.TabIndex = 87
        Me.lblHeaderContent.Text = "Table Header"
        Me.lblHeaderContent.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbTableHeader
        '
        Me.cmbTableHeader.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbTableHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.cmbTableHeader.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTableHeader.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbTableHeader.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbTableHeader.ForeColor = System.Drawing.Color.White
        Me.cmbTableHeader.FormattingEnabled = True
        Me.cmbTableHeader.IntegralHeight = False
        Me.cmbTableHeader.Location = New System.Drawing.Point(115, 186)
        Me.cmbTableHeader.MaxDropDownItems = 10
        Me.cmbTableHeader.Name = "cmbTableHeader"
        Me.cmbTableHeader.Size = New System.Drawing.Size(205, 22)
        Me.cmbTableHeader.TabIndex = 44
        '
        'cmbSorting
        '
        Me.cmbSorting.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbSorting.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.cmbSorting.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSorting.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbSorting.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbSorting.ForeColor = System.Drawing.Color.White
        Me.cmbSorting.FormattingEnabled = True
        Me.cmbSorting.IntegralHeight = False
        Me.cmbSorting.Items.AddRange(New Object() {"Most Recent at Top", "Oldest at Top"})
        Me.cmbSorting.Location = New System.Drawing.Point(115, 106)
        Me.cmbSorting.MaxDropDownItems = 10
        Me.cmbSorting.Name = "cmbSorting"
        Me.cmbSorting.Size = New System.Drawing.Size(205, 22)
        Me.cmbSorting.TabIndex = 42
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(10, 111)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(44, 14)
        Me.Label22.TabIndex = 80
        Me.Label22.Text = "Sorting"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ChkConvertGBXGBP
        '
        Me.ChkConvertGBXGBP.AutoSize = True
        Me.ChkConvertGBXGBP.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkConvertGBXGBP.Location = New System.Drawing.Point(10, 266)
        Me.ChkConvertGBXGBP.Name = "ChkConvertGBXGBP"
        Me.ChkConvertGBXGBP.Size = New System.Drawing.Size(121, 18)
        Me.ChkConvertGBXGBP.TabIndex = 46
        Me.ChkConvertGBXGBP.Text = "&Cents adjustment"
        Me.ChkConvertGBXGBP.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(10, 45)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(58, 14)
        Me.Label2.TabIndex = PADDING_SIZE
        Me.Label2.Text = "Currency :"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(10, 151)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(56, 14)
        Me.Label3.TabIndex = 30
        Me.Label3.Text = "NA Value"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtNAValue
        '
        Me.txtNAValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNAValue.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.txtNAValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNAValue.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNAValue.ForeColor = System.Drawing.Color.White
        Me.txtNAValue.Location = New System.Drawing.Point(115, 146)
        Me.txtNAValue.Name = "txtNAValue"
        Me.txtNAValue.Size = New System.Drawing.Size(205, 22)
        Me.txtNAValue.TabIndex = 43
        '
        'cmbCurrency
        '
        Me.cmbCurrency.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbCurrency.BackColor = System.Drawing.Color.FromArgb(CType(CType(8, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.cmbCurrency.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbCurrency.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbCurrency.ForeColor = System.Drawing.Color.White
        Me.cmbCurrency.FormattingEnabled = True
        Me.cmbCurrency.IntegralHeight = False
        Me.cmbCurrency.Location = New System.Drawing.Point(115, 40)
        Me.cmbCurrency.MaxDropDownItems = 10
        Me.cmbCurrency.Name = "cmbCurrency"
        Me.cmbCurrency.Size = New System.Drawing.Size(205, 23)
        Me.cmbCurrency.TabIndex = 41
        '
        'btnBackToStepTwo
        '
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
        Me.btnBackToStepTwo.Location = New System.Drawing.Point(10, 582)
        Me.btnBackToStepTwo.Name = "btnBackToStepTwo"
        Me.btnBackToStepTwo.Size = New System.Drawing.Size(80, PADDING_SIZE)
        Me.btnBackToStepTwo.TabIndex = 47
        Me.btnBackToStepTwo.Text = "Previous"
        Me.btnBackToStepTwo.UseVisualStyleBackColor = False
        '
        'lblWarningActiveSheet
        '
        Me.lblWarningActiveSheet.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblWarningActiveSheet.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(75, Byte), Integer))
        Me.lblWarningActiveSheet.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarningActiveSheet.ForeColor = System.Drawing.Color.White
        Me.lblWarningActiveSheet.Location = New System.Drawing.Point(96, 582)
        Me.lblWarningActiveSheet.Name = "lblWarningActiveSheet"
        Me.lblWarningActiveSheet.Size = New System.Drawing.Size(167, PADDING_SIZE)
        Me.lblWarningActiveSheet.TabIndex = 77
        Me.lblWarningActiveSheet.Text = "This option will override content of the active cell"
        Me.lblWarningActiveSheet.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblWarningActiveSheet.Visible = False
        '
        'GenerateTS
        '
        Me.GenerateTS.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GenerateTS.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GenerateTS.Cursor = System.Windows.Forms.Cursors.Hand
        Me.GenerateTS.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GenerateTS.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GenerateTS.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GenerateTS.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(214, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GenerateTS.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GenerateTS.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GenerateTS.ForeColor = System.Drawing.Color.Black
        Me.GenerateTS.Location = New System.Drawing.Point(269, 582)
        Me.GenerateTS.Name = "GenerateTS"
        Me.GenerateTS.Size = New System.Drawing.Size(80, PADDING_SIZE)
        Me.GenerateTS.TabIndex = 48
        Me.GenerateTS.Text = "Generate"
        Me.GenerateTS.UseVisualStyleBackColor = False
        '
        'FormTSWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(2, Byte), Integer), CType(CType(85, Byte), Integer), CType(CType(100, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1125, 661)
        Me.Controls.Add(Me.FlpStepThree)
        Me.Controls.Add(Me.FlpStepTwo)
        Me.Controls.Add(Me.FlpStepOne)
        Me.Controls.Add(Me.Label1)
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
        Me.Name = "FormTSWizard"
        Me.Text = "Time Series"
        CType(Me.FrequencyInfo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgBackPaddingQuestion, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HeaderInfo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InfosCentsAdj, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FlpStepOne.ResumeLayout(False)
        Me.GroupBoxStepOne.ResumeLayout(False)
        Me.GroupBoxStepOne.PerformLayout()
        CType(Me.gifWait, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FlpStepTwo.ResumeLayout(False)
        Me.GroupBoxStepTwo.ResumeLayout(False)
        Me.GroupBoxStepTwo.PerformLayout()
        Me.pnlPeriod.ResumeLayout(False)
        Me.pnlPeriod.PerformLayout()
        Me.pnlIntervalIntraday.ResumeLayout(False)
        Me.pnlIntervalIntraday.PerformLayout()
        Me.pnlDataFields.ResumeLayout(False)
        Me.pnlDataFields.PerformLayout()
        Me.pnlDataType.ResumeLayout(False)
        Me.pnlDataType.PerformLayout()
        Me.pnlFrequency.ResumeLayout(False)
        Me.pnlFrequency.PerformLayout()
        Me.pnlFormat.ResumeLayout(False)
        Me.pnlFormat.PerformLayout()
        CType(Me.Preview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FlpStepThree.ResumeLayout(False)
        Me.GroupBoxStepThree.ResumeLayout(False)
        Me.GroupBoxStepThree.PerformLayout()
        CType(Me.InfoCurrency, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
