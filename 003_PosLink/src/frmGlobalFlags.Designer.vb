Partial Class frmGlobalFlags
    Inherits PosLink.frmProgramBase

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tabWebOrders = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label282 = New System.Windows.Forms.Label()
        Me.comAtTableKP = New CustomControl.ComboBoxEx()
        Me.Label280 = New System.Windows.Forms.Label()
        Me.comCollectionsKP = New CustomControl.ComboBoxEx()
        Me.Label281 = New System.Windows.Forms.Label()
        Me.comDeliveriesKP = New CustomControl.ComboBoxEx()
        Me.Label271 = New System.Windows.Forms.Label()
        Me.comAtTableReceipt = New CustomControl.ComboBoxEx()
        Me.Label269 = New System.Windows.Forms.Label()
        Me.comCollectionsReceipt = New CustomControl.ComboBoxEx()
        Me.Label268 = New System.Windows.Forms.Label()
        Me.comDeliveriesReceipt = New CustomControl.ComboBoxEx()
        Me.Label298 = New System.Windows.Forms.Label()
        Me.txtWebOrderReceiptCopies = New CustomControl.InputBox()
        Me.Label285 = New System.Windows.Forms.Label()
        Me.comWebOrdersPollTerminal = New CustomControl.ComboBoxEx()
        Me.WebOrderFlags1 = New CustomControl.FlagsControl()
        Me.Label244 = New System.Windows.Forms.Label()
        Me.comWebOrdersPollType = New CustomControl.ComboBoxEx()
        Me.Label243 = New System.Windows.Forms.Label()
        Me.txtMinCookingTimeMins = New CustomControl.InputBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtPlayLinkUnitDescription = New CustomControl.InputBox()
        Me.Label198 = New System.Windows.Forms.Label()
        Me.comPlayLinkDefaultArea = New CustomControl.ComboBoxEx()
        Me.chkBandInuse10 = New System.Windows.Forms.CheckBox()
        Me.chkBandInuse9 = New System.Windows.Forms.CheckBox()
        Me.chkBandInuse8 = New System.Windows.Forms.CheckBox()
        Me.chkBandInuse7 = New System.Windows.Forms.CheckBox()
        Me.chkBandInuse6 = New System.Windows.Forms.CheckBox()
        Me.chkBandInuse5 = New System.Windows.Forms.CheckBox()
        Me.chkBandInuse4 = New System.Windows.Forms.CheckBox()
        Me.chkBandInuse3 = New System.Windows.Forms.CheckBox()
        Me.chkBandInuse2 = New System.Windows.Forms.CheckBox()
        Me.chkBandInuse1 = New System.Windows.Forms.CheckBox()
        Me.Label197 = New System.Windows.Forms.Label()
        Me.txtPlayMaxCapacity = New CustomControl.InputBox()
        Me.Label196 = New System.Windows.Forms.Label()
        Me.BandColour10 = New CustomControl.ColorPicker()
        Me.Label195 = New System.Windows.Forms.Label()
        Me.BandColour9 = New CustomControl.ColorPicker()
        Me.Label194 = New System.Windows.Forms.Label()
        Me.BandColour8 = New CustomControl.ColorPicker()
        Me.Label193 = New System.Windows.Forms.Label()
        Me.BandColour7 = New CustomControl.ColorPicker()
        Me.Label192 = New System.Windows.Forms.Label()
        Me.BandColour6 = New CustomControl.ColorPicker()
        Me.Label191 = New System.Windows.Forms.Label()
        Me.BandColour5 = New CustomControl.ColorPicker()
        Me.Label190 = New System.Windows.Forms.Label()
        Me.BandColour4 = New CustomControl.ColorPicker()
        Me.Label189 = New System.Windows.Forms.Label()
        Me.BandColour3 = New CustomControl.ColorPicker()
        Me.Label188 = New System.Windows.Forms.Label()
        Me.BandColour2 = New CustomControl.ColorPicker()
        Me.Label187 = New System.Windows.Forms.Label()
        Me.BandColour1 = New CustomControl.ColorPicker()
        Me.Label186 = New System.Windows.Forms.Label()
        Me.txtPlayLinkSlotDuration = New CustomControl.InputBox()
        Me.Label184 = New System.Windows.Forms.Label()
        Me.txtPlayLinkEndMin = New CustomControl.InputBox()
        Me.Label185 = New System.Windows.Forms.Label()
        Me.txtPlayLinkEndHour = New CustomControl.InputBox()
        Me.Label182 = New System.Windows.Forms.Label()
        Me.txtPlayLinkStartMin = New CustomControl.InputBox()
        Me.Label183 = New System.Windows.Forms.Label()
        Me.txtPlayLinkStartHour = New CustomControl.InputBox()
        Me.tabDefaultColours = New System.Windows.Forms.TabPage()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.btnSentToKPColour = New CustomControl.ColorPicker()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.btnJournalSelectColour = New CustomControl.ColorPicker()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.btnJournalTextColour = New CustomControl.ColorPicker()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.btnJournalBackColour = New CustomControl.ColorPicker()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.comKioskOrderFontColour = New CustomControl.ColorPicker()
        Me.comKioskOrderFontSize = New CustomControl.ComboBoxEx()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.comStatusBarTheme = New CustomControl.ComboBoxEx()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.comKeyGap = New CustomControl.ComboBoxEx()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label229 = New System.Windows.Forms.Label()
        Me.btnTableInuseItemsAdded = New CustomControl.ColorPicker()
        Me.comKioskJournalFontSize = New CustomControl.ComboBoxEx()
        Me.Label224 = New System.Windows.Forms.Label()
        Me.Label126 = New System.Windows.Forms.Label()
        Me.btnTextColour = New CustomControl.ColorPicker()
        Me.Label114 = New System.Windows.Forms.Label()
        Me.btnScreenColor = New CustomControl.ColorPicker()
        Me.comReportFontName = New CustomControl.FontCombo.FontComboBox()
        Me.Label109 = New System.Windows.Forms.Label()
        Me.Label107 = New System.Windows.Forms.Label()
        Me.btnTableHold = New CustomControl.ColorPicker()
        Me.comSubTotalFontSize = New CustomControl.ComboBoxEx()
        Me.Label105 = New System.Windows.Forms.Label()
        Me.Label103 = New System.Windows.Forms.Label()
        Me.txtJournalItemGap = New CustomControl.InputBox()
        Me.Label81 = New System.Windows.Forms.Label()
        Me.txtBillInactivity = New CustomControl.InputBox()
        Me.Label80 = New System.Windows.Forms.Label()
        Me.txtMainInactivity = New CustomControl.InputBox()
        Me.Label79 = New System.Windows.Forms.Label()
        Me.btnTableFlash = New CustomControl.ColorPicker()
        Me.Label78 = New System.Windows.Forms.Label()
        Me.btnTableInUse = New CustomControl.ColorPicker()
        Me.Label77 = New System.Windows.Forms.Label()
        Me.btnTableBillPrinted = New CustomControl.ColorPicker()
        Me.Label76 = New System.Windows.Forms.Label()
        Me.btnTableStored = New CustomControl.ColorPicker()
        Me.Label75 = New System.Windows.Forms.Label()
        Me.btnTableNotOpen = New CustomControl.ColorPicker()
        Me.comKeyTextFontStyle = New CustomControl.ComboBoxEx()
        Me.Label57 = New System.Windows.Forms.Label()
        Me.comKeyTextFontSize = New CustomControl.ComboBoxEx()
        Me.Label58 = New System.Windows.Forms.Label()
        Me.comKeyTextFontName = New CustomControl.FontCombo.FontComboBox()
        Me.Label59 = New System.Windows.Forms.Label()
        Me.comHeaderFontStyle = New CustomControl.ComboBoxEx()
        Me.Label68 = New System.Windows.Forms.Label()
        Me.comheaderFontSize = New CustomControl.ComboBoxEx()
        Me.Label69 = New System.Windows.Forms.Label()
        Me.comHeaderFontName = New CustomControl.FontCombo.FontComboBox()
        Me.Label70 = New System.Windows.Forms.Label()
        Me.Label66 = New System.Windows.Forms.Label()
        Me.btnHeaderColour1 = New CustomControl.ColorPicker()
        Me.Label67 = New System.Windows.Forms.Label()
        Me.btnHeaderTextColour = New CustomControl.ColorPicker()
        Me.comjournalFontStyle = New CustomControl.ComboBoxEx()
        Me.Label63 = New System.Windows.Forms.Label()
        Me.comJournalFontSize = New CustomControl.ComboBoxEx()
        Me.Label64 = New System.Windows.Forms.Label()
        Me.comJournalFontName = New CustomControl.FontCombo.FontComboBox()
        Me.Label65 = New System.Windows.Forms.Label()
        Me.comFontStyle = New CustomControl.ComboBoxEx()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.comFontSize = New CustomControl.ComboBoxEx()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.comFontName = New CustomControl.FontCombo.FontComboBox()
        Me.Label61 = New System.Windows.Forms.Label()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.btnMsgColour2 = New CustomControl.ColorPicker()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.btnMsgColour1 = New CustomControl.ColorPicker()
        Me.comTheme = New CustomControl.ComboBoxEx()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.btnButtonTextColour = New CustomControl.ColorPicker()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.btnButtonColour = New CustomControl.ColorPicker()
        Me.tabFlags3 = New System.Windows.Forms.TabPage()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.txtFeedBackQRCode = New CustomControl.InputBox()
        Me.comShowTableInfo = New CustomControl.ComboBoxEx()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.comEmailReceiptType = New CustomControl.ComboBoxEx()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.comWIFIManagement = New CustomControl.ComboBoxEx()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.comUnknownprinterGroup = New CustomControl.ComboBoxEx()
        Me.Label242 = New System.Windows.Forms.Label()
        Me.comFeedBackSystem = New CustomControl.ComboBoxEx()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label278 = New System.Windows.Forms.Label()
        Me.txtYourServerTextLine2 = New CustomControl.InputBox()
        Me.Label267 = New System.Windows.Forms.Label()
        Me.txtYourServerTextLine1 = New CustomControl.InputBox()
        Me.Label222 = New System.Windows.Forms.Label()
        Me.txtStorePostCode = New CustomControl.InputBox()
        Me.Label100 = New System.Windows.Forms.Label()
        Me.txtCustomTotalizer5 = New CustomControl.InputBox()
        Me.Label99 = New System.Windows.Forms.Label()
        Me.txtCustomTotalizer4 = New CustomControl.InputBox()
        Me.Label98 = New System.Windows.Forms.Label()
        Me.txtCustomTotalizer3 = New CustomControl.InputBox()
        Me.Label96 = New System.Windows.Forms.Label()
        Me.txtCustomTotalizer2 = New CustomControl.InputBox()
        Me.Label97 = New System.Windows.Forms.Label()
        Me.txtCustomTotalizer1 = New CustomControl.InputBox()
        Me.Label116 = New System.Windows.Forms.Label()
        Me.txtGiftCardDescription = New CustomControl.InputBox()
        Me.chkSavingTextBold = New System.Windows.Forms.CheckBox()
        Me.chkSavingTextDBLWidth = New System.Windows.Forms.CheckBox()
        Me.chkSavingTextDBLHeight = New System.Windows.Forms.CheckBox()
        Me.Label115 = New System.Windows.Forms.Label()
        Me.txtAdjustmentSavingText = New CustomControl.InputBox()
        Me.tabFlags2 = New System.Windows.Forms.TabPage()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtMaxBillNo = New CustomControl.InputBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtDialogTimeout = New CustomControl.InputBox()
        Me.comEmbeddedBarCodeType = New CustomControl.ComboBoxEx()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.comZeroPricePriceLevel = New CustomControl.ComboBoxEx()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.comJournalDisplay = New CustomControl.ComboBoxEx()
        Me.Label231 = New System.Windows.Forms.Label()
        Me.comKioskStartKeyboard = New CustomControl.ComboBoxEx()
        Me.Label245 = New System.Windows.Forms.Label()
        Me.comKioskAdminKeyboard = New CustomControl.ComboBoxEx()
        Me.Label223 = New System.Windows.Forms.Label()
        Me.comCashBackMediaNo = New CustomControl.ComboBoxEx()
        Me.Label207 = New System.Windows.Forms.Label()
        Me.comReceiptTaxFormat = New CustomControl.ComboBoxEx()
        Me.Label201 = New System.Windows.Forms.Label()
        Me.Label165 = New System.Windows.Forms.Label()
        Me.txtDelayEODHoursTolarance = New CustomControl.InputBox()
        Me.Label164 = New System.Windows.Forms.Label()
        Me.txtSecondsAllowedForEC = New CustomControl.InputBox()
        Me.Label157 = New System.Windows.Forms.Label()
        Me.txtBarcodePricePos = New CustomControl.InputBox()
        Me.Label148 = New System.Windows.Forms.Label()
        Me.txtBusDateStartMin = New CustomControl.InputBox()
        Me.Label147 = New System.Windows.Forms.Label()
        Me.txtBusDateStartHour = New CustomControl.InputBox()
        Me.comDefaultTaxRate = New CustomControl.ComboBoxEx()
        Me.Label140 = New System.Windows.Forms.Label()
        Me.Label133 = New System.Windows.Forms.Label()
        Me.txtCustomMasterError2 = New CustomControl.InputBox()
        Me.Label125 = New System.Windows.Forms.Label()
        Me.txtCustomMasterError1 = New CustomControl.InputBox()
        Me.comBatchReportToRunOnEOD = New CustomControl.ComboBoxEx()
        Me.Label127 = New System.Windows.Forms.Label()
        Me.Label124 = New System.Windows.Forms.Label()
        Me.txtMaxTabNo = New CustomControl.InputBox()
        Me.Label123 = New System.Windows.Forms.Label()
        Me.txtMaxTableNo = New CustomControl.InputBox()
        Me.comWeight = New CustomControl.ComboBoxEx()
        Me.Label122 = New System.Windows.Forms.Label()
        Me.comReportTimeZone = New CustomControl.ComboBoxEx()
        Me.Label119 = New System.Windows.Forms.Label()
        Me.Label106 = New System.Windows.Forms.Label()
        Me.txtMaxCovers = New CustomControl.InputBox()
        Me.Label95 = New System.Windows.Forms.Label()
        Me.txtTrackNumberDescription = New CustomControl.InputBox()
        Me.comDefaultCardType = New CustomControl.ComboBoxEx()
        Me.Label94 = New System.Windows.Forms.Label()
        Me.Label90 = New System.Windows.Forms.Label()
        Me.comTaxCalcSystem = New CustomControl.ComboBoxEx()
        Me.comReceiptPrintFormat = New CustomControl.ComboBoxEx()
        Me.Label88 = New System.Windows.Forms.Label()
        Me.Label87 = New System.Windows.Forms.Label()
        Me.txtStockQtyFlashMin = New CustomControl.InputBox()
        Me.Label82 = New System.Windows.Forms.Label()
        Me.txtMaxMultiply = New CustomControl.InputBox()
        Me.Label299 = New System.Windows.Forms.Label()
        Me.comMealDealModifier = New CustomControl.ComboBoxEx()
        Me.tabFlags1 = New System.Windows.Forms.TabPage()
        Me.TreeGlobalFlags = New CustomControl.TriStateTreeViewEx()
        Me.tabStockNet = New System.Windows.Forms.TabPage()
        Me.btnAuthTill = New CustomControl.fsButton()
        Me.Label240 = New System.Windows.Forms.Label()
        Me.txtWebOrdersTimeout = New CustomControl.InputBox()
        Me.Label241 = New System.Windows.Forms.Label()
        Me.txtWebOrdersURL = New CustomControl.InputBox()
        Me.btnPopulateURLS = New CustomControl.fsButton()
        Me.Label179 = New System.Windows.Forms.Label()
        Me.txtFileImportServiceTimeout = New CustomControl.InputBox()
        Me.Label178 = New System.Windows.Forms.Label()
        Me.txtEposDataImportTimeout = New CustomControl.InputBox()
        Me.Label177 = New System.Windows.Forms.Label()
        Me.txtLoyaltyWebTimeout = New CustomControl.InputBox()
        Me.Label163 = New System.Windows.Forms.Label()
        Me.txtTALocationCode = New CustomControl.InputBox()
        Me.btnCheckWebServices = New CustomControl.fsButton()
        Me.Label128 = New System.Windows.Forms.Label()
        Me.txtStockLinkDataBaseOwner = New CustomControl.InputBox()
        Me.txtWebServicePassword = New CustomControl.InputBox()
        Me.Label120 = New System.Windows.Forms.Label()
        Me.txtWebServiceUserName = New CustomControl.InputBox()
        Me.Label121 = New System.Windows.Forms.Label()
        Me.Label118 = New System.Windows.Forms.Label()
        Me.txtStockLinkDataBasePass = New CustomControl.InputBox()
        Me.Label117 = New System.Windows.Forms.Label()
        Me.txtStockLinkDataBaseUser = New CustomControl.InputBox()
        Me.Label110 = New System.Windows.Forms.Label()
        Me.txtStockLinkLocationCode = New CustomControl.InputBox()
        Me.Label93 = New System.Windows.Forms.Label()
        Me.txtFileImportURL = New CustomControl.InputBox()
        Me.Label92 = New System.Windows.Forms.Label()
        Me.txtStockLinkDatabaseLocation = New CustomControl.InputBox()
        Me.Label91 = New System.Windows.Forms.Label()
        Me.txtLoyMaxOffLineRedeem = New CustomControl.InputBox()
        Me.Label86 = New System.Windows.Forms.Label()
        Me.txtSalesPostingURL = New CustomControl.InputBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtLocationCode = New CustomControl.InputBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtWebService = New CustomControl.InputBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtCompanyCode = New CustomControl.InputBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.tabFlags4 = New System.Windows.Forms.TabPage()
        Me.comNonRoomSalesSiteId = New CustomControl.ComboBoxEx()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.comAllergenAndDietarySuitabilityMethod = New CustomControl.ComboBoxEx()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.txtDontUseDepositsAfterDays = New CustomControl.InputBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.txtPullProgramDays = New CustomControl.InputBox()
        Me.tabWebOrders.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.tabDefaultColours.SuspendLayout()
        Me.tabFlags3.SuspendLayout()
        Me.tabFlags2.SuspendLayout()
        Me.tabFlags1.SuspendLayout()
        Me.tabStockNet.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.tabFlags4.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabWebOrders
        '
        Me.tabWebOrders.Controls.Add(Me.GroupBox1)
        Me.tabWebOrders.Controls.Add(Me.Label298)
        Me.tabWebOrders.Controls.Add(Me.txtWebOrderReceiptCopies)
        Me.tabWebOrders.Controls.Add(Me.Label285)
        Me.tabWebOrders.Controls.Add(Me.comWebOrdersPollTerminal)
        Me.tabWebOrders.Controls.Add(Me.WebOrderFlags1)
        Me.tabWebOrders.Controls.Add(Me.Label244)
        Me.tabWebOrders.Controls.Add(Me.comWebOrdersPollType)
        Me.tabWebOrders.Controls.Add(Me.Label243)
        Me.tabWebOrders.Controls.Add(Me.txtMinCookingTimeMins)
        Me.tabWebOrders.Location = New System.Drawing.Point(4, 24)
        Me.tabWebOrders.Name = "tabWebOrders"
        Me.tabWebOrders.Size = New System.Drawing.Size(834, 509)
        Me.tabWebOrders.TabIndex = 24
        Me.tabWebOrders.Text = "Web Orders"
        Me.tabWebOrders.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label282)
        Me.GroupBox1.Controls.Add(Me.comAtTableKP)
        Me.GroupBox1.Controls.Add(Me.Label280)
        Me.GroupBox1.Controls.Add(Me.comCollectionsKP)
        Me.GroupBox1.Controls.Add(Me.Label281)
        Me.GroupBox1.Controls.Add(Me.comDeliveriesKP)
        Me.GroupBox1.Controls.Add(Me.Label271)
        Me.GroupBox1.Controls.Add(Me.comAtTableReceipt)
        Me.GroupBox1.Controls.Add(Me.Label269)
        Me.GroupBox1.Controls.Add(Me.comCollectionsReceipt)
        Me.GroupBox1.Controls.Add(Me.Label268)
        Me.GroupBox1.Controls.Add(Me.comDeliveriesReceipt)
        Me.GroupBox1.Location = New System.Drawing.Point(26, 114)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(694, 133)
        Me.GroupBox1.TabIndex = 118
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "When Orders Arrive At Store Send To These Printers"
        '
        'Label282
        '
        Me.Label282.Location = New System.Drawing.Point(358, 91)
        Me.Label282.Name = "Label282"
        Me.Label282.Size = New System.Drawing.Size(109, 20)
        Me.Label282.TabIndex = 125
        Me.Label282.Text = "At Table KP:"
        Me.Label282.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comAtTableKP
        '
        Me.comAtTableKP.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comAtTableKP.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comAtTableKP.FormattingEnabled = True
        Me.comAtTableKP.Location = New System.Drawing.Point(483, 89)
        Me.comAtTableKP.Name = "comAtTableKP"
        Me.comAtTableKP.Size = New System.Drawing.Size(193, 22)
        Me.comAtTableKP.TabIndex = 124
        '
        'Label280
        '
        Me.Label280.Location = New System.Drawing.Point(358, 63)
        Me.Label280.Name = "Label280"
        Me.Label280.Size = New System.Drawing.Size(109, 20)
        Me.Label280.TabIndex = 123
        Me.Label280.Text = "Collections KP:"
        Me.Label280.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCollectionsKP
        '
        Me.comCollectionsKP.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCollectionsKP.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCollectionsKP.FormattingEnabled = True
        Me.comCollectionsKP.Location = New System.Drawing.Point(483, 61)
        Me.comCollectionsKP.Name = "comCollectionsKP"
        Me.comCollectionsKP.Size = New System.Drawing.Size(193, 22)
        Me.comCollectionsKP.TabIndex = 122
        '
        'Label281
        '
        Me.Label281.Location = New System.Drawing.Point(358, 35)
        Me.Label281.Name = "Label281"
        Me.Label281.Size = New System.Drawing.Size(109, 20)
        Me.Label281.TabIndex = 121
        Me.Label281.Text = "Deliveries KP:"
        Me.Label281.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comDeliveriesKP
        '
        Me.comDeliveriesKP.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comDeliveriesKP.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comDeliveriesKP.FormattingEnabled = True
        Me.comDeliveriesKP.Location = New System.Drawing.Point(483, 33)
        Me.comDeliveriesKP.Name = "comDeliveriesKP"
        Me.comDeliveriesKP.Size = New System.Drawing.Size(193, 22)
        Me.comDeliveriesKP.TabIndex = 120
        '
        'Label271
        '
        Me.Label271.Location = New System.Drawing.Point(16, 91)
        Me.Label271.Name = "Label271"
        Me.Label271.Size = New System.Drawing.Size(130, 20)
        Me.Label271.TabIndex = 119
        Me.Label271.Text = "At Table Receipt:"
        Me.Label271.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comAtTableReceipt
        '
        Me.comAtTableReceipt.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comAtTableReceipt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comAtTableReceipt.FormattingEnabled = True
        Me.comAtTableReceipt.Location = New System.Drawing.Point(152, 89)
        Me.comAtTableReceipt.Name = "comAtTableReceipt"
        Me.comAtTableReceipt.Size = New System.Drawing.Size(193, 22)
        Me.comAtTableReceipt.TabIndex = 118
        '
        'Label269
        '
        Me.Label269.Location = New System.Drawing.Point(16, 63)
        Me.Label269.Name = "Label269"
        Me.Label269.Size = New System.Drawing.Size(130, 20)
        Me.Label269.TabIndex = 117
        Me.Label269.Text = "Collections Receipt:"
        Me.Label269.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCollectionsReceipt
        '
        Me.comCollectionsReceipt.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCollectionsReceipt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCollectionsReceipt.FormattingEnabled = True
        Me.comCollectionsReceipt.Location = New System.Drawing.Point(152, 61)
        Me.comCollectionsReceipt.Name = "comCollectionsReceipt"
        Me.comCollectionsReceipt.Size = New System.Drawing.Size(193, 22)
        Me.comCollectionsReceipt.TabIndex = 116
        '
        'Label268
        '
        Me.Label268.Location = New System.Drawing.Point(16, 35)
        Me.Label268.Name = "Label268"
        Me.Label268.Size = New System.Drawing.Size(130, 20)
        Me.Label268.TabIndex = 115
        Me.Label268.Text = "Deliveries Receipt:"
        Me.Label268.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comDeliveriesReceipt
        '
        Me.comDeliveriesReceipt.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comDeliveriesReceipt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comDeliveriesReceipt.FormattingEnabled = True
        Me.comDeliveriesReceipt.Location = New System.Drawing.Point(152, 33)
        Me.comDeliveriesReceipt.Name = "comDeliveriesReceipt"
        Me.comDeliveriesReceipt.Size = New System.Drawing.Size(193, 22)
        Me.comDeliveriesReceipt.TabIndex = 114
        '
        'Label298
        '
        Me.Label298.Location = New System.Drawing.Point(430, 75)
        Me.Label298.Name = "Label298"
        Me.Label298.Size = New System.Drawing.Size(122, 22)
        Me.Label298.TabIndex = 117
        Me.Label298.Text = "Receipt Copies:"
        Me.Label298.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtWebOrderReceiptCopies
        '
        Me.txtWebOrderReceiptCopies.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtWebOrderReceiptCopies.ClearIsBackSpace = False
        Me.txtWebOrderReceiptCopies.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtWebOrderReceiptCopies.Location = New System.Drawing.Point(558, 75)
        Me.txtWebOrderReceiptCopies.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtWebOrderReceiptCopies.MaxLength = 6
        Me.txtWebOrderReceiptCopies.Name = "txtWebOrderReceiptCopies"
        Me.txtWebOrderReceiptCopies.PopUpTitle = ""
        Me.txtWebOrderReceiptCopies.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtWebOrderReceiptCopies.Size = New System.Drawing.Size(87, 22)
        Me.txtWebOrderReceiptCopies.TabIndex = 116
        '
        'Label285
        '
        Me.Label285.Location = New System.Drawing.Point(23, 76)
        Me.Label285.Name = "Label285"
        Me.Label285.Size = New System.Drawing.Size(153, 20)
        Me.Label285.TabIndex = 115
        Me.Label285.Text = "Poll Terminal:"
        Me.Label285.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comWebOrdersPollTerminal
        '
        Me.comWebOrdersPollTerminal.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comWebOrdersPollTerminal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comWebOrdersPollTerminal.FormattingEnabled = True
        Me.comWebOrdersPollTerminal.Location = New System.Drawing.Point(182, 76)
        Me.comWebOrdersPollTerminal.Name = "comWebOrdersPollTerminal"
        Me.comWebOrdersPollTerminal.Size = New System.Drawing.Size(193, 22)
        Me.comWebOrdersPollTerminal.TabIndex = 114
        '
        'WebOrderFlags1
        '
        Me.WebOrderFlags1.Flag = CType(0, Long)
        Me.WebOrderFlags1.Location = New System.Drawing.Point(26, 253)
        Me.WebOrderFlags1.Name = "WebOrderFlags1"
        Me.WebOrderFlags1.SingleColMode = False
        Me.WebOrderFlags1.Size = New System.Drawing.Size(694, 210)
        Me.WebOrderFlags1.TabIndex = 97
        '
        'Label244
        '
        Me.Label244.Location = New System.Drawing.Point(23, 47)
        Me.Label244.Name = "Label244"
        Me.Label244.Size = New System.Drawing.Size(153, 20)
        Me.Label244.TabIndex = 96
        Me.Label244.Text = "Poll Orders:"
        Me.Label244.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comWebOrdersPollType
        '
        Me.comWebOrdersPollType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comWebOrdersPollType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comWebOrdersPollType.FormattingEnabled = True
        Me.comWebOrdersPollType.Location = New System.Drawing.Point(182, 45)
        Me.comWebOrdersPollType.Name = "comWebOrdersPollType"
        Me.comWebOrdersPollType.Size = New System.Drawing.Size(193, 22)
        Me.comWebOrdersPollType.TabIndex = 95
        '
        'Label243
        '
        Me.Label243.Location = New System.Drawing.Point(23, 17)
        Me.Label243.Name = "Label243"
        Me.Label243.Size = New System.Drawing.Size(153, 22)
        Me.Label243.TabIndex = 94
        Me.Label243.Text = "Min Cooking Time Mins:"
        Me.Label243.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMinCookingTimeMins
        '
        Me.txtMinCookingTimeMins.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMinCookingTimeMins.ClearIsBackSpace = False
        Me.txtMinCookingTimeMins.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtMinCookingTimeMins.Location = New System.Drawing.Point(182, 17)
        Me.txtMinCookingTimeMins.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtMinCookingTimeMins.MaxLength = 6
        Me.txtMinCookingTimeMins.Name = "txtMinCookingTimeMins"
        Me.txtMinCookingTimeMins.PopUpTitle = ""
        Me.txtMinCookingTimeMins.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtMinCookingTimeMins.Size = New System.Drawing.Size(87, 22)
        Me.txtMinCookingTimeMins.TabIndex = 93
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Label14)
        Me.TabPage2.Controls.Add(Me.txtPlayLinkUnitDescription)
        Me.TabPage2.Controls.Add(Me.Label198)
        Me.TabPage2.Controls.Add(Me.comPlayLinkDefaultArea)
        Me.TabPage2.Controls.Add(Me.chkBandInuse10)
        Me.TabPage2.Controls.Add(Me.chkBandInuse9)
        Me.TabPage2.Controls.Add(Me.chkBandInuse8)
        Me.TabPage2.Controls.Add(Me.chkBandInuse7)
        Me.TabPage2.Controls.Add(Me.chkBandInuse6)
        Me.TabPage2.Controls.Add(Me.chkBandInuse5)
        Me.TabPage2.Controls.Add(Me.chkBandInuse4)
        Me.TabPage2.Controls.Add(Me.chkBandInuse3)
        Me.TabPage2.Controls.Add(Me.chkBandInuse2)
        Me.TabPage2.Controls.Add(Me.chkBandInuse1)
        Me.TabPage2.Controls.Add(Me.Label197)
        Me.TabPage2.Controls.Add(Me.txtPlayMaxCapacity)
        Me.TabPage2.Controls.Add(Me.Label196)
        Me.TabPage2.Controls.Add(Me.BandColour10)
        Me.TabPage2.Controls.Add(Me.Label195)
        Me.TabPage2.Controls.Add(Me.BandColour9)
        Me.TabPage2.Controls.Add(Me.Label194)
        Me.TabPage2.Controls.Add(Me.BandColour8)
        Me.TabPage2.Controls.Add(Me.Label193)
        Me.TabPage2.Controls.Add(Me.BandColour7)
        Me.TabPage2.Controls.Add(Me.Label192)
        Me.TabPage2.Controls.Add(Me.BandColour6)
        Me.TabPage2.Controls.Add(Me.Label191)
        Me.TabPage2.Controls.Add(Me.BandColour5)
        Me.TabPage2.Controls.Add(Me.Label190)
        Me.TabPage2.Controls.Add(Me.BandColour4)
        Me.TabPage2.Controls.Add(Me.Label189)
        Me.TabPage2.Controls.Add(Me.BandColour3)
        Me.TabPage2.Controls.Add(Me.Label188)
        Me.TabPage2.Controls.Add(Me.BandColour2)
        Me.TabPage2.Controls.Add(Me.Label187)
        Me.TabPage2.Controls.Add(Me.BandColour1)
        Me.TabPage2.Controls.Add(Me.Label186)
        Me.TabPage2.Controls.Add(Me.txtPlayLinkSlotDuration)
        Me.TabPage2.Controls.Add(Me.Label184)
        Me.TabPage2.Controls.Add(Me.txtPlayLinkEndMin)
        Me.TabPage2.Controls.Add(Me.Label185)
        Me.TabPage2.Controls.Add(Me.txtPlayLinkEndHour)
        Me.TabPage2.Controls.Add(Me.Label182)
        Me.TabPage2.Controls.Add(Me.txtPlayLinkStartMin)
        Me.TabPage2.Controls.Add(Me.Label183)
        Me.TabPage2.Controls.Add(Me.txtPlayLinkStartHour)
        Me.TabPage2.Location = New System.Drawing.Point(4, 24)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(834, 509)
        Me.TabPage2.TabIndex = 21
        Me.TabPage2.Text = "PlayLink"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(9, 211)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(175, 22)
        Me.Label14.TabIndex = 135
        Me.Label14.Text = "Unit Description:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPlayLinkUnitDescription
        '
        Me.txtPlayLinkUnitDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtPlayLinkUnitDescription.ClearIsBackSpace = False
        Me.txtPlayLinkUnitDescription.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtPlayLinkUnitDescription.Location = New System.Drawing.Point(190, 211)
        Me.txtPlayLinkUnitDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtPlayLinkUnitDescription.Name = "txtPlayLinkUnitDescription"
        Me.txtPlayLinkUnitDescription.PopUpTitle = ""
        Me.txtPlayLinkUnitDescription.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtPlayLinkUnitDescription.Size = New System.Drawing.Size(204, 22)
        Me.txtPlayLinkUnitDescription.TabIndex = 134
        '
        'Label198
        '
        Me.Label198.Location = New System.Drawing.Point(43, 185)
        Me.Label198.Name = "Label198"
        Me.Label198.Size = New System.Drawing.Size(141, 20)
        Me.Label198.TabIndex = 133
        Me.Label198.Text = "Default Area:"
        Me.Label198.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comPlayLinkDefaultArea
        '
        Me.comPlayLinkDefaultArea.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comPlayLinkDefaultArea.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comPlayLinkDefaultArea.FormattingEnabled = True
        Me.comPlayLinkDefaultArea.Location = New System.Drawing.Point(190, 183)
        Me.comPlayLinkDefaultArea.Name = "comPlayLinkDefaultArea"
        Me.comPlayLinkDefaultArea.Size = New System.Drawing.Size(193, 22)
        Me.comPlayLinkDefaultArea.TabIndex = 132
        '
        'chkBandInuse10
        '
        Me.chkBandInuse10.AutoSize = True
        Me.chkBandInuse10.Location = New System.Drawing.Point(578, 304)
        Me.chkBandInuse10.Name = "chkBandInuse10"
        Me.chkBandInuse10.Size = New System.Drawing.Size(61, 19)
        Me.chkBandInuse10.TabIndex = 131
        Me.chkBandInuse10.Text = "In Use"
        Me.chkBandInuse10.UseVisualStyleBackColor = True
        '
        'chkBandInuse9
        '
        Me.chkBandInuse9.AutoSize = True
        Me.chkBandInuse9.Location = New System.Drawing.Point(578, 272)
        Me.chkBandInuse9.Name = "chkBandInuse9"
        Me.chkBandInuse9.Size = New System.Drawing.Size(61, 19)
        Me.chkBandInuse9.TabIndex = 130
        Me.chkBandInuse9.Text = "In Use"
        Me.chkBandInuse9.UseVisualStyleBackColor = True
        '
        'chkBandInuse8
        '
        Me.chkBandInuse8.AutoSize = True
        Me.chkBandInuse8.Location = New System.Drawing.Point(578, 240)
        Me.chkBandInuse8.Name = "chkBandInuse8"
        Me.chkBandInuse8.Size = New System.Drawing.Size(61, 19)
        Me.chkBandInuse8.TabIndex = 129
        Me.chkBandInuse8.Text = "In Use"
        Me.chkBandInuse8.UseVisualStyleBackColor = True
        '
        'chkBandInuse7
        '
        Me.chkBandInuse7.AutoSize = True
        Me.chkBandInuse7.Location = New System.Drawing.Point(578, 208)
        Me.chkBandInuse7.Name = "chkBandInuse7"
        Me.chkBandInuse7.Size = New System.Drawing.Size(61, 19)
        Me.chkBandInuse7.TabIndex = 128
        Me.chkBandInuse7.Text = "In Use"
        Me.chkBandInuse7.UseVisualStyleBackColor = True
        '
        'chkBandInuse6
        '
        Me.chkBandInuse6.AutoSize = True
        Me.chkBandInuse6.Location = New System.Drawing.Point(578, 176)
        Me.chkBandInuse6.Name = "chkBandInuse6"
        Me.chkBandInuse6.Size = New System.Drawing.Size(61, 19)
        Me.chkBandInuse6.TabIndex = 127
        Me.chkBandInuse6.Text = "In Use"
        Me.chkBandInuse6.UseVisualStyleBackColor = True
        '
        'chkBandInuse5
        '
        Me.chkBandInuse5.AutoSize = True
        Me.chkBandInuse5.Location = New System.Drawing.Point(578, 144)
        Me.chkBandInuse5.Name = "chkBandInuse5"
        Me.chkBandInuse5.Size = New System.Drawing.Size(61, 19)
        Me.chkBandInuse5.TabIndex = 126
        Me.chkBandInuse5.Text = "In Use"
        Me.chkBandInuse5.UseVisualStyleBackColor = True
        '
        'chkBandInuse4
        '
        Me.chkBandInuse4.AutoSize = True
        Me.chkBandInuse4.Location = New System.Drawing.Point(578, 112)
        Me.chkBandInuse4.Name = "chkBandInuse4"
        Me.chkBandInuse4.Size = New System.Drawing.Size(61, 19)
        Me.chkBandInuse4.TabIndex = 125
        Me.chkBandInuse4.Text = "In Use"
        Me.chkBandInuse4.UseVisualStyleBackColor = True
        '
        'chkBandInuse3
        '
        Me.chkBandInuse3.AutoSize = True
        Me.chkBandInuse3.Location = New System.Drawing.Point(578, 80)
        Me.chkBandInuse3.Name = "chkBandInuse3"
        Me.chkBandInuse3.Size = New System.Drawing.Size(61, 19)
        Me.chkBandInuse3.TabIndex = 124
        Me.chkBandInuse3.Text = "In Use"
        Me.chkBandInuse3.UseVisualStyleBackColor = True
        '
        'chkBandInuse2
        '
        Me.chkBandInuse2.AutoSize = True
        Me.chkBandInuse2.Location = New System.Drawing.Point(578, 48)
        Me.chkBandInuse2.Name = "chkBandInuse2"
        Me.chkBandInuse2.Size = New System.Drawing.Size(61, 19)
        Me.chkBandInuse2.TabIndex = 123
        Me.chkBandInuse2.Text = "In Use"
        Me.chkBandInuse2.UseVisualStyleBackColor = True
        '
        'chkBandInuse1
        '
        Me.chkBandInuse1.AutoSize = True
        Me.chkBandInuse1.Location = New System.Drawing.Point(578, 16)
        Me.chkBandInuse1.Name = "chkBandInuse1"
        Me.chkBandInuse1.Size = New System.Drawing.Size(61, 19)
        Me.chkBandInuse1.TabIndex = 122
        Me.chkBandInuse1.Text = "In Use"
        Me.chkBandInuse1.UseVisualStyleBackColor = True
        '
        'Label197
        '
        Me.Label197.Location = New System.Drawing.Point(9, 151)
        Me.Label197.Name = "Label197"
        Me.Label197.Size = New System.Drawing.Size(175, 22)
        Me.Label197.TabIndex = 121
        Me.Label197.Text = "Max Capacity:"
        Me.Label197.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPlayMaxCapacity
        '
        Me.txtPlayMaxCapacity.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtPlayMaxCapacity.ClearIsBackSpace = False
        Me.txtPlayMaxCapacity.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtPlayMaxCapacity.Location = New System.Drawing.Point(190, 151)
        Me.txtPlayMaxCapacity.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtPlayMaxCapacity.MaxLength = 4
        Me.txtPlayMaxCapacity.Name = "txtPlayMaxCapacity"
        Me.txtPlayMaxCapacity.PopUpTitle = ""
        Me.txtPlayMaxCapacity.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtPlayMaxCapacity.Size = New System.Drawing.Size(119, 22)
        Me.txtPlayMaxCapacity.TabIndex = 120
        '
        'Label196
        '
        Me.Label196.Location = New System.Drawing.Point(400, 304)
        Me.Label196.Name = "Label196"
        Me.Label196.Size = New System.Drawing.Size(110, 26)
        Me.Label196.TabIndex = 119
        Me.Label196.Text = "Band Colour 10:"
        Me.Label196.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BandColour10
        '
        Me.BandColour10.Location = New System.Drawing.Point(516, 304)
        Me.BandColour10.Name = "BandColour10"
        Me.BandColour10.Size = New System.Drawing.Size(40, 26)
        Me.BandColour10.TabIndex = 118
        Me.BandColour10.TextDisplayed = False
        '
        'Label195
        '
        Me.Label195.Location = New System.Drawing.Point(400, 272)
        Me.Label195.Name = "Label195"
        Me.Label195.Size = New System.Drawing.Size(110, 26)
        Me.Label195.TabIndex = 117
        Me.Label195.Text = "Band Colour 9:"
        Me.Label195.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BandColour9
        '
        Me.BandColour9.Location = New System.Drawing.Point(516, 272)
        Me.BandColour9.Name = "BandColour9"
        Me.BandColour9.Size = New System.Drawing.Size(40, 26)
        Me.BandColour9.TabIndex = 116
        Me.BandColour9.TextDisplayed = False
        '
        'Label194
        '
        Me.Label194.Location = New System.Drawing.Point(400, 240)
        Me.Label194.Name = "Label194"
        Me.Label194.Size = New System.Drawing.Size(110, 26)
        Me.Label194.TabIndex = 115
        Me.Label194.Text = "Band Colour 8:"
        Me.Label194.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BandColour8
        '
        Me.BandColour8.Location = New System.Drawing.Point(516, 240)
        Me.BandColour8.Name = "BandColour8"
        Me.BandColour8.Size = New System.Drawing.Size(40, 26)
        Me.BandColour8.TabIndex = 114
        Me.BandColour8.TextDisplayed = False
        '
        'Label193
        '
        Me.Label193.Location = New System.Drawing.Point(400, 208)
        Me.Label193.Name = "Label193"
        Me.Label193.Size = New System.Drawing.Size(110, 26)
        Me.Label193.TabIndex = 113
        Me.Label193.Text = "Band Colour 7:"
        Me.Label193.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BandColour7
        '
        Me.BandColour7.Location = New System.Drawing.Point(516, 208)
        Me.BandColour7.Name = "BandColour7"
        Me.BandColour7.Size = New System.Drawing.Size(40, 26)
        Me.BandColour7.TabIndex = 112
        Me.BandColour7.TextDisplayed = False
        '
        'Label192
        '
        Me.Label192.Location = New System.Drawing.Point(400, 176)
        Me.Label192.Name = "Label192"
        Me.Label192.Size = New System.Drawing.Size(110, 26)
        Me.Label192.TabIndex = 111
        Me.Label192.Text = "Band Colour 6:"
        Me.Label192.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BandColour6
        '
        Me.BandColour6.Location = New System.Drawing.Point(516, 176)
        Me.BandColour6.Name = "BandColour6"
        Me.BandColour6.Size = New System.Drawing.Size(40, 26)
        Me.BandColour6.TabIndex = 110
        Me.BandColour6.TextDisplayed = False
        '
        'Label191
        '
        Me.Label191.Location = New System.Drawing.Point(400, 144)
        Me.Label191.Name = "Label191"
        Me.Label191.Size = New System.Drawing.Size(110, 26)
        Me.Label191.TabIndex = 109
        Me.Label191.Text = "Band Colour 5:"
        Me.Label191.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BandColour5
        '
        Me.BandColour5.Location = New System.Drawing.Point(516, 144)
        Me.BandColour5.Name = "BandColour5"
        Me.BandColour5.Size = New System.Drawing.Size(40, 26)
        Me.BandColour5.TabIndex = 108
        Me.BandColour5.TextDisplayed = False
        '
        'Label190
        '
        Me.Label190.Location = New System.Drawing.Point(400, 112)
        Me.Label190.Name = "Label190"
        Me.Label190.Size = New System.Drawing.Size(110, 26)
        Me.Label190.TabIndex = 107
        Me.Label190.Text = "Band Colour 4:"
        Me.Label190.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BandColour4
        '
        Me.BandColour4.Location = New System.Drawing.Point(516, 112)
        Me.BandColour4.Name = "BandColour4"
        Me.BandColour4.Size = New System.Drawing.Size(40, 26)
        Me.BandColour4.TabIndex = 106
        Me.BandColour4.TextDisplayed = False
        '
        'Label189
        '
        Me.Label189.Location = New System.Drawing.Point(400, 80)
        Me.Label189.Name = "Label189"
        Me.Label189.Size = New System.Drawing.Size(110, 26)
        Me.Label189.TabIndex = 105
        Me.Label189.Text = "Band Colour 3:"
        Me.Label189.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BandColour3
        '
        Me.BandColour3.Location = New System.Drawing.Point(516, 80)
        Me.BandColour3.Name = "BandColour3"
        Me.BandColour3.Size = New System.Drawing.Size(40, 26)
        Me.BandColour3.TabIndex = 104
        Me.BandColour3.TextDisplayed = False
        '
        'Label188
        '
        Me.Label188.Location = New System.Drawing.Point(400, 48)
        Me.Label188.Name = "Label188"
        Me.Label188.Size = New System.Drawing.Size(110, 26)
        Me.Label188.TabIndex = 103
        Me.Label188.Text = "Band Colour 2:"
        Me.Label188.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BandColour2
        '
        Me.BandColour2.Location = New System.Drawing.Point(516, 48)
        Me.BandColour2.Name = "BandColour2"
        Me.BandColour2.Size = New System.Drawing.Size(40, 26)
        Me.BandColour2.TabIndex = 102
        Me.BandColour2.TextDisplayed = False
        '
        'Label187
        '
        Me.Label187.Location = New System.Drawing.Point(400, 16)
        Me.Label187.Name = "Label187"
        Me.Label187.Size = New System.Drawing.Size(110, 26)
        Me.Label187.TabIndex = 101
        Me.Label187.Text = "Band Colour 1:"
        Me.Label187.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BandColour1
        '
        Me.BandColour1.Location = New System.Drawing.Point(516, 16)
        Me.BandColour1.Name = "BandColour1"
        Me.BandColour1.Size = New System.Drawing.Size(40, 26)
        Me.BandColour1.TabIndex = 100
        Me.BandColour1.TextDisplayed = False
        '
        'Label186
        '
        Me.Label186.Location = New System.Drawing.Point(9, 70)
        Me.Label186.Name = "Label186"
        Me.Label186.Size = New System.Drawing.Size(175, 22)
        Me.Label186.TabIndex = 99
        Me.Label186.Text = "Slot Duration:"
        Me.Label186.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPlayLinkSlotDuration
        '
        Me.txtPlayLinkSlotDuration.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtPlayLinkSlotDuration.ClearIsBackSpace = False
        Me.txtPlayLinkSlotDuration.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtPlayLinkSlotDuration.Location = New System.Drawing.Point(190, 70)
        Me.txtPlayLinkSlotDuration.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtPlayLinkSlotDuration.MaxLength = 4
        Me.txtPlayLinkSlotDuration.Name = "txtPlayLinkSlotDuration"
        Me.txtPlayLinkSlotDuration.PopUpTitle = ""
        Me.txtPlayLinkSlotDuration.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtPlayLinkSlotDuration.Size = New System.Drawing.Size(119, 22)
        Me.txtPlayLinkSlotDuration.TabIndex = 98
        '
        'Label184
        '
        Me.Label184.Location = New System.Drawing.Point(9, 123)
        Me.Label184.Name = "Label184"
        Me.Label184.Size = New System.Drawing.Size(175, 22)
        Me.Label184.TabIndex = 97
        Me.Label184.Text = "End Minute:"
        Me.Label184.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPlayLinkEndMin
        '
        Me.txtPlayLinkEndMin.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtPlayLinkEndMin.ClearIsBackSpace = False
        Me.txtPlayLinkEndMin.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtPlayLinkEndMin.Location = New System.Drawing.Point(190, 123)
        Me.txtPlayLinkEndMin.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtPlayLinkEndMin.MaxLength = 4
        Me.txtPlayLinkEndMin.Name = "txtPlayLinkEndMin"
        Me.txtPlayLinkEndMin.PopUpTitle = ""
        Me.txtPlayLinkEndMin.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtPlayLinkEndMin.Size = New System.Drawing.Size(119, 22)
        Me.txtPlayLinkEndMin.TabIndex = 96
        '
        'Label185
        '
        Me.Label185.Location = New System.Drawing.Point(9, 98)
        Me.Label185.Name = "Label185"
        Me.Label185.Size = New System.Drawing.Size(175, 22)
        Me.Label185.TabIndex = 95
        Me.Label185.Text = "End Hour:"
        Me.Label185.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPlayLinkEndHour
        '
        Me.txtPlayLinkEndHour.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtPlayLinkEndHour.ClearIsBackSpace = False
        Me.txtPlayLinkEndHour.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtPlayLinkEndHour.Location = New System.Drawing.Point(190, 98)
        Me.txtPlayLinkEndHour.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtPlayLinkEndHour.MaxLength = 4
        Me.txtPlayLinkEndHour.Name = "txtPlayLinkEndHour"
        Me.txtPlayLinkEndHour.PopUpTitle = ""
        Me.txtPlayLinkEndHour.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtPlayLinkEndHour.Size = New System.Drawing.Size(119, 22)
        Me.txtPlayLinkEndHour.TabIndex = 94
        '
        'Label182
        '
        Me.Label182.Location = New System.Drawing.Point(9, 41)
        Me.Label182.Name = "Label182"
        Me.Label182.Size = New System.Drawing.Size(175, 22)
        Me.Label182.TabIndex = 93
        Me.Label182.Text = "Start Minute:"
        Me.Label182.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPlayLinkStartMin
        '
        Me.txtPlayLinkStartMin.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtPlayLinkStartMin.ClearIsBackSpace = False
        Me.txtPlayLinkStartMin.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtPlayLinkStartMin.Location = New System.Drawing.Point(190, 41)
        Me.txtPlayLinkStartMin.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtPlayLinkStartMin.MaxLength = 4
        Me.txtPlayLinkStartMin.Name = "txtPlayLinkStartMin"
        Me.txtPlayLinkStartMin.PopUpTitle = ""
        Me.txtPlayLinkStartMin.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtPlayLinkStartMin.Size = New System.Drawing.Size(119, 22)
        Me.txtPlayLinkStartMin.TabIndex = 92
        '
        'Label183
        '
        Me.Label183.Location = New System.Drawing.Point(9, 16)
        Me.Label183.Name = "Label183"
        Me.Label183.Size = New System.Drawing.Size(175, 22)
        Me.Label183.TabIndex = 91
        Me.Label183.Text = "Start Hour:"
        Me.Label183.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPlayLinkStartHour
        '
        Me.txtPlayLinkStartHour.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtPlayLinkStartHour.ClearIsBackSpace = False
        Me.txtPlayLinkStartHour.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtPlayLinkStartHour.Location = New System.Drawing.Point(190, 16)
        Me.txtPlayLinkStartHour.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtPlayLinkStartHour.MaxLength = 4
        Me.txtPlayLinkStartHour.Name = "txtPlayLinkStartHour"
        Me.txtPlayLinkStartHour.PopUpTitle = ""
        Me.txtPlayLinkStartHour.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtPlayLinkStartHour.Size = New System.Drawing.Size(119, 22)
        Me.txtPlayLinkStartHour.TabIndex = 90
        '
        'tabDefaultColours
        '
        Me.tabDefaultColours.Controls.Add(Me.Label18)
        Me.tabDefaultColours.Controls.Add(Me.btnSentToKPColour)
        Me.tabDefaultColours.Controls.Add(Me.Label17)
        Me.tabDefaultColours.Controls.Add(Me.btnJournalSelectColour)
        Me.tabDefaultColours.Controls.Add(Me.Label16)
        Me.tabDefaultColours.Controls.Add(Me.btnJournalTextColour)
        Me.tabDefaultColours.Controls.Add(Me.Label15)
        Me.tabDefaultColours.Controls.Add(Me.btnJournalBackColour)
        Me.tabDefaultColours.Controls.Add(Me.Label10)
        Me.tabDefaultColours.Controls.Add(Me.comKioskOrderFontColour)
        Me.tabDefaultColours.Controls.Add(Me.comKioskOrderFontSize)
        Me.tabDefaultColours.Controls.Add(Me.Label9)
        Me.tabDefaultColours.Controls.Add(Me.comStatusBarTheme)
        Me.tabDefaultColours.Controls.Add(Me.Label8)
        Me.tabDefaultColours.Controls.Add(Me.comKeyGap)
        Me.tabDefaultColours.Controls.Add(Me.Label25)
        Me.tabDefaultColours.Controls.Add(Me.Label229)
        Me.tabDefaultColours.Controls.Add(Me.btnTableInuseItemsAdded)
        Me.tabDefaultColours.Controls.Add(Me.comKioskJournalFontSize)
        Me.tabDefaultColours.Controls.Add(Me.Label224)
        Me.tabDefaultColours.Controls.Add(Me.Label126)
        Me.tabDefaultColours.Controls.Add(Me.btnTextColour)
        Me.tabDefaultColours.Controls.Add(Me.Label114)
        Me.tabDefaultColours.Controls.Add(Me.btnScreenColor)
        Me.tabDefaultColours.Controls.Add(Me.comReportFontName)
        Me.tabDefaultColours.Controls.Add(Me.Label109)
        Me.tabDefaultColours.Controls.Add(Me.Label107)
        Me.tabDefaultColours.Controls.Add(Me.btnTableHold)
        Me.tabDefaultColours.Controls.Add(Me.comSubTotalFontSize)
        Me.tabDefaultColours.Controls.Add(Me.Label105)
        Me.tabDefaultColours.Controls.Add(Me.Label103)
        Me.tabDefaultColours.Controls.Add(Me.txtJournalItemGap)
        Me.tabDefaultColours.Controls.Add(Me.Label81)
        Me.tabDefaultColours.Controls.Add(Me.txtBillInactivity)
        Me.tabDefaultColours.Controls.Add(Me.Label80)
        Me.tabDefaultColours.Controls.Add(Me.txtMainInactivity)
        Me.tabDefaultColours.Controls.Add(Me.Label79)
        Me.tabDefaultColours.Controls.Add(Me.btnTableFlash)
        Me.tabDefaultColours.Controls.Add(Me.Label78)
        Me.tabDefaultColours.Controls.Add(Me.btnTableInUse)
        Me.tabDefaultColours.Controls.Add(Me.Label77)
        Me.tabDefaultColours.Controls.Add(Me.btnTableBillPrinted)
        Me.tabDefaultColours.Controls.Add(Me.Label76)
        Me.tabDefaultColours.Controls.Add(Me.btnTableStored)
        Me.tabDefaultColours.Controls.Add(Me.Label75)
        Me.tabDefaultColours.Controls.Add(Me.btnTableNotOpen)
        Me.tabDefaultColours.Controls.Add(Me.comKeyTextFontStyle)
        Me.tabDefaultColours.Controls.Add(Me.Label57)
        Me.tabDefaultColours.Controls.Add(Me.comKeyTextFontSize)
        Me.tabDefaultColours.Controls.Add(Me.Label58)
        Me.tabDefaultColours.Controls.Add(Me.comKeyTextFontName)
        Me.tabDefaultColours.Controls.Add(Me.Label59)
        Me.tabDefaultColours.Controls.Add(Me.comHeaderFontStyle)
        Me.tabDefaultColours.Controls.Add(Me.Label68)
        Me.tabDefaultColours.Controls.Add(Me.comheaderFontSize)
        Me.tabDefaultColours.Controls.Add(Me.Label69)
        Me.tabDefaultColours.Controls.Add(Me.comHeaderFontName)
        Me.tabDefaultColours.Controls.Add(Me.Label70)
        Me.tabDefaultColours.Controls.Add(Me.Label66)
        Me.tabDefaultColours.Controls.Add(Me.btnHeaderColour1)
        Me.tabDefaultColours.Controls.Add(Me.Label67)
        Me.tabDefaultColours.Controls.Add(Me.btnHeaderTextColour)
        Me.tabDefaultColours.Controls.Add(Me.comjournalFontStyle)
        Me.tabDefaultColours.Controls.Add(Me.Label63)
        Me.tabDefaultColours.Controls.Add(Me.comJournalFontSize)
        Me.tabDefaultColours.Controls.Add(Me.Label64)
        Me.tabDefaultColours.Controls.Add(Me.comJournalFontName)
        Me.tabDefaultColours.Controls.Add(Me.Label65)
        Me.tabDefaultColours.Controls.Add(Me.comFontStyle)
        Me.tabDefaultColours.Controls.Add(Me.Label47)
        Me.tabDefaultColours.Controls.Add(Me.comFontSize)
        Me.tabDefaultColours.Controls.Add(Me.Label60)
        Me.tabDefaultColours.Controls.Add(Me.comFontName)
        Me.tabDefaultColours.Controls.Add(Me.Label61)
        Me.tabDefaultColours.Controls.Add(Me.Label49)
        Me.tabDefaultColours.Controls.Add(Me.btnMsgColour2)
        Me.tabDefaultColours.Controls.Add(Me.Label50)
        Me.tabDefaultColours.Controls.Add(Me.btnMsgColour1)
        Me.tabDefaultColours.Controls.Add(Me.comTheme)
        Me.tabDefaultColours.Controls.Add(Me.Label46)
        Me.tabDefaultColours.Controls.Add(Me.Label45)
        Me.tabDefaultColours.Controls.Add(Me.btnButtonTextColour)
        Me.tabDefaultColours.Controls.Add(Me.Label44)
        Me.tabDefaultColours.Controls.Add(Me.btnButtonColour)
        Me.tabDefaultColours.Location = New System.Drawing.Point(4, 24)
        Me.tabDefaultColours.Name = "tabDefaultColours"
        Me.tabDefaultColours.Size = New System.Drawing.Size(834, 509)
        Me.tabDefaultColours.TabIndex = 6
        Me.tabDefaultColours.Text = "Default Colours"
        Me.tabDefaultColours.UseVisualStyleBackColor = True
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(3, 252)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(159, 25)
        Me.Label18.TabIndex = 191
        Me.Label18.Text = "Sent To KP Colour:"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnSentToKPColour
        '
        Me.btnSentToKPColour.Location = New System.Drawing.Point(168, 251)
        Me.btnSentToKPColour.Name = "btnSentToKPColour"
        Me.btnSentToKPColour.Size = New System.Drawing.Size(40, 26)
        Me.btnSentToKPColour.TabIndex = 190
        Me.btnSentToKPColour.TextDisplayed = False
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(221, 251)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(159, 25)
        Me.Label17.TabIndex = 189
        Me.Label17.Text = "Journal Select Colour:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnJournalSelectColour
        '
        Me.btnJournalSelectColour.Location = New System.Drawing.Point(386, 250)
        Me.btnJournalSelectColour.Name = "btnJournalSelectColour"
        Me.btnJournalSelectColour.Size = New System.Drawing.Size(40, 26)
        Me.btnJournalSelectColour.TabIndex = 188
        Me.btnJournalSelectColour.TextDisplayed = False
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(0, 224)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(162, 25)
        Me.Label16.TabIndex = 187
        Me.Label16.Text = "Journal TextColour:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnJournalTextColour
        '
        Me.btnJournalTextColour.Location = New System.Drawing.Point(168, 223)
        Me.btnJournalTextColour.Name = "btnJournalTextColour"
        Me.btnJournalTextColour.Size = New System.Drawing.Size(40, 26)
        Me.btnJournalTextColour.TabIndex = 186
        Me.btnJournalTextColour.TextDisplayed = False
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(0, 196)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(162, 25)
        Me.Label15.TabIndex = 185
        Me.Label15.Text = "Journal BackColour:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnJournalBackColour
        '
        Me.btnJournalBackColour.Location = New System.Drawing.Point(168, 195)
        Me.btnJournalBackColour.Name = "btnJournalBackColour"
        Me.btnJournalBackColour.Size = New System.Drawing.Size(40, 26)
        Me.btnJournalBackColour.TabIndex = 184
        Me.btnJournalBackColour.TextDisplayed = False
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(218, 226)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(162, 21)
        Me.Label10.TabIndex = 183
        Me.Label10.Text = "Kiosk OrderNo Font Colour"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKioskOrderFontColour
        '
        Me.comKioskOrderFontColour.Location = New System.Drawing.Point(386, 224)
        Me.comKioskOrderFontColour.Name = "comKioskOrderFontColour"
        Me.comKioskOrderFontColour.Size = New System.Drawing.Size(40, 26)
        Me.comKioskOrderFontColour.TabIndex = 182
        Me.comKioskOrderFontColour.TextDisplayed = False
        '
        'comKioskOrderFontSize
        '
        Me.comKioskOrderFontSize.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKioskOrderFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKioskOrderFontSize.FormattingEnabled = True
        Me.comKioskOrderFontSize.Location = New System.Drawing.Point(621, 386)
        Me.comKioskOrderFontSize.Name = "comKioskOrderFontSize"
        Me.comKioskOrderFontSize.Size = New System.Drawing.Size(200, 22)
        Me.comKioskOrderFontSize.TabIndex = 181
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Location = New System.Drawing.Point(444, 387)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(163, 21)
        Me.Label9.TabIndex = 180
        Me.Label9.Text = "Kiosk OrderNo Font Size:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comStatusBarTheme
        '
        Me.comStatusBarTheme.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comStatusBarTheme.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comStatusBarTheme.FormattingEnabled = True
        Me.comStatusBarTheme.Location = New System.Drawing.Point(156, 388)
        Me.comStatusBarTheme.Name = "comStatusBarTheme"
        Me.comStatusBarTheme.Size = New System.Drawing.Size(216, 22)
        Me.comStatusBarTheme.TabIndex = 179
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(6, 388)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(141, 21)
        Me.Label8.TabIndex = 178
        Me.Label8.Text = "StatusBar Theme:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKeyGap
        '
        Me.comKeyGap.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKeyGap.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKeyGap.FormattingEnabled = True
        Me.comKeyGap.Location = New System.Drawing.Point(621, 358)
        Me.comKeyGap.Name = "comKeyGap"
        Me.comKeyGap.Size = New System.Drawing.Size(85, 22)
        Me.comKeyGap.TabIndex = 177
        '
        'Label25
        '
        Me.Label25.Location = New System.Drawing.Point(444, 359)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(163, 21)
        Me.Label25.TabIndex = 176
        Me.Label25.Text = "Key Gap:"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label229
        '
        Me.Label229.Location = New System.Drawing.Point(218, 198)
        Me.Label229.Name = "Label229"
        Me.Label229.Size = New System.Drawing.Size(162, 23)
        Me.Label229.TabIndex = 175
        Me.Label229.Text = "Table Stored With Items:"
        Me.Label229.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnTableInuseItemsAdded
        '
        Me.btnTableInuseItemsAdded.Location = New System.Drawing.Point(386, 195)
        Me.btnTableInuseItemsAdded.Name = "btnTableInuseItemsAdded"
        Me.btnTableInuseItemsAdded.Size = New System.Drawing.Size(40, 26)
        Me.btnTableInuseItemsAdded.TabIndex = 174
        Me.btnTableInuseItemsAdded.TextDisplayed = False
        '
        'comKioskJournalFontSize
        '
        Me.comKioskJournalFontSize.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKioskJournalFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKioskJournalFontSize.FormattingEnabled = True
        Me.comKioskJournalFontSize.Location = New System.Drawing.Point(621, 330)
        Me.comKioskJournalFontSize.Name = "comKioskJournalFontSize"
        Me.comKioskJournalFontSize.Size = New System.Drawing.Size(200, 22)
        Me.comKioskJournalFontSize.TabIndex = 173
        '
        'Label224
        '
        Me.Label224.BackColor = System.Drawing.Color.Transparent
        Me.Label224.Location = New System.Drawing.Point(444, 330)
        Me.Label224.Name = "Label224"
        Me.Label224.Size = New System.Drawing.Size(163, 21)
        Me.Label224.TabIndex = 172
        Me.Label224.Text = "Kiosk Journal Font Size:"
        Me.Label224.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label126
        '
        Me.Label126.Location = New System.Drawing.Point(218, 62)
        Me.Label126.Name = "Label126"
        Me.Label126.Size = New System.Drawing.Size(162, 26)
        Me.Label126.TabIndex = 171
        Me.Label126.Text = "Text Colour:"
        Me.Label126.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnTextColour
        '
        Me.btnTextColour.Location = New System.Drawing.Point(386, 62)
        Me.btnTextColour.Name = "btnTextColour"
        Me.btnTextColour.Size = New System.Drawing.Size(40, 26)
        Me.btnTextColour.TabIndex = 170
        Me.btnTextColour.TextDisplayed = False
        '
        'Label114
        '
        Me.Label114.Location = New System.Drawing.Point(0, 64)
        Me.Label114.Name = "Label114"
        Me.Label114.Size = New System.Drawing.Size(162, 25)
        Me.Label114.TabIndex = 169
        Me.Label114.Text = "Screen Backcolour:"
        Me.Label114.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnScreenColor
        '
        Me.btnScreenColor.Location = New System.Drawing.Point(168, 63)
        Me.btnScreenColor.Name = "btnScreenColor"
        Me.btnScreenColor.Size = New System.Drawing.Size(40, 26)
        Me.btnScreenColor.TabIndex = 168
        Me.btnScreenColor.TextDisplayed = False
        '
        'comReportFontName
        '
        Me.comReportFontName.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.comReportFontName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comReportFontName.FontSize = 10
        Me.comReportFontName.FormattingEnabled = True
        Me.comReportFontName.IntegralHeight = False
        Me.comReportFontName.Location = New System.Drawing.Point(621, 302)
        Me.comReportFontName.MaxDropDownItems = 20
        Me.comReportFontName.Name = "comReportFontName"
        Me.comReportFontName.SampleString = " - Hello World"
        Me.comReportFontName.Size = New System.Drawing.Size(200, 22)
        Me.comReportFontName.TabIndex = 167
        '
        'Label109
        '
        Me.Label109.BackColor = System.Drawing.Color.Transparent
        Me.Label109.Location = New System.Drawing.Point(444, 303)
        Me.Label109.Name = "Label109"
        Me.Label109.Size = New System.Drawing.Size(163, 21)
        Me.Label109.TabIndex = 166
        Me.Label109.Text = "Report Font Name:"
        Me.Label109.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label107
        '
        Me.Label107.Location = New System.Drawing.Point(218, 141)
        Me.Label107.Name = "Label107"
        Me.Label107.Size = New System.Drawing.Size(162, 26)
        Me.Label107.TabIndex = 165
        Me.Label107.Text = "Table OnHold:"
        Me.Label107.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnTableHold
        '
        Me.btnTableHold.Location = New System.Drawing.Point(386, 141)
        Me.btnTableHold.Name = "btnTableHold"
        Me.btnTableHold.Size = New System.Drawing.Size(40, 26)
        Me.btnTableHold.TabIndex = 164
        Me.btnTableHold.TextDisplayed = False
        '
        'comSubTotalFontSize
        '
        Me.comSubTotalFontSize.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comSubTotalFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comSubTotalFontSize.FormattingEnabled = True
        Me.comSubTotalFontSize.Location = New System.Drawing.Point(621, 276)
        Me.comSubTotalFontSize.Name = "comSubTotalFontSize"
        Me.comSubTotalFontSize.Size = New System.Drawing.Size(200, 22)
        Me.comSubTotalFontSize.TabIndex = 163
        '
        'Label105
        '
        Me.Label105.BackColor = System.Drawing.Color.Transparent
        Me.Label105.Location = New System.Drawing.Point(444, 277)
        Me.Label105.Name = "Label105"
        Me.Label105.Size = New System.Drawing.Size(163, 21)
        Me.Label105.TabIndex = 162
        Me.Label105.Text = "Subtotal Font Size:"
        Me.Label105.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label103
        '
        Me.Label103.Location = New System.Drawing.Point(444, 250)
        Me.Label103.Name = "Label103"
        Me.Label103.Size = New System.Drawing.Size(163, 21)
        Me.Label103.TabIndex = 161
        Me.Label103.Text = "Journal Item Gap:"
        Me.Label103.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtJournalItemGap
        '
        Me.txtJournalItemGap.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtJournalItemGap.ClearIsBackSpace = False
        Me.txtJournalItemGap.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtJournalItemGap.Location = New System.Drawing.Point(621, 250)
        Me.txtJournalItemGap.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtJournalItemGap.MaxLength = 2
        Me.txtJournalItemGap.Name = "txtJournalItemGap"
        Me.txtJournalItemGap.PopUpTitle = ""
        Me.txtJournalItemGap.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtJournalItemGap.Size = New System.Drawing.Size(93, 22)
        Me.txtJournalItemGap.TabIndex = 160
        '
        'Label81
        '
        Me.Label81.Location = New System.Drawing.Point(260, 417)
        Me.Label81.Name = "Label81"
        Me.Label81.Size = New System.Drawing.Size(146, 22)
        Me.Label81.TabIndex = 159
        Me.Label81.Text = "Bill Print Inactivity (Mins):"
        Me.Label81.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtBillInactivity
        '
        Me.txtBillInactivity.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtBillInactivity.ClearIsBackSpace = False
        Me.txtBillInactivity.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtBillInactivity.Location = New System.Drawing.Point(415, 417)
        Me.txtBillInactivity.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtBillInactivity.Name = "txtBillInactivity"
        Me.txtBillInactivity.PopUpTitle = ""
        Me.txtBillInactivity.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtBillInactivity.Size = New System.Drawing.Size(93, 22)
        Me.txtBillInactivity.TabIndex = 158
        '
        'Label80
        '
        Me.Label80.Location = New System.Drawing.Point(4, 416)
        Me.Label80.Name = "Label80"
        Me.Label80.Size = New System.Drawing.Size(146, 22)
        Me.Label80.TabIndex = 157
        Me.Label80.Text = "Service Inactivity (Mins):"
        Me.Label80.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMainInactivity
        '
        Me.txtMainInactivity.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMainInactivity.ClearIsBackSpace = False
        Me.txtMainInactivity.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtMainInactivity.Location = New System.Drawing.Point(156, 416)
        Me.txtMainInactivity.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtMainInactivity.Name = "txtMainInactivity"
        Me.txtMainInactivity.PopUpTitle = ""
        Me.txtMainInactivity.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtMainInactivity.Size = New System.Drawing.Size(93, 22)
        Me.txtMainInactivity.TabIndex = 156
        '
        'Label79
        '
        Me.Label79.Location = New System.Drawing.Point(218, 116)
        Me.Label79.Name = "Label79"
        Me.Label79.Size = New System.Drawing.Size(162, 25)
        Me.Label79.TabIndex = 155
        Me.Label79.Text = "Table Flash:"
        Me.Label79.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnTableFlash
        '
        Me.btnTableFlash.Location = New System.Drawing.Point(386, 115)
        Me.btnTableFlash.Name = "btnTableFlash"
        Me.btnTableFlash.Size = New System.Drawing.Size(40, 26)
        Me.btnTableFlash.TabIndex = 154
        Me.btnTableFlash.TextDisplayed = False
        '
        'Label78
        '
        Me.Label78.Location = New System.Drawing.Point(218, 93)
        Me.Label78.Name = "Label78"
        Me.Label78.Size = New System.Drawing.Size(162, 22)
        Me.Label78.TabIndex = 153
        Me.Label78.Text = "Table In Use:"
        Me.Label78.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnTableInUse
        '
        Me.btnTableInUse.Location = New System.Drawing.Point(386, 89)
        Me.btnTableInUse.Name = "btnTableInUse"
        Me.btnTableInUse.Size = New System.Drawing.Size(40, 26)
        Me.btnTableInUse.TabIndex = 152
        Me.btnTableInUse.TextDisplayed = False
        '
        'Label77
        '
        Me.Label77.Location = New System.Drawing.Point(0, 142)
        Me.Label77.Name = "Label77"
        Me.Label77.Size = New System.Drawing.Size(162, 26)
        Me.Label77.TabIndex = 151
        Me.Label77.Text = "Table Bill Printed:"
        Me.Label77.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnTableBillPrinted
        '
        Me.btnTableBillPrinted.Location = New System.Drawing.Point(168, 141)
        Me.btnTableBillPrinted.Name = "btnTableBillPrinted"
        Me.btnTableBillPrinted.Size = New System.Drawing.Size(40, 26)
        Me.btnTableBillPrinted.TabIndex = 150
        Me.btnTableBillPrinted.TextDisplayed = False
        '
        'Label76
        '
        Me.Label76.Location = New System.Drawing.Point(0, 117)
        Me.Label76.Name = "Label76"
        Me.Label76.Size = New System.Drawing.Size(162, 25)
        Me.Label76.TabIndex = 149
        Me.Label76.Text = "Table Stored:"
        Me.Label76.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnTableStored
        '
        Me.btnTableStored.Location = New System.Drawing.Point(168, 115)
        Me.btnTableStored.Name = "btnTableStored"
        Me.btnTableStored.Size = New System.Drawing.Size(40, 26)
        Me.btnTableStored.TabIndex = 148
        Me.btnTableStored.TextDisplayed = False
        '
        'Label75
        '
        Me.Label75.Location = New System.Drawing.Point(0, 94)
        Me.Label75.Name = "Label75"
        Me.Label75.Size = New System.Drawing.Size(162, 22)
        Me.Label75.TabIndex = 147
        Me.Label75.Text = "Table Not Open:"
        Me.Label75.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnTableNotOpen
        '
        Me.btnTableNotOpen.Location = New System.Drawing.Point(168, 90)
        Me.btnTableNotOpen.Name = "btnTableNotOpen"
        Me.btnTableNotOpen.Size = New System.Drawing.Size(40, 26)
        Me.btnTableNotOpen.TabIndex = 146
        Me.btnTableNotOpen.TextDisplayed = False
        '
        'comKeyTextFontStyle
        '
        Me.comKeyTextFontStyle.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKeyTextFontStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKeyTextFontStyle.FormattingEnabled = True
        Me.comKeyTextFontStyle.Location = New System.Drawing.Point(621, 223)
        Me.comKeyTextFontStyle.Name = "comKeyTextFontStyle"
        Me.comKeyTextFontStyle.Size = New System.Drawing.Size(200, 22)
        Me.comKeyTextFontStyle.TabIndex = 145
        '
        'Label57
        '
        Me.Label57.BackColor = System.Drawing.Color.Transparent
        Me.Label57.Location = New System.Drawing.Point(444, 224)
        Me.Label57.Name = "Label57"
        Me.Label57.Size = New System.Drawing.Size(163, 21)
        Me.Label57.TabIndex = 144
        Me.Label57.Text = "KeyPad Text Font Style:"
        Me.Label57.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKeyTextFontSize
        '
        Me.comKeyTextFontSize.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKeyTextFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKeyTextFontSize.FormattingEnabled = True
        Me.comKeyTextFontSize.Location = New System.Drawing.Point(621, 197)
        Me.comKeyTextFontSize.Name = "comKeyTextFontSize"
        Me.comKeyTextFontSize.Size = New System.Drawing.Size(200, 22)
        Me.comKeyTextFontSize.TabIndex = 143
        '
        'Label58
        '
        Me.Label58.BackColor = System.Drawing.Color.Transparent
        Me.Label58.Location = New System.Drawing.Point(444, 198)
        Me.Label58.Name = "Label58"
        Me.Label58.Size = New System.Drawing.Size(163, 21)
        Me.Label58.TabIndex = 142
        Me.Label58.Text = "KeyPad Text Font Size:"
        Me.Label58.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKeyTextFontName
        '
        Me.comKeyTextFontName.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.comKeyTextFontName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKeyTextFontName.FontSize = 10
        Me.comKeyTextFontName.FormattingEnabled = True
        Me.comKeyTextFontName.IntegralHeight = False
        Me.comKeyTextFontName.Location = New System.Drawing.Point(621, 171)
        Me.comKeyTextFontName.MaxDropDownItems = 20
        Me.comKeyTextFontName.Name = "comKeyTextFontName"
        Me.comKeyTextFontName.SampleString = " - Hello World"
        Me.comKeyTextFontName.Size = New System.Drawing.Size(200, 22)
        Me.comKeyTextFontName.TabIndex = 141
        '
        'Label59
        '
        Me.Label59.BackColor = System.Drawing.Color.Transparent
        Me.Label59.Location = New System.Drawing.Point(444, 171)
        Me.Label59.Name = "Label59"
        Me.Label59.Size = New System.Drawing.Size(163, 21)
        Me.Label59.TabIndex = 140
        Me.Label59.Text = "KeyPad Text Font Name:"
        Me.Label59.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comHeaderFontStyle
        '
        Me.comHeaderFontStyle.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comHeaderFontStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comHeaderFontStyle.FormattingEnabled = True
        Me.comHeaderFontStyle.Location = New System.Drawing.Point(621, 144)
        Me.comHeaderFontStyle.Name = "comHeaderFontStyle"
        Me.comHeaderFontStyle.Size = New System.Drawing.Size(200, 22)
        Me.comHeaderFontStyle.TabIndex = 139
        '
        'Label68
        '
        Me.Label68.BackColor = System.Drawing.Color.Transparent
        Me.Label68.Location = New System.Drawing.Point(444, 145)
        Me.Label68.Name = "Label68"
        Me.Label68.Size = New System.Drawing.Size(163, 21)
        Me.Label68.TabIndex = 138
        Me.Label68.Text = "Header Font Style:"
        Me.Label68.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comheaderFontSize
        '
        Me.comheaderFontSize.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comheaderFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comheaderFontSize.FormattingEnabled = True
        Me.comheaderFontSize.Location = New System.Drawing.Point(621, 118)
        Me.comheaderFontSize.Name = "comheaderFontSize"
        Me.comheaderFontSize.Size = New System.Drawing.Size(200, 22)
        Me.comheaderFontSize.TabIndex = 137
        '
        'Label69
        '
        Me.Label69.BackColor = System.Drawing.Color.Transparent
        Me.Label69.Location = New System.Drawing.Point(444, 119)
        Me.Label69.Name = "Label69"
        Me.Label69.Size = New System.Drawing.Size(163, 21)
        Me.Label69.TabIndex = 136
        Me.Label69.Text = "Header Font Size:"
        Me.Label69.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comHeaderFontName
        '
        Me.comHeaderFontName.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.comHeaderFontName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comHeaderFontName.FontSize = 10
        Me.comHeaderFontName.FormattingEnabled = True
        Me.comHeaderFontName.IntegralHeight = False
        Me.comHeaderFontName.Location = New System.Drawing.Point(621, 92)
        Me.comHeaderFontName.MaxDropDownItems = 20
        Me.comHeaderFontName.Name = "comHeaderFontName"
        Me.comHeaderFontName.SampleString = " - Hello World"
        Me.comHeaderFontName.Size = New System.Drawing.Size(200, 22)
        Me.comHeaderFontName.TabIndex = 135
        '
        'Label70
        '
        Me.Label70.BackColor = System.Drawing.Color.Transparent
        Me.Label70.Location = New System.Drawing.Point(444, 92)
        Me.Label70.Name = "Label70"
        Me.Label70.Size = New System.Drawing.Size(163, 21)
        Me.Label70.TabIndex = 134
        Me.Label70.Text = "Header Font Name:"
        Me.Label70.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label66
        '
        Me.Label66.Location = New System.Drawing.Point(218, 168)
        Me.Label66.Name = "Label66"
        Me.Label66.Size = New System.Drawing.Size(162, 26)
        Me.Label66.TabIndex = 131
        Me.Label66.Text = "Header:"
        Me.Label66.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnHeaderColour1
        '
        Me.btnHeaderColour1.Location = New System.Drawing.Point(386, 168)
        Me.btnHeaderColour1.Name = "btnHeaderColour1"
        Me.btnHeaderColour1.Size = New System.Drawing.Size(40, 26)
        Me.btnHeaderColour1.TabIndex = 130
        Me.btnHeaderColour1.TextDisplayed = False
        '
        'Label67
        '
        Me.Label67.Location = New System.Drawing.Point(0, 169)
        Me.Label67.Name = "Label67"
        Me.Label67.Size = New System.Drawing.Size(162, 26)
        Me.Label67.TabIndex = 129
        Me.Label67.Text = "Header Text:"
        Me.Label67.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnHeaderTextColour
        '
        Me.btnHeaderTextColour.Location = New System.Drawing.Point(168, 168)
        Me.btnHeaderTextColour.Name = "btnHeaderTextColour"
        Me.btnHeaderTextColour.Size = New System.Drawing.Size(40, 26)
        Me.btnHeaderTextColour.TabIndex = 128
        Me.btnHeaderTextColour.TextDisplayed = False
        '
        'comjournalFontStyle
        '
        Me.comjournalFontStyle.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comjournalFontStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comjournalFontStyle.FormattingEnabled = True
        Me.comjournalFontStyle.Location = New System.Drawing.Point(621, 65)
        Me.comjournalFontStyle.Name = "comjournalFontStyle"
        Me.comjournalFontStyle.Size = New System.Drawing.Size(200, 22)
        Me.comjournalFontStyle.TabIndex = 127
        '
        'Label63
        '
        Me.Label63.BackColor = System.Drawing.Color.Transparent
        Me.Label63.Location = New System.Drawing.Point(444, 65)
        Me.Label63.Name = "Label63"
        Me.Label63.Size = New System.Drawing.Size(163, 21)
        Me.Label63.TabIndex = 126
        Me.Label63.Text = "Journal Font Style:"
        Me.Label63.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comJournalFontSize
        '
        Me.comJournalFontSize.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comJournalFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comJournalFontSize.FormattingEnabled = True
        Me.comJournalFontSize.Location = New System.Drawing.Point(621, 39)
        Me.comJournalFontSize.Name = "comJournalFontSize"
        Me.comJournalFontSize.Size = New System.Drawing.Size(200, 22)
        Me.comJournalFontSize.TabIndex = 125
        '
        'Label64
        '
        Me.Label64.BackColor = System.Drawing.Color.Transparent
        Me.Label64.Location = New System.Drawing.Point(444, 40)
        Me.Label64.Name = "Label64"
        Me.Label64.Size = New System.Drawing.Size(163, 21)
        Me.Label64.TabIndex = 124
        Me.Label64.Text = "Journal Font Size:"
        Me.Label64.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comJournalFontName
        '
        Me.comJournalFontName.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.comJournalFontName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comJournalFontName.FontSize = 10
        Me.comJournalFontName.FormattingEnabled = True
        Me.comJournalFontName.IntegralHeight = False
        Me.comJournalFontName.Location = New System.Drawing.Point(621, 14)
        Me.comJournalFontName.MaxDropDownItems = 20
        Me.comJournalFontName.Name = "comJournalFontName"
        Me.comJournalFontName.SampleString = " - Hello World"
        Me.comJournalFontName.Size = New System.Drawing.Size(200, 22)
        Me.comJournalFontName.TabIndex = 123
        '
        'Label65
        '
        Me.Label65.BackColor = System.Drawing.Color.Transparent
        Me.Label65.Location = New System.Drawing.Point(444, 14)
        Me.Label65.Name = "Label65"
        Me.Label65.Size = New System.Drawing.Size(163, 21)
        Me.Label65.TabIndex = 122
        Me.Label65.Text = "Journal Font Name:"
        Me.Label65.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comFontStyle
        '
        Me.comFontStyle.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comFontStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comFontStyle.FormattingEnabled = True
        Me.comFontStyle.Location = New System.Drawing.Point(156, 361)
        Me.comFontStyle.Name = "comFontStyle"
        Me.comFontStyle.Size = New System.Drawing.Size(216, 22)
        Me.comFontStyle.TabIndex = 118
        '
        'Label47
        '
        Me.Label47.BackColor = System.Drawing.Color.Transparent
        Me.Label47.Location = New System.Drawing.Point(57, 361)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(90, 21)
        Me.Label47.TabIndex = 117
        Me.Label47.Text = "Font Style:"
        Me.Label47.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comFontSize
        '
        Me.comFontSize.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comFontSize.FormattingEnabled = True
        Me.comFontSize.Location = New System.Drawing.Point(156, 335)
        Me.comFontSize.Name = "comFontSize"
        Me.comFontSize.Size = New System.Drawing.Size(216, 22)
        Me.comFontSize.TabIndex = 116
        '
        'Label60
        '
        Me.Label60.BackColor = System.Drawing.Color.Transparent
        Me.Label60.Location = New System.Drawing.Point(57, 335)
        Me.Label60.Name = "Label60"
        Me.Label60.Size = New System.Drawing.Size(90, 21)
        Me.Label60.TabIndex = 115
        Me.Label60.Text = "Font Size:"
        Me.Label60.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comFontName
        '
        Me.comFontName.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.comFontName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comFontName.FontSize = 10
        Me.comFontName.FormattingEnabled = True
        Me.comFontName.IntegralHeight = False
        Me.comFontName.Location = New System.Drawing.Point(156, 310)
        Me.comFontName.MaxDropDownItems = 20
        Me.comFontName.Name = "comFontName"
        Me.comFontName.SampleString = " - Hello World"
        Me.comFontName.Size = New System.Drawing.Size(216, 22)
        Me.comFontName.TabIndex = 114
        '
        'Label61
        '
        Me.Label61.BackColor = System.Drawing.Color.Transparent
        Me.Label61.Location = New System.Drawing.Point(60, 309)
        Me.Label61.Name = "Label61"
        Me.Label61.Size = New System.Drawing.Size(87, 22)
        Me.Label61.TabIndex = 113
        Me.Label61.Text = "Font Name:"
        Me.Label61.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label49
        '
        Me.Label49.Location = New System.Drawing.Point(218, 36)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(162, 25)
        Me.Label49.TabIndex = 13
        Me.Label49.Text = "Fades To:"
        Me.Label49.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnMsgColour2
        '
        Me.btnMsgColour2.Location = New System.Drawing.Point(386, 36)
        Me.btnMsgColour2.Name = "btnMsgColour2"
        Me.btnMsgColour2.Size = New System.Drawing.Size(40, 26)
        Me.btnMsgColour2.TabIndex = 12
        Me.btnMsgColour2.TextDisplayed = False
        '
        'Label50
        '
        Me.Label50.Location = New System.Drawing.Point(0, 37)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(162, 25)
        Me.Label50.TabIndex = 11
        Me.Label50.Text = "Popup BackColour:"
        Me.Label50.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnMsgColour1
        '
        Me.btnMsgColour1.Location = New System.Drawing.Point(168, 36)
        Me.btnMsgColour1.Name = "btnMsgColour1"
        Me.btnMsgColour1.Size = New System.Drawing.Size(40, 26)
        Me.btnMsgColour1.TabIndex = 10
        Me.btnMsgColour1.TextDisplayed = False
        '
        'comTheme
        '
        Me.comTheme.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTheme.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTheme.FormattingEnabled = True
        Me.comTheme.Location = New System.Drawing.Point(156, 285)
        Me.comTheme.Name = "comTheme"
        Me.comTheme.Size = New System.Drawing.Size(216, 22)
        Me.comTheme.TabIndex = 7
        '
        'Label46
        '
        Me.Label46.Location = New System.Drawing.Point(57, 285)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(90, 21)
        Me.Label46.TabIndex = 6
        Me.Label46.Text = "Theme:"
        Me.Label46.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label45
        '
        Me.Label45.Location = New System.Drawing.Point(218, 9)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(162, 26)
        Me.Label45.TabIndex = 3
        Me.Label45.Text = "Button Text Colour:"
        Me.Label45.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnButtonTextColour
        '
        Me.btnButtonTextColour.Location = New System.Drawing.Point(386, 9)
        Me.btnButtonTextColour.Name = "btnButtonTextColour"
        Me.btnButtonTextColour.Size = New System.Drawing.Size(40, 26)
        Me.btnButtonTextColour.TabIndex = 2
        Me.btnButtonTextColour.TextDisplayed = False
        '
        'Label44
        '
        Me.Label44.Location = New System.Drawing.Point(0, 10)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(162, 26)
        Me.Label44.TabIndex = 1
        Me.Label44.Text = "Buttons:"
        Me.Label44.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnButtonColour
        '
        Me.btnButtonColour.Location = New System.Drawing.Point(168, 9)
        Me.btnButtonColour.Name = "btnButtonColour"
        Me.btnButtonColour.Size = New System.Drawing.Size(40, 26)
        Me.btnButtonColour.TabIndex = 0
        Me.btnButtonColour.TextDisplayed = False
        '
        'tabFlags3
        '
        Me.tabFlags3.Controls.Add(Me.Label21)
        Me.tabFlags3.Controls.Add(Me.txtFeedBackQRCode)
        Me.tabFlags3.Controls.Add(Me.comShowTableInfo)
        Me.tabFlags3.Controls.Add(Me.Label19)
        Me.tabFlags3.Controls.Add(Me.comEmailReceiptType)
        Me.tabFlags3.Controls.Add(Me.Label11)
        Me.tabFlags3.Controls.Add(Me.comWIFIManagement)
        Me.tabFlags3.Controls.Add(Me.Label6)
        Me.tabFlags3.Controls.Add(Me.comUnknownprinterGroup)
        Me.tabFlags3.Controls.Add(Me.Label242)
        Me.tabFlags3.Controls.Add(Me.comFeedBackSystem)
        Me.tabFlags3.Controls.Add(Me.Label5)
        Me.tabFlags3.Controls.Add(Me.Label278)
        Me.tabFlags3.Controls.Add(Me.txtYourServerTextLine2)
        Me.tabFlags3.Controls.Add(Me.Label267)
        Me.tabFlags3.Controls.Add(Me.txtYourServerTextLine1)
        Me.tabFlags3.Controls.Add(Me.Label222)
        Me.tabFlags3.Controls.Add(Me.txtStorePostCode)
        Me.tabFlags3.Controls.Add(Me.Label100)
        Me.tabFlags3.Controls.Add(Me.txtCustomTotalizer5)
        Me.tabFlags3.Controls.Add(Me.Label99)
        Me.tabFlags3.Controls.Add(Me.txtCustomTotalizer4)
        Me.tabFlags3.Controls.Add(Me.Label98)
        Me.tabFlags3.Controls.Add(Me.txtCustomTotalizer3)
        Me.tabFlags3.Controls.Add(Me.Label96)
        Me.tabFlags3.Controls.Add(Me.txtCustomTotalizer2)
        Me.tabFlags3.Controls.Add(Me.Label97)
        Me.tabFlags3.Controls.Add(Me.txtCustomTotalizer1)
        Me.tabFlags3.Controls.Add(Me.Label116)
        Me.tabFlags3.Controls.Add(Me.txtGiftCardDescription)
        Me.tabFlags3.Controls.Add(Me.chkSavingTextBold)
        Me.tabFlags3.Controls.Add(Me.chkSavingTextDBLWidth)
        Me.tabFlags3.Controls.Add(Me.chkSavingTextDBLHeight)
        Me.tabFlags3.Controls.Add(Me.Label115)
        Me.tabFlags3.Controls.Add(Me.txtAdjustmentSavingText)
        Me.tabFlags3.Location = New System.Drawing.Point(4, 24)
        Me.tabFlags3.Name = "tabFlags3"
        Me.tabFlags3.Size = New System.Drawing.Size(834, 509)
        Me.tabFlags3.TabIndex = 3
        Me.tabFlags3.Text = "Flags 3"
        Me.tabFlags3.UseVisualStyleBackColor = True
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(419, 286)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(142, 22)
        Me.Label21.TabIndex = 204
        Me.Label21.Text = "QR Code:"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtFeedBackQRCode
        '
        Me.txtFeedBackQRCode.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtFeedBackQRCode.ClearIsBackSpace = False
        Me.txtFeedBackQRCode.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtFeedBackQRCode.Location = New System.Drawing.Point(567, 286)
        Me.txtFeedBackQRCode.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtFeedBackQRCode.MaxLength = 200
        Me.txtFeedBackQRCode.Name = "txtFeedBackQRCode"
        Me.txtFeedBackQRCode.PopUpTitle = ""
        Me.txtFeedBackQRCode.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtFeedBackQRCode.Size = New System.Drawing.Size(260, 23)
        Me.txtFeedBackQRCode.TabIndex = 203
        '
        'comShowTableInfo
        '
        Me.comShowTableInfo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comShowTableInfo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comShowTableInfo.FormattingEnabled = True
        Me.comShowTableInfo.Location = New System.Drawing.Point(567, 345)
        Me.comShowTableInfo.Name = "comShowTableInfo"
        Me.comShowTableInfo.Size = New System.Drawing.Size(206, 22)
        Me.comShowTableInfo.TabIndex = 200
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(399, 345)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(162, 21)
        Me.Label19.TabIndex = 199
        Me.Label19.Text = "Show Table Info On Plan:"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comEmailReceiptType
        '
        Me.comEmailReceiptType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comEmailReceiptType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comEmailReceiptType.FormattingEnabled = True
        Me.comEmailReceiptType.Location = New System.Drawing.Point(567, 317)
        Me.comEmailReceiptType.Name = "comEmailReceiptType"
        Me.comEmailReceiptType.Size = New System.Drawing.Size(260, 22)
        Me.comEmailReceiptType.TabIndex = 198
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(419, 317)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(142, 21)
        Me.Label11.TabIndex = 197
        Me.Label11.Text = "Email Receipts:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comWIFIManagement
        '
        Me.comWIFIManagement.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comWIFIManagement.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comWIFIManagement.FormattingEnabled = True
        Me.comWIFIManagement.Location = New System.Drawing.Point(197, 344)
        Me.comWIFIManagement.Name = "comWIFIManagement"
        Me.comWIFIManagement.Size = New System.Drawing.Size(186, 22)
        Me.comWIFIManagement.TabIndex = 190
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(12, 344)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(176, 21)
        Me.Label6.TabIndex = 189
        Me.Label6.Text = "WiFI Management:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comUnknownprinterGroup
        '
        Me.comUnknownprinterGroup.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comUnknownprinterGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comUnknownprinterGroup.FormattingEnabled = True
        Me.comUnknownprinterGroup.Location = New System.Drawing.Point(197, 316)
        Me.comUnknownprinterGroup.Name = "comUnknownprinterGroup"
        Me.comUnknownprinterGroup.Size = New System.Drawing.Size(186, 22)
        Me.comUnknownprinterGroup.TabIndex = 188
        '
        'Label242
        '
        Me.Label242.Location = New System.Drawing.Point(12, 317)
        Me.Label242.Name = "Label242"
        Me.Label242.Size = New System.Drawing.Size(176, 21)
        Me.Label242.TabIndex = 187
        Me.Label242.Text = "Unknown Printer Group:"
        Me.Label242.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comFeedBackSystem
        '
        Me.comFeedBackSystem.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comFeedBackSystem.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comFeedBackSystem.FormattingEnabled = True
        Me.comFeedBackSystem.Location = New System.Drawing.Point(197, 288)
        Me.comFeedBackSystem.Name = "comFeedBackSystem"
        Me.comFeedBackSystem.Size = New System.Drawing.Size(186, 22)
        Me.comFeedBackSystem.TabIndex = 186
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(12, 288)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(176, 21)
        Me.Label5.TabIndex = 185
        Me.Label5.Text = "Feedback System:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label278
        '
        Me.Label278.Location = New System.Drawing.Point(12, 259)
        Me.Label278.Name = "Label278"
        Me.Label278.Size = New System.Drawing.Size(176, 22)
        Me.Label278.TabIndex = 184
        Me.Label278.Text = "Your Server Text2:"
        Me.Label278.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtYourServerTextLine2
        '
        Me.txtYourServerTextLine2.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtYourServerTextLine2.ClearIsBackSpace = False
        Me.txtYourServerTextLine2.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtYourServerTextLine2.Location = New System.Drawing.Point(197, 259)
        Me.txtYourServerTextLine2.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtYourServerTextLine2.MaxLength = 30
        Me.txtYourServerTextLine2.Name = "txtYourServerTextLine2"
        Me.txtYourServerTextLine2.PopUpTitle = ""
        Me.txtYourServerTextLine2.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtYourServerTextLine2.Size = New System.Drawing.Size(230, 23)
        Me.txtYourServerTextLine2.TabIndex = 183
        '
        'Label267
        '
        Me.Label267.Location = New System.Drawing.Point(12, 232)
        Me.Label267.Name = "Label267"
        Me.Label267.Size = New System.Drawing.Size(176, 22)
        Me.Label267.TabIndex = 182
        Me.Label267.Text = "Your Server Text1:"
        Me.Label267.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtYourServerTextLine1
        '
        Me.txtYourServerTextLine1.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtYourServerTextLine1.ClearIsBackSpace = False
        Me.txtYourServerTextLine1.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtYourServerTextLine1.Location = New System.Drawing.Point(197, 232)
        Me.txtYourServerTextLine1.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtYourServerTextLine1.MaxLength = 30
        Me.txtYourServerTextLine1.Name = "txtYourServerTextLine1"
        Me.txtYourServerTextLine1.PopUpTitle = ""
        Me.txtYourServerTextLine1.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtYourServerTextLine1.Size = New System.Drawing.Size(230, 23)
        Me.txtYourServerTextLine1.TabIndex = 181
        '
        'Label222
        '
        Me.Label222.Location = New System.Drawing.Point(12, 205)
        Me.Label222.Name = "Label222"
        Me.Label222.Size = New System.Drawing.Size(176, 22)
        Me.Label222.TabIndex = 180
        Me.Label222.Text = "Store PostCode:"
        Me.Label222.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStorePostCode
        '
        Me.txtStorePostCode.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtStorePostCode.ClearIsBackSpace = False
        Me.txtStorePostCode.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtStorePostCode.Location = New System.Drawing.Point(197, 205)
        Me.txtStorePostCode.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtStorePostCode.MaxLength = 20
        Me.txtStorePostCode.Name = "txtStorePostCode"
        Me.txtStorePostCode.PopUpTitle = ""
        Me.txtStorePostCode.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtStorePostCode.Size = New System.Drawing.Size(230, 23)
        Me.txtStorePostCode.TabIndex = 179
        '
        'Label100
        '
        Me.Label100.Location = New System.Drawing.Point(12, 178)
        Me.Label100.Name = "Label100"
        Me.Label100.Size = New System.Drawing.Size(176, 22)
        Me.Label100.TabIndex = 178
        Me.Label100.Text = "Custom Totalizer 5:"
        Me.Label100.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCustomTotalizer5
        '
        Me.txtCustomTotalizer5.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCustomTotalizer5.ClearIsBackSpace = False
        Me.txtCustomTotalizer5.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtCustomTotalizer5.Location = New System.Drawing.Point(197, 178)
        Me.txtCustomTotalizer5.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtCustomTotalizer5.MaxLength = 30
        Me.txtCustomTotalizer5.Name = "txtCustomTotalizer5"
        Me.txtCustomTotalizer5.PopUpTitle = ""
        Me.txtCustomTotalizer5.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtCustomTotalizer5.Size = New System.Drawing.Size(230, 23)
        Me.txtCustomTotalizer5.TabIndex = 177
        '
        'Label99
        '
        Me.Label99.Location = New System.Drawing.Point(12, 151)
        Me.Label99.Name = "Label99"
        Me.Label99.Size = New System.Drawing.Size(176, 22)
        Me.Label99.TabIndex = 176
        Me.Label99.Text = "Custom Totalizer 4:"
        Me.Label99.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCustomTotalizer4
        '
        Me.txtCustomTotalizer4.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCustomTotalizer4.ClearIsBackSpace = False
        Me.txtCustomTotalizer4.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtCustomTotalizer4.Location = New System.Drawing.Point(197, 151)
        Me.txtCustomTotalizer4.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtCustomTotalizer4.MaxLength = 30
        Me.txtCustomTotalizer4.Name = "txtCustomTotalizer4"
        Me.txtCustomTotalizer4.PopUpTitle = ""
        Me.txtCustomTotalizer4.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtCustomTotalizer4.Size = New System.Drawing.Size(230, 23)
        Me.txtCustomTotalizer4.TabIndex = 175
        '
        'Label98
        '
        Me.Label98.Location = New System.Drawing.Point(12, 124)
        Me.Label98.Name = "Label98"
        Me.Label98.Size = New System.Drawing.Size(176, 22)
        Me.Label98.TabIndex = 174
        Me.Label98.Text = "Custom Totalizer 3:"
        Me.Label98.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCustomTotalizer3
        '
        Me.txtCustomTotalizer3.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCustomTotalizer3.ClearIsBackSpace = False
        Me.txtCustomTotalizer3.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtCustomTotalizer3.Location = New System.Drawing.Point(197, 124)
        Me.txtCustomTotalizer3.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtCustomTotalizer3.MaxLength = 30
        Me.txtCustomTotalizer3.Name = "txtCustomTotalizer3"
        Me.txtCustomTotalizer3.PopUpTitle = ""
        Me.txtCustomTotalizer3.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtCustomTotalizer3.Size = New System.Drawing.Size(230, 23)
        Me.txtCustomTotalizer3.TabIndex = 173
        '
        'Label96
        '
        Me.Label96.Location = New System.Drawing.Point(12, 95)
        Me.Label96.Name = "Label96"
        Me.Label96.Size = New System.Drawing.Size(176, 22)
        Me.Label96.TabIndex = 172
        Me.Label96.Text = "Custom Totalizer 2:"
        Me.Label96.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCustomTotalizer2
        '
        Me.txtCustomTotalizer2.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCustomTotalizer2.ClearIsBackSpace = False
        Me.txtCustomTotalizer2.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtCustomTotalizer2.Location = New System.Drawing.Point(197, 95)
        Me.txtCustomTotalizer2.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtCustomTotalizer2.MaxLength = 30
        Me.txtCustomTotalizer2.Name = "txtCustomTotalizer2"
        Me.txtCustomTotalizer2.PopUpTitle = ""
        Me.txtCustomTotalizer2.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtCustomTotalizer2.Size = New System.Drawing.Size(230, 23)
        Me.txtCustomTotalizer2.TabIndex = 171
        '
        'Label97
        '
        Me.Label97.Location = New System.Drawing.Point(12, 68)
        Me.Label97.Name = "Label97"
        Me.Label97.Size = New System.Drawing.Size(176, 22)
        Me.Label97.TabIndex = 170
        Me.Label97.Text = "Custom Totalizer 1:"
        Me.Label97.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCustomTotalizer1
        '
        Me.txtCustomTotalizer1.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCustomTotalizer1.ClearIsBackSpace = False
        Me.txtCustomTotalizer1.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtCustomTotalizer1.Location = New System.Drawing.Point(197, 68)
        Me.txtCustomTotalizer1.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtCustomTotalizer1.MaxLength = 30
        Me.txtCustomTotalizer1.Name = "txtCustomTotalizer1"
        Me.txtCustomTotalizer1.PopUpTitle = ""
        Me.txtCustomTotalizer1.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtCustomTotalizer1.Size = New System.Drawing.Size(230, 23)
        Me.txtCustomTotalizer1.TabIndex = 169
        '
        'Label116
        '
        Me.Label116.Location = New System.Drawing.Point(12, 41)
        Me.Label116.Name = "Label116"
        Me.Label116.Size = New System.Drawing.Size(176, 22)
        Me.Label116.TabIndex = 168
        Me.Label116.Text = "Gift Card Description:"
        Me.Label116.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtGiftCardDescription
        '
        Me.txtGiftCardDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtGiftCardDescription.ClearIsBackSpace = False
        Me.txtGiftCardDescription.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtGiftCardDescription.Location = New System.Drawing.Point(197, 41)
        Me.txtGiftCardDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtGiftCardDescription.MaxLength = 30
        Me.txtGiftCardDescription.Name = "txtGiftCardDescription"
        Me.txtGiftCardDescription.PopUpTitle = ""
        Me.txtGiftCardDescription.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtGiftCardDescription.Size = New System.Drawing.Size(230, 23)
        Me.txtGiftCardDescription.TabIndex = 167
        '
        'chkSavingTextBold
        '
        Me.chkSavingTextBold.AutoSize = True
        Me.chkSavingTextBold.Location = New System.Drawing.Point(620, 16)
        Me.chkSavingTextBold.Name = "chkSavingTextBold"
        Me.chkSavingTextBold.Size = New System.Drawing.Size(51, 19)
        Me.chkSavingTextBold.TabIndex = 166
        Me.chkSavingTextBold.Text = "Bold"
        Me.chkSavingTextBold.UseVisualStyleBackColor = True
        '
        'chkSavingTextDBLWidth
        '
        Me.chkSavingTextDBLWidth.AccessibleDescription = "  "
        Me.chkSavingTextDBLWidth.AutoSize = True
        Me.chkSavingTextDBLWidth.Location = New System.Drawing.Point(535, 16)
        Me.chkSavingTextDBLWidth.Name = "chkSavingTextDBLWidth"
        Me.chkSavingTextDBLWidth.Size = New System.Drawing.Size(79, 19)
        Me.chkSavingTextDBLWidth.TabIndex = 165
        Me.chkSavingTextDBLWidth.Text = "Dbl Width"
        Me.chkSavingTextDBLWidth.UseVisualStyleBackColor = True
        '
        'chkSavingTextDBLHeight
        '
        Me.chkSavingTextDBLHeight.AutoSize = True
        Me.chkSavingTextDBLHeight.Location = New System.Drawing.Point(442, 16)
        Me.chkSavingTextDBLHeight.Name = "chkSavingTextDBLHeight"
        Me.chkSavingTextDBLHeight.Size = New System.Drawing.Size(84, 19)
        Me.chkSavingTextDBLHeight.TabIndex = 164
        Me.chkSavingTextDBLHeight.Text = "Dbl Height"
        Me.chkSavingTextDBLHeight.UseVisualStyleBackColor = True
        '
        'Label115
        '
        Me.Label115.Location = New System.Drawing.Point(12, 13)
        Me.Label115.Name = "Label115"
        Me.Label115.Size = New System.Drawing.Size(176, 22)
        Me.Label115.TabIndex = 163
        Me.Label115.Text = "Adjustment Saving Text:"
        Me.Label115.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtAdjustmentSavingText
        '
        Me.txtAdjustmentSavingText.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtAdjustmentSavingText.ClearIsBackSpace = False
        Me.txtAdjustmentSavingText.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtAdjustmentSavingText.Location = New System.Drawing.Point(197, 14)
        Me.txtAdjustmentSavingText.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtAdjustmentSavingText.MaxLength = 30
        Me.txtAdjustmentSavingText.Name = "txtAdjustmentSavingText"
        Me.txtAdjustmentSavingText.PopUpTitle = ""
        Me.txtAdjustmentSavingText.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtAdjustmentSavingText.Size = New System.Drawing.Size(230, 23)
        Me.txtAdjustmentSavingText.TabIndex = 162
        '
        'tabFlags2
        '
        Me.tabFlags2.Controls.Add(Me.Label13)
        Me.tabFlags2.Controls.Add(Me.txtMaxBillNo)
        Me.tabFlags2.Controls.Add(Me.Label12)
        Me.tabFlags2.Controls.Add(Me.txtDialogTimeout)
        Me.tabFlags2.Controls.Add(Me.comEmbeddedBarCodeType)
        Me.tabFlags2.Controls.Add(Me.Label1)
        Me.tabFlags2.Controls.Add(Me.comZeroPricePriceLevel)
        Me.tabFlags2.Controls.Add(Me.Label7)
        Me.tabFlags2.Controls.Add(Me.comJournalDisplay)
        Me.tabFlags2.Controls.Add(Me.Label231)
        Me.tabFlags2.Controls.Add(Me.comKioskStartKeyboard)
        Me.tabFlags2.Controls.Add(Me.Label245)
        Me.tabFlags2.Controls.Add(Me.comKioskAdminKeyboard)
        Me.tabFlags2.Controls.Add(Me.Label223)
        Me.tabFlags2.Controls.Add(Me.comCashBackMediaNo)
        Me.tabFlags2.Controls.Add(Me.Label207)
        Me.tabFlags2.Controls.Add(Me.comReceiptTaxFormat)
        Me.tabFlags2.Controls.Add(Me.Label201)
        Me.tabFlags2.Controls.Add(Me.Label165)
        Me.tabFlags2.Controls.Add(Me.txtDelayEODHoursTolarance)
        Me.tabFlags2.Controls.Add(Me.Label164)
        Me.tabFlags2.Controls.Add(Me.txtSecondsAllowedForEC)
        Me.tabFlags2.Controls.Add(Me.Label157)
        Me.tabFlags2.Controls.Add(Me.txtBarcodePricePos)
        Me.tabFlags2.Controls.Add(Me.Label148)
        Me.tabFlags2.Controls.Add(Me.txtBusDateStartMin)
        Me.tabFlags2.Controls.Add(Me.Label147)
        Me.tabFlags2.Controls.Add(Me.txtBusDateStartHour)
        Me.tabFlags2.Controls.Add(Me.comDefaultTaxRate)
        Me.tabFlags2.Controls.Add(Me.Label140)
        Me.tabFlags2.Controls.Add(Me.Label133)
        Me.tabFlags2.Controls.Add(Me.txtCustomMasterError2)
        Me.tabFlags2.Controls.Add(Me.Label125)
        Me.tabFlags2.Controls.Add(Me.txtCustomMasterError1)
        Me.tabFlags2.Controls.Add(Me.comBatchReportToRunOnEOD)
        Me.tabFlags2.Controls.Add(Me.Label127)
        Me.tabFlags2.Controls.Add(Me.Label124)
        Me.tabFlags2.Controls.Add(Me.txtMaxTabNo)
        Me.tabFlags2.Controls.Add(Me.Label123)
        Me.tabFlags2.Controls.Add(Me.txtMaxTableNo)
        Me.tabFlags2.Controls.Add(Me.comWeight)
        Me.tabFlags2.Controls.Add(Me.Label122)
        Me.tabFlags2.Controls.Add(Me.comReportTimeZone)
        Me.tabFlags2.Controls.Add(Me.Label119)
        Me.tabFlags2.Controls.Add(Me.Label106)
        Me.tabFlags2.Controls.Add(Me.txtMaxCovers)
        Me.tabFlags2.Controls.Add(Me.Label95)
        Me.tabFlags2.Controls.Add(Me.txtTrackNumberDescription)
        Me.tabFlags2.Controls.Add(Me.comDefaultCardType)
        Me.tabFlags2.Controls.Add(Me.Label94)
        Me.tabFlags2.Controls.Add(Me.Label90)
        Me.tabFlags2.Controls.Add(Me.comTaxCalcSystem)
        Me.tabFlags2.Controls.Add(Me.comReceiptPrintFormat)
        Me.tabFlags2.Controls.Add(Me.Label88)
        Me.tabFlags2.Controls.Add(Me.Label87)
        Me.tabFlags2.Controls.Add(Me.txtStockQtyFlashMin)
        Me.tabFlags2.Controls.Add(Me.Label82)
        Me.tabFlags2.Controls.Add(Me.txtMaxMultiply)
        Me.tabFlags2.Controls.Add(Me.Label299)
        Me.tabFlags2.Controls.Add(Me.comMealDealModifier)
        Me.tabFlags2.Location = New System.Drawing.Point(4, 24)
        Me.tabFlags2.Name = "tabFlags2"
        Me.tabFlags2.Size = New System.Drawing.Size(834, 509)
        Me.tabFlags2.TabIndex = 11
        Me.tabFlags2.Text = "Flags 2"
        Me.tabFlags2.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(401, 442)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(155, 22)
        Me.Label13.TabIndex = 117
        Me.Label13.Text = "Max Bill No:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMaxBillNo
        '
        Me.txtMaxBillNo.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMaxBillNo.ClearIsBackSpace = False
        Me.txtMaxBillNo.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtMaxBillNo.Location = New System.Drawing.Point(562, 442)
        Me.txtMaxBillNo.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtMaxBillNo.Name = "txtMaxBillNo"
        Me.txtMaxBillNo.PopUpTitle = ""
        Me.txtMaxBillNo.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtMaxBillNo.Size = New System.Drawing.Size(119, 22)
        Me.txtMaxBillNo.TabIndex = 116
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(11, 414)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(173, 22)
        Me.Label12.TabIndex = 115
        Me.Label12.Text = "Dialog Timeout:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDialogTimeout
        '
        Me.txtDialogTimeout.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDialogTimeout.ClearIsBackSpace = False
        Me.txtDialogTimeout.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDialogTimeout.Location = New System.Drawing.Point(190, 414)
        Me.txtDialogTimeout.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtDialogTimeout.Name = "txtDialogTimeout"
        Me.txtDialogTimeout.PopUpTitle = ""
        Me.txtDialogTimeout.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtDialogTimeout.Size = New System.Drawing.Size(119, 22)
        Me.txtDialogTimeout.TabIndex = 114
        '
        'comEmbeddedBarCodeType
        '
        Me.comEmbeddedBarCodeType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comEmbeddedBarCodeType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comEmbeddedBarCodeType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comEmbeddedBarCodeType.FormattingEnabled = True
        Me.comEmbeddedBarCodeType.Location = New System.Drawing.Point(602, 161)
        Me.comEmbeddedBarCodeType.Name = "comEmbeddedBarCodeType"
        Me.comEmbeddedBarCodeType.Size = New System.Drawing.Size(212, 22)
        Me.comEmbeddedBarCodeType.TabIndex = 113
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(402, 161)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(194, 20)
        Me.Label1.TabIndex = 112
        Me.Label1.Text = "Barcode Value Type:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comZeroPricePriceLevel
        '
        Me.comZeroPricePriceLevel.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comZeroPricePriceLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comZeroPricePriceLevel.FormattingEnabled = True
        Me.comZeroPricePriceLevel.Location = New System.Drawing.Point(562, 414)
        Me.comZeroPricePriceLevel.Name = "comZeroPricePriceLevel"
        Me.comZeroPricePriceLevel.Size = New System.Drawing.Size(206, 22)
        Me.comZeroPricePriceLevel.TabIndex = 111
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(386, 414)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(174, 21)
        Me.Label7.TabIndex = 110
        Me.Label7.Text = "Price Level For Zero Price:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comJournalDisplay
        '
        Me.comJournalDisplay.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comJournalDisplay.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comJournalDisplay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comJournalDisplay.FormattingEnabled = True
        Me.comJournalDisplay.Location = New System.Drawing.Point(602, 325)
        Me.comJournalDisplay.Name = "comJournalDisplay"
        Me.comJournalDisplay.Size = New System.Drawing.Size(212, 22)
        Me.comJournalDisplay.TabIndex = 109
        '
        'Label231
        '
        Me.Label231.Location = New System.Drawing.Point(441, 325)
        Me.Label231.Name = "Label231"
        Me.Label231.Size = New System.Drawing.Size(155, 20)
        Me.Label231.TabIndex = 108
        Me.Label231.Text = "Journal Display:"
        Me.Label231.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKioskStartKeyboard
        '
        Me.comKioskStartKeyboard.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKioskStartKeyboard.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKioskStartKeyboard.FormattingEnabled = True
        Me.comKioskStartKeyboard.Location = New System.Drawing.Point(602, 297)
        Me.comKioskStartKeyboard.Name = "comKioskStartKeyboard"
        Me.comKioskStartKeyboard.Size = New System.Drawing.Size(177, 22)
        Me.comKioskStartKeyboard.TabIndex = 107
        '
        'Label245
        '
        Me.Label245.Location = New System.Drawing.Point(423, 297)
        Me.Label245.Name = "Label245"
        Me.Label245.Size = New System.Drawing.Size(177, 21)
        Me.Label245.TabIndex = 106
        Me.Label245.Text = "Kiosk Start Keyboard:"
        Me.Label245.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKioskAdminKeyboard
        '
        Me.comKioskAdminKeyboard.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKioskAdminKeyboard.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKioskAdminKeyboard.FormattingEnabled = True
        Me.comKioskAdminKeyboard.Location = New System.Drawing.Point(602, 273)
        Me.comKioskAdminKeyboard.Name = "comKioskAdminKeyboard"
        Me.comKioskAdminKeyboard.Size = New System.Drawing.Size(177, 22)
        Me.comKioskAdminKeyboard.TabIndex = 103
        '
        'Label223
        '
        Me.Label223.Location = New System.Drawing.Point(423, 273)
        Me.Label223.Name = "Label223"
        Me.Label223.Size = New System.Drawing.Size(177, 21)
        Me.Label223.TabIndex = 102
        Me.Label223.Text = "Kiosk Admin Keyboard:"
        Me.Label223.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCashBackMediaNo
        '
        Me.comCashBackMediaNo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCashBackMediaNo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCashBackMediaNo.FormattingEnabled = True
        Me.comCashBackMediaNo.Location = New System.Drawing.Point(602, 247)
        Me.comCashBackMediaNo.Name = "comCashBackMediaNo"
        Me.comCashBackMediaNo.Size = New System.Drawing.Size(177, 22)
        Me.comCashBackMediaNo.TabIndex = 99
        '
        'Label207
        '
        Me.Label207.Location = New System.Drawing.Point(423, 247)
        Me.Label207.Name = "Label207"
        Me.Label207.Size = New System.Drawing.Size(177, 21)
        Me.Label207.TabIndex = 98
        Me.Label207.Text = "CashBack Media No::"
        Me.Label207.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comReceiptTaxFormat
        '
        Me.comReceiptTaxFormat.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comReceiptTaxFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comReceiptTaxFormat.FormattingEnabled = True
        Me.comReceiptTaxFormat.Location = New System.Drawing.Point(602, 219)
        Me.comReceiptTaxFormat.Name = "comReceiptTaxFormat"
        Me.comReceiptTaxFormat.Size = New System.Drawing.Size(177, 22)
        Me.comReceiptTaxFormat.TabIndex = 97
        '
        'Label201
        '
        Me.Label201.Location = New System.Drawing.Point(423, 219)
        Me.Label201.Name = "Label201"
        Me.Label201.Size = New System.Drawing.Size(177, 21)
        Me.Label201.TabIndex = 96
        Me.Label201.Text = "Receipt Tax Format:"
        Me.Label201.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label165
        '
        Me.Label165.Location = New System.Drawing.Point(402, 106)
        Me.Label165.Name = "Label165"
        Me.Label165.Size = New System.Drawing.Size(194, 19)
        Me.Label165.TabIndex = 95
        Me.Label165.Text = "Delay EOD Until EOS Hours:"
        Me.Label165.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDelayEODHoursTolarance
        '
        Me.txtDelayEODHoursTolarance.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDelayEODHoursTolarance.ClearIsBackSpace = False
        Me.txtDelayEODHoursTolarance.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDelayEODHoursTolarance.Location = New System.Drawing.Point(602, 103)
        Me.txtDelayEODHoursTolarance.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtDelayEODHoursTolarance.MaxLength = 4
        Me.txtDelayEODHoursTolarance.Name = "txtDelayEODHoursTolarance"
        Me.txtDelayEODHoursTolarance.PopUpTitle = ""
        Me.txtDelayEODHoursTolarance.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtDelayEODHoursTolarance.Size = New System.Drawing.Size(119, 22)
        Me.txtDelayEODHoursTolarance.TabIndex = 94
        '
        'Label164
        '
        Me.Label164.Location = New System.Drawing.Point(347, 22)
        Me.Label164.Name = "Label164"
        Me.Label164.Size = New System.Drawing.Size(253, 22)
        Me.Label164.TabIndex = 93
        Me.Label164.Text = "Seconds Allowed To ErrorCorrect:"
        Me.Label164.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSecondsAllowedForEC
        '
        Me.txtSecondsAllowedForEC.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtSecondsAllowedForEC.ClearIsBackSpace = False
        Me.txtSecondsAllowedForEC.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtSecondsAllowedForEC.Location = New System.Drawing.Point(602, 22)
        Me.txtSecondsAllowedForEC.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtSecondsAllowedForEC.Name = "txtSecondsAllowedForEC"
        Me.txtSecondsAllowedForEC.PopUpTitle = ""
        Me.txtSecondsAllowedForEC.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtSecondsAllowedForEC.Size = New System.Drawing.Size(119, 22)
        Me.txtSecondsAllowedForEC.TabIndex = 92
        '
        'Label157
        '
        Me.Label157.Location = New System.Drawing.Point(402, 131)
        Me.Label157.Name = "Label157"
        Me.Label157.Size = New System.Drawing.Size(194, 21)
        Me.Label157.TabIndex = 91
        Me.Label157.Text = "Barcode Price/Weight At Position:"
        Me.Label157.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtBarcodePricePos
        '
        Me.txtBarcodePricePos.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtBarcodePricePos.ClearIsBackSpace = False
        Me.txtBarcodePricePos.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtBarcodePricePos.Location = New System.Drawing.Point(602, 131)
        Me.txtBarcodePricePos.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtBarcodePricePos.MaxLength = 4
        Me.txtBarcodePricePos.Name = "txtBarcodePricePos"
        Me.txtBarcodePricePos.PopUpTitle = ""
        Me.txtBarcodePricePos.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtBarcodePricePos.Size = New System.Drawing.Size(119, 22)
        Me.txtBarcodePricePos.TabIndex = 90
        '
        'Label148
        '
        Me.Label148.Location = New System.Drawing.Point(421, 75)
        Me.Label148.Name = "Label148"
        Me.Label148.Size = New System.Drawing.Size(175, 22)
        Me.Label148.TabIndex = 89
        Me.Label148.Text = "Business Day Start Minute:"
        Me.Label148.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtBusDateStartMin
        '
        Me.txtBusDateStartMin.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtBusDateStartMin.ClearIsBackSpace = False
        Me.txtBusDateStartMin.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtBusDateStartMin.Location = New System.Drawing.Point(602, 75)
        Me.txtBusDateStartMin.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtBusDateStartMin.MaxLength = 4
        Me.txtBusDateStartMin.Name = "txtBusDateStartMin"
        Me.txtBusDateStartMin.PopUpTitle = ""
        Me.txtBusDateStartMin.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtBusDateStartMin.Size = New System.Drawing.Size(119, 22)
        Me.txtBusDateStartMin.TabIndex = 88
        '
        'Label147
        '
        Me.Label147.Location = New System.Drawing.Point(421, 50)
        Me.Label147.Name = "Label147"
        Me.Label147.Size = New System.Drawing.Size(175, 22)
        Me.Label147.TabIndex = 87
        Me.Label147.Text = "Business Day Start Hour:"
        Me.Label147.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtBusDateStartHour
        '
        Me.txtBusDateStartHour.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtBusDateStartHour.ClearIsBackSpace = False
        Me.txtBusDateStartHour.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtBusDateStartHour.Location = New System.Drawing.Point(602, 50)
        Me.txtBusDateStartHour.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtBusDateStartHour.MaxLength = 4
        Me.txtBusDateStartHour.Name = "txtBusDateStartHour"
        Me.txtBusDateStartHour.PopUpTitle = ""
        Me.txtBusDateStartHour.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtBusDateStartHour.Size = New System.Drawing.Size(119, 22)
        Me.txtBusDateStartHour.TabIndex = 86
        '
        'comDefaultTaxRate
        '
        Me.comDefaultTaxRate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comDefaultTaxRate.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comDefaultTaxRate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comDefaultTaxRate.FormattingEnabled = True
        Me.comDefaultTaxRate.Location = New System.Drawing.Point(602, 189)
        Me.comDefaultTaxRate.Name = "comDefaultTaxRate"
        Me.comDefaultTaxRate.Size = New System.Drawing.Size(212, 22)
        Me.comDefaultTaxRate.TabIndex = 85
        '
        'Label140
        '
        Me.Label140.Location = New System.Drawing.Point(402, 189)
        Me.Label140.Name = "Label140"
        Me.Label140.Size = New System.Drawing.Size(194, 20)
        Me.Label140.TabIndex = 84
        Me.Label140.Text = "System Default Tax Rate:"
        Me.Label140.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label133
        '
        Me.Label133.Location = New System.Drawing.Point(12, 385)
        Me.Label133.Name = "Label133"
        Me.Label133.Size = New System.Drawing.Size(176, 22)
        Me.Label133.TabIndex = 83
        Me.Label133.Text = "Custom Master Error 2:"
        Me.Label133.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCustomMasterError2
        '
        Me.txtCustomMasterError2.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCustomMasterError2.ClearIsBackSpace = False
        Me.txtCustomMasterError2.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtCustomMasterError2.Location = New System.Drawing.Point(190, 385)
        Me.txtCustomMasterError2.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtCustomMasterError2.MaxLength = 150
        Me.txtCustomMasterError2.Name = "txtCustomMasterError2"
        Me.txtCustomMasterError2.PopUpTitle = ""
        Me.txtCustomMasterError2.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtCustomMasterError2.Size = New System.Drawing.Size(589, 22)
        Me.txtCustomMasterError2.TabIndex = 82
        '
        'Label125
        '
        Me.Label125.Location = New System.Drawing.Point(12, 357)
        Me.Label125.Name = "Label125"
        Me.Label125.Size = New System.Drawing.Size(176, 22)
        Me.Label125.TabIndex = 81
        Me.Label125.Text = "Custom Master Error 1:"
        Me.Label125.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCustomMasterError1
        '
        Me.txtCustomMasterError1.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCustomMasterError1.ClearIsBackSpace = False
        Me.txtCustomMasterError1.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtCustomMasterError1.Location = New System.Drawing.Point(190, 357)
        Me.txtCustomMasterError1.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtCustomMasterError1.MaxLength = 150
        Me.txtCustomMasterError1.Name = "txtCustomMasterError1"
        Me.txtCustomMasterError1.PopUpTitle = ""
        Me.txtCustomMasterError1.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtCustomMasterError1.Size = New System.Drawing.Size(589, 22)
        Me.txtCustomMasterError1.TabIndex = 80
        '
        'comBatchReportToRunOnEOD
        '
        Me.comBatchReportToRunOnEOD.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comBatchReportToRunOnEOD.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comBatchReportToRunOnEOD.FormattingEnabled = True
        Me.comBatchReportToRunOnEOD.Location = New System.Drawing.Point(190, 329)
        Me.comBatchReportToRunOnEOD.Name = "comBatchReportToRunOnEOD"
        Me.comBatchReportToRunOnEOD.Size = New System.Drawing.Size(245, 22)
        Me.comBatchReportToRunOnEOD.TabIndex = 79
        '
        'Label127
        '
        Me.Label127.Location = New System.Drawing.Point(11, 329)
        Me.Label127.Name = "Label127"
        Me.Label127.Size = New System.Drawing.Size(177, 21)
        Me.Label127.TabIndex = 78
        Me.Label127.Text = "Batch Report To Run On EOD:"
        Me.Label127.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label124
        '
        Me.Label124.Location = New System.Drawing.Point(87, 301)
        Me.Label124.Name = "Label124"
        Me.Label124.Size = New System.Drawing.Size(97, 22)
        Me.Label124.TabIndex = 46
        Me.Label124.Text = "Max Tab No:"
        Me.Label124.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMaxTabNo
        '
        Me.txtMaxTabNo.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMaxTabNo.ClearIsBackSpace = False
        Me.txtMaxTabNo.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtMaxTabNo.Location = New System.Drawing.Point(190, 301)
        Me.txtMaxTabNo.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtMaxTabNo.Name = "txtMaxTabNo"
        Me.txtMaxTabNo.PopUpTitle = ""
        Me.txtMaxTabNo.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtMaxTabNo.Size = New System.Drawing.Size(119, 22)
        Me.txtMaxTabNo.TabIndex = 45
        '
        'Label123
        '
        Me.Label123.Location = New System.Drawing.Point(90, 273)
        Me.Label123.Name = "Label123"
        Me.Label123.Size = New System.Drawing.Size(91, 22)
        Me.Label123.TabIndex = 44
        Me.Label123.Text = "Max Table No:"
        Me.Label123.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMaxTableNo
        '
        Me.txtMaxTableNo.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMaxTableNo.ClearIsBackSpace = False
        Me.txtMaxTableNo.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtMaxTableNo.Location = New System.Drawing.Point(190, 273)
        Me.txtMaxTableNo.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtMaxTableNo.Name = "txtMaxTableNo"
        Me.txtMaxTableNo.PopUpTitle = ""
        Me.txtMaxTableNo.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtMaxTableNo.Size = New System.Drawing.Size(119, 22)
        Me.txtMaxTableNo.TabIndex = 43
        '
        'comWeight
        '
        Me.comWeight.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comWeight.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comWeight.FormattingEnabled = True
        Me.comWeight.Location = New System.Drawing.Point(190, 246)
        Me.comWeight.Name = "comWeight"
        Me.comWeight.Size = New System.Drawing.Size(206, 22)
        Me.comWeight.TabIndex = 42
        '
        'Label122
        '
        Me.Label122.Location = New System.Drawing.Point(11, 246)
        Me.Label122.Name = "Label122"
        Me.Label122.Size = New System.Drawing.Size(177, 21)
        Me.Label122.TabIndex = 41
        Me.Label122.Text = "Weight:"
        Me.Label122.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comReportTimeZone
        '
        Me.comReportTimeZone.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comReportTimeZone.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comReportTimeZone.FormattingEnabled = True
        Me.comReportTimeZone.Location = New System.Drawing.Point(190, 218)
        Me.comReportTimeZone.Name = "comReportTimeZone"
        Me.comReportTimeZone.Size = New System.Drawing.Size(206, 22)
        Me.comReportTimeZone.TabIndex = 40
        '
        'Label119
        '
        Me.Label119.Location = New System.Drawing.Point(11, 218)
        Me.Label119.Name = "Label119"
        Me.Label119.Size = New System.Drawing.Size(177, 21)
        Me.Label119.TabIndex = 39
        Me.Label119.Text = "Report Time Zone:"
        Me.Label119.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label106
        '
        Me.Label106.Location = New System.Drawing.Point(8, 190)
        Me.Label106.Name = "Label106"
        Me.Label106.Size = New System.Drawing.Size(176, 22)
        Me.Label106.TabIndex = 38
        Me.Label106.Text = "Max Covers:"
        Me.Label106.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMaxCovers
        '
        Me.txtMaxCovers.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMaxCovers.ClearIsBackSpace = False
        Me.txtMaxCovers.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtMaxCovers.Location = New System.Drawing.Point(190, 190)
        Me.txtMaxCovers.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtMaxCovers.Name = "txtMaxCovers"
        Me.txtMaxCovers.PopUpTitle = ""
        Me.txtMaxCovers.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtMaxCovers.Size = New System.Drawing.Size(119, 22)
        Me.txtMaxCovers.TabIndex = 37
        '
        'Label95
        '
        Me.Label95.Location = New System.Drawing.Point(12, 162)
        Me.Label95.Name = "Label95"
        Me.Label95.Size = New System.Drawing.Size(176, 22)
        Me.Label95.TabIndex = 36
        Me.Label95.Text = "Track Number Description:"
        Me.Label95.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtTrackNumberDescription
        '
        Me.txtTrackNumberDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtTrackNumberDescription.ClearIsBackSpace = False
        Me.txtTrackNumberDescription.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtTrackNumberDescription.Location = New System.Drawing.Point(190, 162)
        Me.txtTrackNumberDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtTrackNumberDescription.MaxLength = 30
        Me.txtTrackNumberDescription.Name = "txtTrackNumberDescription"
        Me.txtTrackNumberDescription.PopUpTitle = ""
        Me.txtTrackNumberDescription.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtTrackNumberDescription.Size = New System.Drawing.Size(206, 22)
        Me.txtTrackNumberDescription.TabIndex = 35
        '
        'comDefaultCardType
        '
        Me.comDefaultCardType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comDefaultCardType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comDefaultCardType.FormattingEnabled = True
        Me.comDefaultCardType.Location = New System.Drawing.Point(190, 134)
        Me.comDefaultCardType.Name = "comDefaultCardType"
        Me.comDefaultCardType.Size = New System.Drawing.Size(206, 22)
        Me.comDefaultCardType.TabIndex = 34
        '
        'Label94
        '
        Me.Label94.Location = New System.Drawing.Point(41, 134)
        Me.Label94.Name = "Label94"
        Me.Label94.Size = New System.Drawing.Size(147, 21)
        Me.Label94.TabIndex = 33
        Me.Label94.Text = "Default Card Type:"
        Me.Label94.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label90
        '
        Me.Label90.Location = New System.Drawing.Point(11, 108)
        Me.Label90.Name = "Label90"
        Me.Label90.Size = New System.Drawing.Size(173, 20)
        Me.Label90.TabIndex = 32
        Me.Label90.Text = "Seating Area To Calc Tax On:"
        Me.Label90.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comTaxCalcSystem
        '
        Me.comTaxCalcSystem.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTaxCalcSystem.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTaxCalcSystem.FormattingEnabled = True
        Me.comTaxCalcSystem.Location = New System.Drawing.Point(190, 106)
        Me.comTaxCalcSystem.Name = "comTaxCalcSystem"
        Me.comTaxCalcSystem.Size = New System.Drawing.Size(206, 22)
        Me.comTaxCalcSystem.TabIndex = 31
        '
        'comReceiptPrintFormat
        '
        Me.comReceiptPrintFormat.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comReceiptPrintFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comReceiptPrintFormat.FormattingEnabled = True
        Me.comReceiptPrintFormat.Location = New System.Drawing.Point(190, 78)
        Me.comReceiptPrintFormat.Name = "comReceiptPrintFormat"
        Me.comReceiptPrintFormat.Size = New System.Drawing.Size(206, 22)
        Me.comReceiptPrintFormat.TabIndex = 28
        '
        'Label88
        '
        Me.Label88.Location = New System.Drawing.Point(11, 78)
        Me.Label88.Name = "Label88"
        Me.Label88.Size = New System.Drawing.Size(177, 21)
        Me.Label88.TabIndex = 27
        Me.Label88.Text = "Receipt Print Format:"
        Me.Label88.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label87
        '
        Me.Label87.Location = New System.Drawing.Point(39, 50)
        Me.Label87.Name = "Label87"
        Me.Label87.Size = New System.Drawing.Size(145, 22)
        Me.Label87.TabIndex = 7
        Me.Label87.Text = "Stock Qty Flash Min:"
        Me.Label87.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStockQtyFlashMin
        '
        Me.txtStockQtyFlashMin.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtStockQtyFlashMin.ClearIsBackSpace = False
        Me.txtStockQtyFlashMin.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtStockQtyFlashMin.Location = New System.Drawing.Point(190, 50)
        Me.txtStockQtyFlashMin.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtStockQtyFlashMin.Name = "txtStockQtyFlashMin"
        Me.txtStockQtyFlashMin.PopUpTitle = ""
        Me.txtStockQtyFlashMin.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtStockQtyFlashMin.Size = New System.Drawing.Size(119, 22)
        Me.txtStockQtyFlashMin.TabIndex = 6
        '
        'Label82
        '
        Me.Label82.Location = New System.Drawing.Point(8, 18)
        Me.Label82.Name = "Label82"
        Me.Label82.Size = New System.Drawing.Size(176, 22)
        Me.Label82.TabIndex = 3
        Me.Label82.Text = "Max Qty For Multiply:"
        Me.Label82.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMaxMultiply
        '
        Me.txtMaxMultiply.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMaxMultiply.ClearIsBackSpace = False
        Me.txtMaxMultiply.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtMaxMultiply.Location = New System.Drawing.Point(190, 18)
        Me.txtMaxMultiply.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtMaxMultiply.Name = "txtMaxMultiply"
        Me.txtMaxMultiply.PopUpTitle = ""
        Me.txtMaxMultiply.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtMaxMultiply.Size = New System.Drawing.Size(119, 22)
        Me.txtMaxMultiply.TabIndex = 2
        '
        'Label299
        '
        Me.Label299.Location = New System.Drawing.Point(11, 442)
        Me.Label299.Name = "Label299"
        Me.Label299.Size = New System.Drawing.Size(177, 21)
        Me.Label299.TabIndex = 118
        Me.Label299.Text = "Meal Deal Modifier:"
        Me.Label299.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comMealDealModifier
        '
        Me.comMealDealModifier.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comMealDealModifier.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comMealDealModifier.FormattingEnabled = True
        Me.comMealDealModifier.Location = New System.Drawing.Point(190, 442)
        Me.comMealDealModifier.Name = "comMealDealModifier"
        Me.comMealDealModifier.Size = New System.Drawing.Size(206, 22)
        Me.comMealDealModifier.TabIndex = 119
        '
        'tabFlags1
        '
        Me.tabFlags1.Controls.Add(Me.TreeGlobalFlags)
        Me.tabFlags1.Location = New System.Drawing.Point(4, 24)
        Me.tabFlags1.Name = "tabFlags1"
        Me.tabFlags1.Padding = New System.Windows.Forms.Padding(3)
        Me.tabFlags1.Size = New System.Drawing.Size(834, 509)
        Me.tabFlags1.TabIndex = 1
        Me.tabFlags1.Text = "Flags 1"
        Me.tabFlags1.UseVisualStyleBackColor = True
        '
        'TreeGlobalFlags
        '
        Me.TreeGlobalFlags.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TreeGlobalFlags.BackColor = System.Drawing.Color.White
        Me.TreeGlobalFlags.ColStartPosition = 100
        Me.TreeGlobalFlags.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawText
        Me.TreeGlobalFlags.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeGlobalFlags.ForeColor = System.Drawing.Color.Black
        Me.TreeGlobalFlags.FullRowSelect = True
        Me.TreeGlobalFlags.Location = New System.Drawing.Point(4, 4)
        Me.TreeGlobalFlags.Name = "TreeGlobalFlags"
        Me.TreeGlobalFlags.Size = New System.Drawing.Size(827, 498)
        Me.TreeGlobalFlags.TabIndex = 0
        Me.TreeGlobalFlags.ToggleChecks = False
        '
        'tabStockNet
        '
        Me.tabStockNet.Controls.Add(Me.btnAuthTill)
        Me.tabStockNet.Controls.Add(Me.Label240)
        Me.tabStockNet.Controls.Add(Me.txtWebOrdersTimeout)
        Me.tabStockNet.Controls.Add(Me.Label241)
        Me.tabStockNet.Controls.Add(Me.txtWebOrdersURL)
        Me.tabStockNet.Controls.Add(Me.btnPopulateURLS)
        Me.tabStockNet.Controls.Add(Me.Label179)
        Me.tabStockNet.Controls.Add(Me.txtFileImportServiceTimeout)
        Me.tabStockNet.Controls.Add(Me.Label178)
        Me.tabStockNet.Controls.Add(Me.txtEposDataImportTimeout)
        Me.tabStockNet.Controls.Add(Me.Label177)
        Me.tabStockNet.Controls.Add(Me.txtLoyaltyWebTimeout)
        Me.tabStockNet.Controls.Add(Me.Label163)
        Me.tabStockNet.Controls.Add(Me.txtTALocationCode)
        Me.tabStockNet.Controls.Add(Me.btnCheckWebServices)
        Me.tabStockNet.Controls.Add(Me.Label128)
        Me.tabStockNet.Controls.Add(Me.txtStockLinkDataBaseOwner)
        Me.tabStockNet.Controls.Add(Me.txtWebServicePassword)
        Me.tabStockNet.Controls.Add(Me.Label120)
        Me.tabStockNet.Controls.Add(Me.txtWebServiceUserName)
        Me.tabStockNet.Controls.Add(Me.Label121)
        Me.tabStockNet.Controls.Add(Me.Label118)
        Me.tabStockNet.Controls.Add(Me.txtStockLinkDataBasePass)
        Me.tabStockNet.Controls.Add(Me.Label117)
        Me.tabStockNet.Controls.Add(Me.txtStockLinkDataBaseUser)
        Me.tabStockNet.Controls.Add(Me.Label110)
        Me.tabStockNet.Controls.Add(Me.txtStockLinkLocationCode)
        Me.tabStockNet.Controls.Add(Me.Label93)
        Me.tabStockNet.Controls.Add(Me.txtFileImportURL)
        Me.tabStockNet.Controls.Add(Me.Label92)
        Me.tabStockNet.Controls.Add(Me.txtStockLinkDatabaseLocation)
        Me.tabStockNet.Controls.Add(Me.Label91)
        Me.tabStockNet.Controls.Add(Me.txtLoyMaxOffLineRedeem)
        Me.tabStockNet.Controls.Add(Me.Label86)
        Me.tabStockNet.Controls.Add(Me.txtSalesPostingURL)
        Me.tabStockNet.Controls.Add(Me.Label4)
        Me.tabStockNet.Controls.Add(Me.txtLocationCode)
        Me.tabStockNet.Controls.Add(Me.Label2)
        Me.tabStockNet.Controls.Add(Me.txtWebService)
        Me.tabStockNet.Controls.Add(Me.Label3)
        Me.tabStockNet.Controls.Add(Me.txtCompanyCode)
        Me.tabStockNet.Location = New System.Drawing.Point(4, 24)
        Me.tabStockNet.Name = "tabStockNet"
        Me.tabStockNet.Padding = New System.Windows.Forms.Padding(3)
        Me.tabStockNet.Size = New System.Drawing.Size(834, 509)
        Me.tabStockNet.TabIndex = 0
        Me.tabStockNet.Text = "StockNet"
        Me.tabStockNet.UseVisualStyleBackColor = True
        '
        'btnAuthTill
        '
        Me.btnAuthTill.BackColor = System.Drawing.Color.Transparent
        Me.btnAuthTill.DisableClick = False
        Me.btnAuthTill.Location = New System.Drawing.Point(620, 20)
        Me.btnAuthTill.Name = "btnAuthTill"
        Me.btnAuthTill.Size = New System.Drawing.Size(112, 22)
        Me.btnAuthTill.TabIndex = 104
        Me.btnAuthTill.Text = "Auth Till"
        Me.btnAuthTill.TextPosition = CustomControl.Theme.TextAlignment.Centre
        '
        'Label240
        '
        Me.Label240.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label240.Location = New System.Drawing.Point(654, 204)
        Me.Label240.Name = "Label240"
        Me.Label240.Size = New System.Drawing.Size(81, 22)
        Me.Label240.TabIndex = 103
        Me.Label240.Text = "Timeout (sec):"
        Me.Label240.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtWebOrdersTimeout
        '
        Me.txtWebOrdersTimeout.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtWebOrdersTimeout.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtWebOrdersTimeout.ClearIsBackSpace = False
        Me.txtWebOrdersTimeout.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtWebOrdersTimeout.Location = New System.Drawing.Point(741, 204)
        Me.txtWebOrdersTimeout.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtWebOrdersTimeout.MaxLength = 6
        Me.txtWebOrdersTimeout.Name = "txtWebOrdersTimeout"
        Me.txtWebOrdersTimeout.PopUpTitle = ""
        Me.txtWebOrdersTimeout.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtWebOrdersTimeout.Size = New System.Drawing.Size(87, 22)
        Me.txtWebOrdersTimeout.TabIndex = 102
        '
        'Label241
        '
        Me.Label241.Location = New System.Drawing.Point(35, 205)
        Me.Label241.Name = "Label241"
        Me.Label241.Size = New System.Drawing.Size(176, 20)
        Me.Label241.TabIndex = 101
        Me.Label241.Text = "WebOrders Web Service URL:"
        Me.Label241.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtWebOrdersURL
        '
        Me.txtWebOrdersURL.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtWebOrdersURL.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtWebOrdersURL.ClearIsBackSpace = False
        Me.txtWebOrdersURL.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtWebOrdersURL.Location = New System.Drawing.Point(217, 205)
        Me.txtWebOrdersURL.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtWebOrdersURL.Name = "txtWebOrdersURL"
        Me.txtWebOrdersURL.PopUpTitle = ""
        Me.txtWebOrdersURL.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtWebOrdersURL.Size = New System.Drawing.Size(431, 22)
        Me.txtWebOrdersURL.TabIndex = 100
        '
        'btnPopulateURLS
        '
        Me.btnPopulateURLS.BackColor = System.Drawing.Color.Transparent
        Me.btnPopulateURLS.DisableClick = False
        Me.btnPopulateURLS.Location = New System.Drawing.Point(495, 20)
        Me.btnPopulateURLS.Name = "btnPopulateURLS"
        Me.btnPopulateURLS.Size = New System.Drawing.Size(112, 22)
        Me.btnPopulateURLS.TabIndex = 99
        Me.btnPopulateURLS.Text = "Populate URLS"
        Me.btnPopulateURLS.TextPosition = CustomControl.Theme.TextAlignment.Centre
        '
        'Label179
        '
        Me.Label179.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label179.Location = New System.Drawing.Point(654, 173)
        Me.Label179.Name = "Label179"
        Me.Label179.Size = New System.Drawing.Size(81, 22)
        Me.Label179.TabIndex = 90
        Me.Label179.Text = "Timeout (sec):"
        Me.Label179.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtFileImportServiceTimeout
        '
        Me.txtFileImportServiceTimeout.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFileImportServiceTimeout.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtFileImportServiceTimeout.ClearIsBackSpace = False
        Me.txtFileImportServiceTimeout.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtFileImportServiceTimeout.Location = New System.Drawing.Point(741, 173)
        Me.txtFileImportServiceTimeout.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtFileImportServiceTimeout.MaxLength = 6
        Me.txtFileImportServiceTimeout.Name = "txtFileImportServiceTimeout"
        Me.txtFileImportServiceTimeout.PopUpTitle = ""
        Me.txtFileImportServiceTimeout.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtFileImportServiceTimeout.Size = New System.Drawing.Size(87, 22)
        Me.txtFileImportServiceTimeout.TabIndex = 89
        '
        'Label178
        '
        Me.Label178.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label178.Location = New System.Drawing.Point(654, 145)
        Me.Label178.Name = "Label178"
        Me.Label178.Size = New System.Drawing.Size(81, 22)
        Me.Label178.TabIndex = 88
        Me.Label178.Text = "Timeout (sec):"
        Me.Label178.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtEposDataImportTimeout
        '
        Me.txtEposDataImportTimeout.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtEposDataImportTimeout.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtEposDataImportTimeout.ClearIsBackSpace = False
        Me.txtEposDataImportTimeout.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtEposDataImportTimeout.Location = New System.Drawing.Point(741, 145)
        Me.txtEposDataImportTimeout.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtEposDataImportTimeout.MaxLength = 6
        Me.txtEposDataImportTimeout.Name = "txtEposDataImportTimeout"
        Me.txtEposDataImportTimeout.PopUpTitle = ""
        Me.txtEposDataImportTimeout.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtEposDataImportTimeout.Size = New System.Drawing.Size(87, 22)
        Me.txtEposDataImportTimeout.TabIndex = 87
        '
        'Label177
        '
        Me.Label177.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label177.Location = New System.Drawing.Point(654, 117)
        Me.Label177.Name = "Label177"
        Me.Label177.Size = New System.Drawing.Size(81, 22)
        Me.Label177.TabIndex = 86
        Me.Label177.Text = "Timeout (sec):"
        Me.Label177.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtLoyaltyWebTimeout
        '
        Me.txtLoyaltyWebTimeout.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLoyaltyWebTimeout.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtLoyaltyWebTimeout.ClearIsBackSpace = False
        Me.txtLoyaltyWebTimeout.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtLoyaltyWebTimeout.Location = New System.Drawing.Point(741, 117)
        Me.txtLoyaltyWebTimeout.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtLoyaltyWebTimeout.MaxLength = 6
        Me.txtLoyaltyWebTimeout.Name = "txtLoyaltyWebTimeout"
        Me.txtLoyaltyWebTimeout.PopUpTitle = ""
        Me.txtLoyaltyWebTimeout.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtLoyaltyWebTimeout.Size = New System.Drawing.Size(87, 22)
        Me.txtLoyaltyWebTimeout.TabIndex = 85
        '
        'Label163
        '
        Me.Label163.Location = New System.Drawing.Point(359, 348)
        Me.Label163.Name = "Label163"
        Me.Label163.Size = New System.Drawing.Size(110, 20)
        Me.Label163.TabIndex = 82
        Me.Label163.Text = "TA Location Code:"
        Me.Label163.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtTALocationCode
        '
        Me.txtTALocationCode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTALocationCode.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtTALocationCode.ClearIsBackSpace = False
        Me.txtTALocationCode.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtTALocationCode.Location = New System.Drawing.Point(479, 346)
        Me.txtTALocationCode.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtTALocationCode.Name = "txtTALocationCode"
        Me.txtTALocationCode.PopUpTitle = ""
        Me.txtTALocationCode.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtTALocationCode.Size = New System.Drawing.Size(349, 22)
        Me.txtTALocationCode.TabIndex = 81
        '
        'btnCheckWebServices
        '
        Me.btnCheckWebServices.BackColor = System.Drawing.Color.Transparent
        Me.btnCheckWebServices.DisableClick = False
        Me.btnCheckWebServices.Location = New System.Drawing.Point(350, 20)
        Me.btnCheckWebServices.Name = "btnCheckWebServices"
        Me.btnCheckWebServices.Size = New System.Drawing.Size(135, 22)
        Me.btnCheckWebServices.TabIndex = 80
        Me.btnCheckWebServices.Text = "Check Web Services"
        Me.btnCheckWebServices.TextPosition = CustomControl.Theme.TextAlignment.Centre
        '
        'Label128
        '
        Me.Label128.Location = New System.Drawing.Point(35, 317)
        Me.Label128.Name = "Label128"
        Me.Label128.Size = New System.Drawing.Size(176, 22)
        Me.Label128.TabIndex = 79
        Me.Label128.Text = "StockLink Database Owner:"
        Me.Label128.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStockLinkDataBaseOwner
        '
        Me.txtStockLinkDataBaseOwner.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtStockLinkDataBaseOwner.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtStockLinkDataBaseOwner.ClearIsBackSpace = False
        Me.txtStockLinkDataBaseOwner.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtStockLinkDataBaseOwner.Location = New System.Drawing.Point(217, 317)
        Me.txtStockLinkDataBaseOwner.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtStockLinkDataBaseOwner.MaxLength = 60
        Me.txtStockLinkDataBaseOwner.Name = "txtStockLinkDataBaseOwner"
        Me.txtStockLinkDataBaseOwner.PopUpTitle = ""
        Me.txtStockLinkDataBaseOwner.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtStockLinkDataBaseOwner.Size = New System.Drawing.Size(611, 22)
        Me.txtStockLinkDataBaseOwner.TabIndex = 78
        '
        'txtWebServicePassword
        '
        Me.txtWebServicePassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtWebServicePassword.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtWebServicePassword.ClearIsBackSpace = False
        Me.txtWebServicePassword.ISPassword = True
        Me.txtWebServicePassword.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtWebServicePassword.Location = New System.Drawing.Point(530, 82)
        Me.txtWebServicePassword.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtWebServicePassword.MaxLength = 30
        Me.txtWebServicePassword.Name = "txtWebServicePassword"
        Me.txtWebServicePassword.PopUpTitle = ""
        Me.txtWebServicePassword.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtWebServicePassword.Size = New System.Drawing.Size(298, 22)
        Me.txtWebServicePassword.TabIndex = 77
        '
        'Label120
        '
        Me.Label120.Location = New System.Drawing.Point(364, 82)
        Me.Label120.Name = "Label120"
        Me.Label120.Size = New System.Drawing.Size(159, 22)
        Me.Label120.TabIndex = 76
        Me.Label120.Text = "WebService Password:"
        Me.Label120.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtWebServiceUserName
        '
        Me.txtWebServiceUserName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtWebServiceUserName.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtWebServiceUserName.ClearIsBackSpace = False
        Me.txtWebServiceUserName.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtWebServiceUserName.Location = New System.Drawing.Point(530, 56)
        Me.txtWebServiceUserName.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtWebServiceUserName.MaxLength = 30
        Me.txtWebServiceUserName.Name = "txtWebServiceUserName"
        Me.txtWebServiceUserName.PopUpTitle = ""
        Me.txtWebServiceUserName.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtWebServiceUserName.Size = New System.Drawing.Size(298, 22)
        Me.txtWebServiceUserName.TabIndex = 75
        '
        'Label121
        '
        Me.Label121.Location = New System.Drawing.Point(364, 56)
        Me.Label121.Name = "Label121"
        Me.Label121.Size = New System.Drawing.Size(159, 22)
        Me.Label121.TabIndex = 74
        Me.Label121.Text = "WebService UserName:"
        Me.Label121.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label118
        '
        Me.Label118.Location = New System.Drawing.Point(35, 289)
        Me.Label118.Name = "Label118"
        Me.Label118.Size = New System.Drawing.Size(176, 22)
        Me.Label118.TabIndex = 23
        Me.Label118.Text = "StockLink Database Password:"
        Me.Label118.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStockLinkDataBasePass
        '
        Me.txtStockLinkDataBasePass.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtStockLinkDataBasePass.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtStockLinkDataBasePass.ClearIsBackSpace = False
        Me.txtStockLinkDataBasePass.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtStockLinkDataBasePass.Location = New System.Drawing.Point(217, 289)
        Me.txtStockLinkDataBasePass.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtStockLinkDataBasePass.MaxLength = 60
        Me.txtStockLinkDataBasePass.Name = "txtStockLinkDataBasePass"
        Me.txtStockLinkDataBasePass.PopUpTitle = ""
        Me.txtStockLinkDataBasePass.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtStockLinkDataBasePass.Size = New System.Drawing.Size(611, 22)
        Me.txtStockLinkDataBasePass.TabIndex = 22
        '
        'Label117
        '
        Me.Label117.Location = New System.Drawing.Point(35, 261)
        Me.Label117.Name = "Label117"
        Me.Label117.Size = New System.Drawing.Size(176, 22)
        Me.Label117.TabIndex = 21
        Me.Label117.Text = "StockLink Database User:"
        Me.Label117.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStockLinkDataBaseUser
        '
        Me.txtStockLinkDataBaseUser.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtStockLinkDataBaseUser.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtStockLinkDataBaseUser.ClearIsBackSpace = False
        Me.txtStockLinkDataBaseUser.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtStockLinkDataBaseUser.Location = New System.Drawing.Point(217, 261)
        Me.txtStockLinkDataBaseUser.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtStockLinkDataBaseUser.MaxLength = 60
        Me.txtStockLinkDataBaseUser.Name = "txtStockLinkDataBaseUser"
        Me.txtStockLinkDataBaseUser.PopUpTitle = ""
        Me.txtStockLinkDataBaseUser.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtStockLinkDataBaseUser.Size = New System.Drawing.Size(611, 22)
        Me.txtStockLinkDataBaseUser.TabIndex = 20
        '
        'Label110
        '
        Me.Label110.Location = New System.Drawing.Point(35, 348)
        Me.Label110.Name = "Label110"
        Me.Label110.Size = New System.Drawing.Size(176, 20)
        Me.Label110.TabIndex = 17
        Me.Label110.Text = "StockLink Location Code:"
        Me.Label110.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStockLinkLocationCode
        '
        Me.txtStockLinkLocationCode.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtStockLinkLocationCode.ClearIsBackSpace = False
        Me.txtStockLinkLocationCode.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtStockLinkLocationCode.Location = New System.Drawing.Point(217, 346)
        Me.txtStockLinkLocationCode.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtStockLinkLocationCode.Name = "txtStockLinkLocationCode"
        Me.txtStockLinkLocationCode.PopUpTitle = ""
        Me.txtStockLinkLocationCode.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtStockLinkLocationCode.Size = New System.Drawing.Size(127, 22)
        Me.txtStockLinkLocationCode.TabIndex = 16
        '
        'Label93
        '
        Me.Label93.Location = New System.Drawing.Point(35, 174)
        Me.Label93.Name = "Label93"
        Me.Label93.Size = New System.Drawing.Size(176, 22)
        Me.Label93.TabIndex = 13
        Me.Label93.Text = "File Import URL:"
        Me.Label93.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtFileImportURL
        '
        Me.txtFileImportURL.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFileImportURL.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtFileImportURL.ClearIsBackSpace = False
        Me.txtFileImportURL.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtFileImportURL.Location = New System.Drawing.Point(217, 174)
        Me.txtFileImportURL.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtFileImportURL.Name = "txtFileImportURL"
        Me.txtFileImportURL.PopUpTitle = ""
        Me.txtFileImportURL.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtFileImportURL.Size = New System.Drawing.Size(431, 22)
        Me.txtFileImportURL.TabIndex = 12
        '
        'Label92
        '
        Me.Label92.Location = New System.Drawing.Point(35, 233)
        Me.Label92.Name = "Label92"
        Me.Label92.Size = New System.Drawing.Size(176, 22)
        Me.Label92.TabIndex = 11
        Me.Label92.Text = "StockLink Database:"
        Me.Label92.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStockLinkDatabaseLocation
        '
        Me.txtStockLinkDatabaseLocation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtStockLinkDatabaseLocation.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtStockLinkDatabaseLocation.ClearIsBackSpace = False
        Me.txtStockLinkDatabaseLocation.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtStockLinkDatabaseLocation.Location = New System.Drawing.Point(217, 233)
        Me.txtStockLinkDatabaseLocation.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtStockLinkDatabaseLocation.MaxLength = 60
        Me.txtStockLinkDatabaseLocation.Name = "txtStockLinkDatabaseLocation"
        Me.txtStockLinkDatabaseLocation.PopUpTitle = ""
        Me.txtStockLinkDatabaseLocation.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtStockLinkDatabaseLocation.Size = New System.Drawing.Size(611, 22)
        Me.txtStockLinkDatabaseLocation.TabIndex = 10
        '
        'Label91
        '
        Me.Label91.Location = New System.Drawing.Point(8, 86)
        Me.Label91.Name = "Label91"
        Me.Label91.Size = New System.Drawing.Size(203, 20)
        Me.Label91.TabIndex = 9
        Me.Label91.Text = "OffLine Loyalty MAX Redeem Val:"
        Me.Label91.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtLoyMaxOffLineRedeem
        '
        Me.txtLoyMaxOffLineRedeem.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtLoyMaxOffLineRedeem.ClearIsBackSpace = False
        Me.txtLoyMaxOffLineRedeem.DecimalPlaces = 2
        Me.txtLoyMaxOffLineRedeem.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtLoyMaxOffLineRedeem.Location = New System.Drawing.Point(217, 84)
        Me.txtLoyMaxOffLineRedeem.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtLoyMaxOffLineRedeem.Name = "txtLoyMaxOffLineRedeem"
        Me.txtLoyMaxOffLineRedeem.PopUpTitle = ""
        Me.txtLoyMaxOffLineRedeem.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtLoyMaxOffLineRedeem.Size = New System.Drawing.Size(127, 22)
        Me.txtLoyMaxOffLineRedeem.TabIndex = 8
        '
        'Label86
        '
        Me.Label86.Location = New System.Drawing.Point(35, 146)
        Me.Label86.Name = "Label86"
        Me.Label86.Size = New System.Drawing.Size(176, 22)
        Me.Label86.TabIndex = 7
        Me.Label86.Text = "Sales Posting URL:"
        Me.Label86.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSalesPostingURL
        '
        Me.txtSalesPostingURL.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSalesPostingURL.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtSalesPostingURL.ClearIsBackSpace = False
        Me.txtSalesPostingURL.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtSalesPostingURL.Location = New System.Drawing.Point(217, 146)
        Me.txtSalesPostingURL.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtSalesPostingURL.Name = "txtSalesPostingURL"
        Me.txtSalesPostingURL.PopUpTitle = ""
        Me.txtSalesPostingURL.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtSalesPostingURL.Size = New System.Drawing.Size(431, 22)
        Me.txtSalesPostingURL.TabIndex = 6
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(35, 58)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(176, 20)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "StockNet Location Code:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtLocationCode
        '
        Me.txtLocationCode.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtLocationCode.ClearIsBackSpace = False
        Me.txtLocationCode.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtLocationCode.Location = New System.Drawing.Point(217, 56)
        Me.txtLocationCode.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtLocationCode.Name = "txtLocationCode"
        Me.txtLocationCode.PopUpTitle = ""
        Me.txtLocationCode.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtLocationCode.Size = New System.Drawing.Size(127, 22)
        Me.txtLocationCode.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(35, 118)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(176, 20)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Loyalty Web Service URL:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtWebService
        '
        Me.txtWebService.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtWebService.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtWebService.ClearIsBackSpace = False
        Me.txtWebService.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtWebService.Location = New System.Drawing.Point(217, 118)
        Me.txtWebService.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtWebService.Name = "txtWebService"
        Me.txtWebService.PopUpTitle = ""
        Me.txtWebService.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtWebService.Size = New System.Drawing.Size(431, 22)
        Me.txtWebService.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(35, 20)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(176, 22)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Company Code:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCompanyCode
        '
        Me.txtCompanyCode.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCompanyCode.ClearIsBackSpace = False
        Me.txtCompanyCode.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtCompanyCode.Location = New System.Drawing.Point(217, 20)
        Me.txtCompanyCode.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtCompanyCode.Name = "txtCompanyCode"
        Me.txtCompanyCode.PopUpTitle = ""
        Me.txtCompanyCode.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtCompanyCode.Size = New System.Drawing.Size(127, 22)
        Me.txtCompanyCode.TabIndex = 0
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.tabStockNet)
        Me.TabControl1.Controls.Add(Me.tabFlags1)
        Me.TabControl1.Controls.Add(Me.tabFlags2)
        Me.TabControl1.Controls.Add(Me.tabFlags3)
        Me.TabControl1.Controls.Add(Me.tabFlags4)
        Me.TabControl1.Controls.Add(Me.tabDefaultColours)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.tabWebOrders)
        Me.TabControl1.Location = New System.Drawing.Point(6, 38)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(842, 537)
        Me.TabControl1.TabIndex = 43
        '
        'tabFlags4
        '
        Me.tabFlags4.Controls.Add(Me.comNonRoomSalesSiteId)
        Me.tabFlags4.Controls.Add(Me.Label24)
        Me.tabFlags4.Controls.Add(Me.comAllergenAndDietarySuitabilityMethod)
        Me.tabFlags4.Controls.Add(Me.Label23)
        Me.tabFlags4.Controls.Add(Me.Label22)
        Me.tabFlags4.Controls.Add(Me.txtDontUseDepositsAfterDays)
        Me.tabFlags4.Controls.Add(Me.Label20)
        Me.tabFlags4.Controls.Add(Me.txtPullProgramDays)
        Me.tabFlags4.Location = New System.Drawing.Point(4, 24)
        Me.tabFlags4.Name = "tabFlags4"
        Me.tabFlags4.Size = New System.Drawing.Size(834, 509)
        Me.tabFlags4.TabIndex = 25
        Me.tabFlags4.Text = "Flags 4"
        Me.tabFlags4.UseVisualStyleBackColor = True
        '
        'comNonRoomSalesSiteId
        '
        Me.comNonRoomSalesSiteId.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comNonRoomSalesSiteId.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comNonRoomSalesSiteId.FormattingEnabled = True
        Me.comNonRoomSalesSiteId.Location = New System.Drawing.Point(279, 97)
        Me.comNonRoomSalesSiteId.Name = "comNonRoomSalesSiteId"
        Me.comNonRoomSalesSiteId.Size = New System.Drawing.Size(268, 22)
        Me.comNonRoomSalesSiteId.TabIndex = 214
        '
        'Label24
        '
        Me.Label24.Location = New System.Drawing.Point(12, 97)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(258, 21)
        Me.Label24.TabIndex = 213
        Me.Label24.Text = "Send Non Rooms Sales Site Id:"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comAllergenAndDietarySuitabilityMethod
        '
        Me.comAllergenAndDietarySuitabilityMethod.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comAllergenAndDietarySuitabilityMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comAllergenAndDietarySuitabilityMethod.FormattingEnabled = True
        Me.comAllergenAndDietarySuitabilityMethod.Location = New System.Drawing.Point(279, 69)
        Me.comAllergenAndDietarySuitabilityMethod.Name = "comAllergenAndDietarySuitabilityMethod"
        Me.comAllergenAndDietarySuitabilityMethod.Size = New System.Drawing.Size(268, 22)
        Me.comAllergenAndDietarySuitabilityMethod.TabIndex = 212
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(12, 69)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(258, 21)
        Me.Label23.TabIndex = 211
        Me.Label23.Text = "Allergen And Dietary Suitability:"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(12, 44)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(258, 22)
        Me.Label22.TabIndex = 210
        Me.Label22.Text = "Dont use deposits after X days of party date"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDontUseDepositsAfterDays
        '
        Me.txtDontUseDepositsAfterDays.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDontUseDepositsAfterDays.ClearIsBackSpace = False
        Me.txtDontUseDepositsAfterDays.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDontUseDepositsAfterDays.Location = New System.Drawing.Point(279, 44)
        Me.txtDontUseDepositsAfterDays.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtDontUseDepositsAfterDays.Name = "txtDontUseDepositsAfterDays"
        Me.txtDontUseDepositsAfterDays.PopUpTitle = ""
        Me.txtDontUseDepositsAfterDays.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtDontUseDepositsAfterDays.Size = New System.Drawing.Size(119, 22)
        Me.txtDontUseDepositsAfterDays.TabIndex = 209
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(12, 16)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(258, 22)
        Me.Label20.TabIndex = 208
        Me.Label20.Text = "Pull Program When Offline For x Days:"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPullProgramDays
        '
        Me.txtPullProgramDays.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtPullProgramDays.ClearIsBackSpace = False
        Me.txtPullProgramDays.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtPullProgramDays.Location = New System.Drawing.Point(279, 16)
        Me.txtPullProgramDays.LookFeel = CustomControl.InputBox.enumLookAndFeel.Regular
        Me.txtPullProgramDays.Name = "txtPullProgramDays"
        Me.txtPullProgramDays.PopUpTitle = ""
        Me.txtPullProgramDays.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtPullProgramDays.Size = New System.Drawing.Size(119, 22)
        Me.txtPullProgramDays.TabIndex = 207
        '
        'frmGlobalFlags
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(860, 620)
        Me.Controls.Add(Me.TabControl1)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmGlobalFlags"
        Me.OKButtonVisible = True
        Me.Title = "Global System Flags"
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.tabWebOrders.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.tabDefaultColours.ResumeLayout(False)
        Me.tabFlags3.ResumeLayout(False)
        Me.tabFlags3.PerformLayout()
        Me.tabFlags2.ResumeLayout(False)
        Me.tabFlags1.ResumeLayout(False)
        Me.tabStockNet.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.tabFlags4.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
