Partial Class frmConfig
    Inherits PosLink.frmProgramBase

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.txtSalesModeTimeOut = New CustomControl.InputBox()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.btnFindVlans = New CustomControl.fsButton()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.comPosMode = New CustomControl.ComboBoxEx()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.comInterface = New CustomControl.ComboBoxEx()
        Me.chkMasterTerminal = New System.Windows.Forms.CheckBox()
        Me.txtDefaultPaymentScreenPage = New CustomControl.InputBox()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.comTablePlanScreenSaverLevel = New CustomControl.ComboBoxEx()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.txtDefaultFunctionBarPage = New CustomControl.InputBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.comQSRBottomKeyboard = New CustomControl.ComboBoxEx()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.comQSRTopKeyboard = New CustomControl.ComboBoxEx()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.comSeatAreas = New CustomControl.ComboBoxEx()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.comNetwork = New CustomControl.ComboBoxEx()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.comFloorPlanSignOn = New CustomControl.ComboBoxEx()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.comPriceLevel = New CustomControl.ComboBoxEx()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.comKeybLevel = New CustomControl.ComboBoxEx()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtVLan = New CustomControl.InputBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtTimeOut = New CustomControl.InputBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.comLocation = New CustomControl.ComboBoxEx()
        Me.lblReceiptPrinter = New System.Windows.Forms.Label()
        Me.comReceiptPrinter = New CustomControl.ComboBoxEx()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.comTillModel = New CustomControl.ComboBoxEx()
        Me.txtDescription = New CustomControl.InputBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtEcrNo = New CustomControl.InputBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.txtNextBusDate = New System.Windows.Forms.Label()
        Me.txtBusDate = New CustomControl.InputBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.KPFlags = New CustomControl.FlagsControl()
        Me.TabPage8 = New System.Windows.Forms.TabPage()
        Me.KVFlags = New CustomControl.FlagsControl()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.Flags1 = New CustomControl.FlagsControl()
        Me.TabPage10 = New System.Windows.Forms.TabPage()
        Me.Flags2 = New CustomControl.FlagsControl()
        Me.TabPage9 = New System.Windows.Forms.TabPage()
        Me.txtMasterConnectionTimeout = New CustomControl.InputBox()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.comRoomsSiteID = New CustomControl.ComboBoxEx()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.txtKioskTableNo = New CustomControl.InputBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.comScreenSaver = New CustomControl.ComboBoxEx()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtScreenSaverTimeoutSeconds = New CustomControl.InputBox()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.comMainMenuStyle = New CustomControl.ComboBoxEx()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.txtLocalAppFileName = New CustomControl.InputBox()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.txtPepperTerminalCode = New CustomControl.InputBox()
        Me.txtMasterConnectionRetrys = New CustomControl.InputBox()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.comRearLCDDisplayType = New CustomControl.ComboBoxEx()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.comKeyGap = New CustomControl.ComboBoxEx()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.chkWindowsScreenSaverEnabled = New System.Windows.Forms.CheckBox()
        Me.chkHandHeldQtrScreen = New System.Windows.Forms.CheckBox()
        Me.comClerkLogonLoadsPlan = New CustomControl.ComboBoxEx()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.comCompulsoryTables = New CustomControl.ComboBoxEx()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.comClerkLogoffAfterSale = New CustomControl.ComboBoxEx()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.comButtonStyle = New CustomControl.ComboBoxEx()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.tabFlags4 = New System.Windows.Forms.TabPage()
        Me.Flags3 = New CustomControl.FlagsControl()
        Me.TabPage7 = New System.Windows.Forms.TabPage()
        Me.comDefaultEFTDevice = New CustomControl.ComboBoxEx()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.txtOciusAccountNo = New CustomControl.InputBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.txtOciusUserID = New CustomControl.InputBox()
        Me.txtOciusAccountID = New CustomControl.InputBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.txtOciusUserPin = New CustomControl.InputBox()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.chkOverrideGlobalFlagsReceiptSettings = New System.Windows.Forms.CheckBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtHeaderText5 = New CustomControl.InputBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtHeaderText4 = New CustomControl.InputBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtHeaderText3 = New CustomControl.InputBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.txtHeaderText2 = New CustomControl.InputBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.txtHeaderText1 = New CustomControl.InputBox()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.lblThisIP = New System.Windows.Forms.Label()
        Me.txtBillManagerEFTReleaseTimeout = New CustomControl.InputBox()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.txtBillManagerRetrys = New CustomControl.InputBox()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.comBillManagerClerkType = New CustomControl.ComboBoxEx()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.txtBillManagerIP = New CustomControl.InputBox()
        Me.txtBillMgrPortNo = New CustomControl.InputBox()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.txtBillManagerTimeOutSec = New CustomControl.InputBox()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.comEFTBillSystem = New CustomControl.ComboBoxEx()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.comBillManagerCashMedia = New CustomControl.ComboBoxEx()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.comBillManagerReceiptPrinter = New CustomControl.ComboBoxEx()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.comBillManagerEFTMedia = New CustomControl.ComboBoxEx()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabPage11 = New System.Windows.Forms.TabPage()
        Me.comRearScreenJournalFontSize = New CustomControl.ComboBoxEx()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.comSubTotalFontSize = New CustomControl.ComboBoxEx()
        Me.Label105 = New System.Windows.Forms.Label()
        Me.comKeyTextFontSize = New CustomControl.ComboBoxEx()
        Me.Label58 = New System.Windows.Forms.Label()
        Me.comheaderFontSize = New CustomControl.ComboBoxEx()
        Me.Label69 = New System.Windows.Forms.Label()
        Me.comJournalFontSize = New CustomControl.ComboBoxEx()
        Me.Label64 = New System.Windows.Forms.Label()
        Me.comFontSize = New CustomControl.ComboBoxEx()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage8.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.TabPage10.SuspendLayout()
        Me.TabPage9.SuspendLayout()
        Me.tabFlags4.SuspendLayout()
        Me.TabPage7.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.TabPage11.SuspendLayout()
        Me.SuspendLayout()
        'TabControl1
        Me.TabControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage8)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Controls.Add(Me.TabPage10)
        Me.TabControl1.Controls.Add(Me.TabPage9)
        Me.TabControl1.Controls.Add(Me.tabFlags4)
        Me.TabControl1.Controls.Add(Me.TabPage7)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage6)
        Me.TabControl1.Controls.Add(Me.TabPage11)
        Me.TabControl1.Location = New System.Drawing.Point(6, 38)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(743, 420)
        Me.TabControl1.TabIndex = 9
        'TabPage1
        Me.TabPage1.Controls.Add(Me.txtSalesModeTimeOut)
        Me.TabPage1.Controls.Add(Me.Label56)
        Me.TabPage1.Controls.Add(Me.btnFindVlans)
        Me.TabPage1.Controls.Add(Me.Label22)
        Me.TabPage1.Controls.Add(Me.comPosMode)
        Me.TabPage1.Controls.Add(Me.Label6)
        Me.TabPage1.Controls.Add(Me.comInterface)
        Me.TabPage1.Controls.Add(Me.chkMasterTerminal)
        Me.TabPage1.Controls.Add(Me.txtDefaultPaymentScreenPage)
        Me.TabPage1.Controls.Add(Me.Label52)
        Me.TabPage1.Controls.Add(Me.comTablePlanScreenSaverLevel)
        Me.TabPage1.Controls.Add(Me.Label34)
        Me.TabPage1.Controls.Add(Me.txtDefaultFunctionBarPage)
        Me.TabPage1.Controls.Add(Me.Label27)
        Me.TabPage1.Controls.Add(Me.GroupBox2)
        Me.TabPage1.Controls.Add(Me.comSeatAreas)
        Me.TabPage1.Controls.Add(Me.Label21)
        Me.TabPage1.Controls.Add(Me.Label8)
        Me.TabPage1.Controls.Add(Me.comNetwork)
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Controls.Add(Me.txtVLan)
        Me.TabPage1.Controls.Add(Me.Label16)
        Me.TabPage1.Controls.Add(Me.txtTimeOut)
        Me.TabPage1.Controls.Add(Me.Label15)
        Me.TabPage1.Controls.Add(Me.Label7)
        Me.TabPage1.Controls.Add(Me.comLocation)
        Me.TabPage1.Controls.Add(Me.lblReceiptPrinter)
        Me.TabPage1.Controls.Add(Me.comReceiptPrinter)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.comTillModel)
        Me.TabPage1.Controls.Add(Me.txtDescription)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.txtEcrNo)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Location = New System.Drawing.Point(4, 24)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(735, 392)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "This Terminal"
        Me.TabPage1.UseVisualStyleBackColor = True
        'txtSalesModeTimeOut
        Me.txtSalesModeTimeOut.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtSalesModeTimeOut.ClearIsBackSpace = False
        Me.txtSalesModeTimeOut.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtSalesModeTimeOut.Location = New System.Drawing.Point(151, 231)
        Me.txtSalesModeTimeOut.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtSalesModeTimeOut.Name = "txtSalesModeTimeOut"
        Me.txtSalesModeTimeOut.PopUpTitle = ""
        Me.txtSalesModeTimeOut.PopupType = CustomControl.InputBox.MaskOptions.Numbers_Only
        Me.txtSalesModeTimeOut.Size = New System.Drawing.Size(96, 22)
        Me.txtSalesModeTimeOut.TabIndex = 82
        'Label56
        Me.Label56.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label56.Location = New System.Drawing.Point(8, 231)
        Me.Label56.Name = "Label56"
        Me.Label56.Size = New System.Drawing.Size(137, 23)
        Me.Label56.TabIndex = 81
        Me.Label56.Text = "SalesMode TimeOut:"
        Me.Label56.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'btnFindVlans
        Me.btnFindVlans.BackColor = System.Drawing.Color.Transparent
        Me.btnFindVlans.DisableClick = False
        Me.btnFindVlans.Location = New System.Drawing.Point(253, 174)
        Me.btnFindVlans.Name = "btnFindVlans"
        Me.btnFindVlans.Size = New System.Drawing.Size(75, 51)
        Me.btnFindVlans.TabIndex = 80
        Me.btnFindVlans.Text = "Find Vlans"
        Me.btnFindVlans.TextPosition = CustomControl.Theme.TextAlignment.Center
        'Label22
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(304, 175)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(201, 21)
        Me.Label22.TabIndex = 79
        Me.Label22.Text = "Pos Mode:"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comPosMode
        Me.comPosMode.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comPosMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comPosMode.FormattingEnabled = True
        Me.comPosMode.Location = New System.Drawing.Point(511, 174)
        Me.comPosMode.Name = "comPosMode"
        Me.comPosMode.Size = New System.Drawing.Size(208, 22)
        Me.comPosMode.TabIndex = 78
        Me.comPosMode.Tag = "1"
        'Label6
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(304, 93)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(201, 21)
        Me.Label6.TabIndex = 77
        Me.Label6.Text = "Interface:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comInterface
        Me.comInterface.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comInterface.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comInterface.FormattingEnabled = True
        Me.comInterface.Location = New System.Drawing.Point(511, 92)
        Me.comInterface.Name = "comInterface"
        Me.comInterface.Size = New System.Drawing.Size(208, 22)
        Me.comInterface.TabIndex = 76
        Me.comInterface.Tag = "1"
        'chkMasterTerminal
        Me.chkMasterTerminal.AutoSize = True
        Me.chkMasterTerminal.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkMasterTerminal.Location = New System.Drawing.Point(29, 150)
        Me.chkMasterTerminal.Name = "chkMasterTerminal"
        Me.chkMasterTerminal.Size = New System.Drawing.Size(157, 19)
        Me.chkMasterTerminal.TabIndex = 75
        Me.chkMasterTerminal.Text = "This Is Master Terminal:"
        Me.chkMasterTerminal.UseVisualStyleBackColor = True
        'txtDefaultPaymentScreenPage
        Me.txtDefaultPaymentScreenPage.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDefaultPaymentScreenPage.ClearIsBackSpace = False
        Me.txtDefaultPaymentScreenPage.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDefaultPaymentScreenPage.Location = New System.Drawing.Point(512, 230)
        Me.txtDefaultPaymentScreenPage.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtDefaultPaymentScreenPage.Name = "txtDefaultPaymentScreenPage"
        Me.txtDefaultPaymentScreenPage.PopUpTitle = ""
        Me.txtDefaultPaymentScreenPage.PopupType = CustomControl.InputBox.MaskOptions.Numbers_Only
        Me.txtDefaultPaymentScreenPage.Size = New System.Drawing.Size(107, 22)
        Me.txtDefaultPaymentScreenPage.TabIndex = 74
        'Label52
        Me.Label52.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label52.Location = New System.Drawing.Point(304, 230)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(201, 23)
        Me.Label52.TabIndex = 73
        Me.Label52.Text = "Default Payment Screen Page:"
        Me.Label52.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comTablePlanScreenSaverLevel
        Me.comTablePlanScreenSaverLevel.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTablePlanScreenSaverLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTablePlanScreenSaverLevel.FormattingEnabled = True
        Me.comTablePlanScreenSaverLevel.Location = New System.Drawing.Point(512, 202)
        Me.comTablePlanScreenSaverLevel.Name = "comTablePlanScreenSaverLevel"
        Me.comTablePlanScreenSaverLevel.Size = New System.Drawing.Size(207, 22)
        Me.comTablePlanScreenSaverLevel.TabIndex = 67
        'Label34
        Me.Label34.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label34.Location = New System.Drawing.Point(304, 203)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(201, 21)
        Me.Label34.TabIndex = 66
        Me.Label34.Text = "Floor Plan Screen Saver Level:"
        Me.Label34.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtDefaultFunctionBarPage
        Me.txtDefaultFunctionBarPage.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDefaultFunctionBarPage.ClearIsBackSpace = False
        Me.txtDefaultFunctionBarPage.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDefaultFunctionBarPage.Location = New System.Drawing.Point(511, 120)
        Me.txtDefaultFunctionBarPage.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtDefaultFunctionBarPage.Name = "txtDefaultFunctionBarPage"
        Me.txtDefaultFunctionBarPage.PopUpTitle = ""
        Me.txtDefaultFunctionBarPage.PopupType = CustomControl.InputBox.MaskOptions.Numbers_Only
        Me.txtDefaultFunctionBarPage.Size = New System.Drawing.Size(107, 22)
        Me.txtDefaultFunctionBarPage.TabIndex = 65
        'Label27
        Me.Label27.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label27.Location = New System.Drawing.Point(304, 120)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(201, 23)
        Me.Label27.TabIndex = 64
        Me.Label27.Text = "Default Function Bar Page:"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'GroupBox2
        Me.GroupBox2.Controls.Add(Me.comQSRBottomKeyboard)
        Me.GroupBox2.Controls.Add(Me.Label24)
        Me.GroupBox2.Controls.Add(Me.comQSRTopKeyboard)
        Me.GroupBox2.Controls.Add(Me.Label23)
        Me.GroupBox2.Location = New System.Drawing.Point(389, 265)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(339, 112)
        Me.GroupBox2.TabIndex = 61
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Quick Service Boot Defaults"
        'comQSRBottomKeyboard
        Me.comQSRBottomKeyboard.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comQSRBottomKeyboard.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comQSRBottomKeyboard.FormattingEnabled = True
        Me.comQSRBottomKeyboard.Location = New System.Drawing.Point(123, 55)
        Me.comQSRBottomKeyboard.Name = "comQSRBottomKeyboard"
        Me.comQSRBottomKeyboard.Size = New System.Drawing.Size(206, 22)
        Me.comQSRBottomKeyboard.TabIndex = 64
        'Label24
        Me.Label24.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.Location = New System.Drawing.Point(10, 56)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(107, 21)
        Me.Label24.TabIndex = 63
        Me.Label24.Text = "Bottom Keyboard:"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comQSRTopKeyboard
        Me.comQSRTopKeyboard.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comQSRTopKeyboard.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comQSRTopKeyboard.FormattingEnabled = True
        Me.comQSRTopKeyboard.Location = New System.Drawing.Point(123, 26)
        Me.comQSRTopKeyboard.Name = "comQSRTopKeyboard"
        Me.comQSRTopKeyboard.Size = New System.Drawing.Size(206, 22)
        Me.comQSRTopKeyboard.TabIndex = 62
        'Label23
        Me.Label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(10, 27)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(107, 21)
        Me.Label23.TabIndex = 61
        Me.Label23.Text = "Top Keyboard:"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comSeatAreas
        Me.comSeatAreas.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comSeatAreas.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comSeatAreas.FormattingEnabled = True
        Me.comSeatAreas.Location = New System.Drawing.Point(511, 38)
        Me.comSeatAreas.Name = "comSeatAreas"
        Me.comSeatAreas.Size = New System.Drawing.Size(207, 22)
        Me.comSeatAreas.TabIndex = 56
        'Label21
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(351, 39)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(154, 21)
        Me.Label21.TabIndex = 55
        Me.Label21.Text = "Default Seating Area:"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'Label8
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(304, 66)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(201, 21)
        Me.Label8.TabIndex = 54
        Me.Label8.Text = "Network:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comNetwork
        Me.comNetwork.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comNetwork.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comNetwork.FormattingEnabled = True
        Me.comNetwork.Location = New System.Drawing.Point(511, 65)
        Me.comNetwork.Name = "comNetwork"
        Me.comNetwork.Size = New System.Drawing.Size(207, 22)
        Me.comNetwork.TabIndex = 53
        Me.comNetwork.Tag = "1"
        'GroupBox1
        Me.GroupBox1.Controls.Add(Me.comFloorPlanSignOn)
        Me.GroupBox1.Controls.Add(Me.Label14)
        Me.GroupBox1.Controls.Add(Me.comPriceLevel)
        Me.GroupBox1.Controls.Add(Me.Label12)
        Me.GroupBox1.Controls.Add(Me.comKeybLevel)
        Me.GroupBox1.Controls.Add(Me.Label13)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 265)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(371, 112)
        Me.GroupBox1.TabIndex = 52
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Bootup Defaults - Clerk Settings Can Override These"
        'comFloorPlanSignOn
        Me.comFloorPlanSignOn.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comFloorPlanSignOn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comFloorPlanSignOn.FormattingEnabled = True
        Me.comFloorPlanSignOn.Location = New System.Drawing.Point(157, 82)
        Me.comFloorPlanSignOn.Name = "comFloorPlanSignOn"
        Me.comFloorPlanSignOn.Size = New System.Drawing.Size(206, 22)
        Me.comFloorPlanSignOn.TabIndex = 53
        'Label14
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(3, 83)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(148, 21)
        Me.Label14.TabIndex = 52
        Me.Label14.Text = "Default Floor Plan Level:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comPriceLevel
        Me.comPriceLevel.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comPriceLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comPriceLevel.FormattingEnabled = True
        Me.comPriceLevel.Location = New System.Drawing.Point(157, 54)
        Me.comPriceLevel.Name = "comPriceLevel"
        Me.comPriceLevel.Size = New System.Drawing.Size(206, 22)
        Me.comPriceLevel.TabIndex = 51
        'Label12
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(11, 55)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(140, 21)
        Me.Label12.TabIndex = 50
        Me.Label12.Text = "Default Price Level:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comKeybLevel
        Me.comKeybLevel.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKeybLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKeybLevel.FormattingEnabled = True
        Me.comKeybLevel.Location = New System.Drawing.Point(157, 26)
        Me.comKeybLevel.Name = "comKeybLevel"
        Me.comKeybLevel.Size = New System.Drawing.Size(206, 22)
        Me.comKeybLevel.TabIndex = 49
        'Label13
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(14, 27)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(137, 21)
        Me.Label13.TabIndex = 48
        Me.Label13.Text = "Default Keyboard Level:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtVLan
        Me.txtVLan.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtVLan.ClearIsBackSpace = False
        Me.txtVLan.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtVLan.Location = New System.Drawing.Point(151, 175)
        Me.txtVLan.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtVLan.Name = "txtVLan"
        Me.txtVLan.PopUpTitle = ""
        Me.txtVLan.PopupType = CustomControl.InputBox.MaskOptions.Numbers_Only
        Me.txtVLan.Size = New System.Drawing.Size(96, 22)
        Me.txtVLan.TabIndex = 51
        'Label16
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(8, 174)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(137, 23)
        Me.Label16.TabIndex = 50
        Me.Label16.Text = "vLan No:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtTimeOut
        Me.txtTimeOut.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtTimeOut.ClearIsBackSpace = False
        Me.txtTimeOut.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtTimeOut.Location = New System.Drawing.Point(151, 203)
        Me.txtTimeOut.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtTimeOut.Name = "txtTimeOut"
        Me.txtTimeOut.PopUpTitle = ""
        Me.txtTimeOut.PopupType = CustomControl.InputBox.MaskOptions.Numbers_Only
        Me.txtTimeOut.Size = New System.Drawing.Size(96, 22)
        Me.txtTimeOut.TabIndex = 49
        'Label15
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(8, 203)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(137, 23)
        Me.Label15.TabIndex = 48
        Me.Label15.Text = "Clerk TimeOut:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'Label7
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(11, 122)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(106, 21)
        Me.Label7.TabIndex = 41
        Me.Label7.Text = "IRC Location:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comLocation
        Me.comLocation.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comLocation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comLocation.FormattingEnabled = True
        Me.comLocation.Location = New System.Drawing.Point(123, 121)
        Me.comLocation.Name = "comLocation"
        Me.comLocation.Size = New System.Drawing.Size(148, 22)
        Me.comLocation.TabIndex = 40
        Me.comLocation.Tag = "1"
        'lblReceiptPrinter
        Me.lblReceiptPrinter.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReceiptPrinter.Location = New System.Drawing.Point(11, 93)
        Me.lblReceiptPrinter.Name = "lblReceiptPrinter"
        Me.lblReceiptPrinter.Size = New System.Drawing.Size(106, 21)
        Me.lblReceiptPrinter.TabIndex = 26
        Me.lblReceiptPrinter.Text = "Receipt Printer:"
        Me.lblReceiptPrinter.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comReceiptPrinter
        Me.comReceiptPrinter.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comReceiptPrinter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comReceiptPrinter.FormattingEnabled = True
        Me.comReceiptPrinter.Location = New System.Drawing.Point(123, 93)
        Me.comReceiptPrinter.Name = "comReceiptPrinter"
        Me.comReceiptPrinter.Size = New System.Drawing.Size(148, 22)
        Me.comReceiptPrinter.TabIndex = 25
        Me.comReceiptPrinter.Tag = "1"
        'Label5
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(11, 66)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(106, 21)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Till Model:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comTillModel
        Me.comTillModel.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTillModel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTillModel.FormattingEnabled = True
        Me.comTillModel.Location = New System.Drawing.Point(123, 65)
        Me.comTillModel.Name = "comTillModel"
        Me.comTillModel.Size = New System.Drawing.Size(148, 22)
        Me.comTillModel.TabIndex = 8
        'txtDescription
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.ClearIsBackSpace = False
        Me.txtDescription.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDescription.Location = New System.Drawing.Point(123, 37)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopUpTitle = ""
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.Alphanumeric_Only
        Me.txtDescription.Size = New System.Drawing.Size(226, 22)
        Me.txtDescription.TabIndex = 7
        'Label2
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(11, 37)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(106, 23)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Description:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtEcrNo
        Me.txtEcrNo.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtEcrNo.ClearIsBackSpace = False
        Me.txtEcrNo.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtEcrNo.Location = New System.Drawing.Point(123, 12)
        Me.txtEcrNo.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtEcrNo.Name = "txtEcrNo"
        Me.txtEcrNo.PopUpTitle = ""
        Me.txtEcrNo.PopupType = CustomControl.InputBox.MaskOptions.Numbers_Only
        Me.txtEcrNo.Size = New System.Drawing.Size(93, 22)
        Me.txtEcrNo.TabIndex = 5
        'Label3
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(11, 12)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(106, 23)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "ECR Number:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'TabPage2
        Me.TabPage2.Controls.Add(Me.txtNextBusDate)
        Me.TabPage2.Controls.Add(Me.txtBusDate)
        Me.TabPage2.Controls.Add(Me.Label4)
        Me.TabPage2.Location = New System.Drawing.Point(4, 24)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(732, 384)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Business Dates"
        Me.TabPage2.UseVisualStyleBackColor = True
        'txtNextBusDate
        Me.txtNextBusDate.Location = New System.Drawing.Point(49, 97)
        Me.txtNextBusDate.Name = "txtNextBusDate"
        Me.txtNextBusDate.Size = New System.Drawing.Size(383, 23)
        Me.txtNextBusDate.TabIndex = 12
        Me.txtNextBusDate.Text = "Current Business Date:"
        Me.txtNextBusDate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'txtBusDate
        Me.txtBusDate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBusDate.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtBusDate.ClearIsBackSpace = False
        Me.txtBusDate.ISReadonly = True
        Me.txtBusDate.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtBusDate.Location = New System.Drawing.Point(188, 42)
        Me.txtBusDate.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtBusDate.Name = "txtBusDate"
        Me.txtBusDate.PopUpTitle = ""
        Me.txtBusDate.PopupType = CustomControl.InputBox.MaskOptions.Date_Mask
        Me.txtBusDate.Size = New System.Drawing.Size(269, 24)
        Me.txtBusDate.TabIndex = 11
        'Label4
        Me.Label4.Location = New System.Drawing.Point(11, 43)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(171, 23)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Current Business Date:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'TabPage4
        Me.TabPage4.Controls.Add(Me.KPFlags)
        Me.TabPage4.Location = New System.Drawing.Point(4, 24)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(732, 384)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Enabled Kp's"
        Me.TabPage4.UseVisualStyleBackColor = True
        'KPFlags
        Me.KPFlags.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.KPFlags.Flag = CType(0, Long)
        Me.KPFlags.Location = New System.Drawing.Point(3, 3)
        Me.KPFlags.Name = "KPFlags"
        Me.KPFlags.SingleColMode = False
        Me.KPFlags.Size = New System.Drawing.Size(729, 382)
        Me.KPFlags.TabIndex = 1
        'TabPage8
        Me.TabPage8.Controls.Add(Me.KVFlags)
        Me.TabPage8.Location = New System.Drawing.Point(4, 24)
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.Size = New System.Drawing.Size(732, 384)
        Me.TabPage8.TabIndex = 7
        Me.TabPage8.Text = "Enabled KV's"
        Me.TabPage8.UseVisualStyleBackColor = True
        'KVFlags
        Me.KVFlags.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.KVFlags.Flag = CType(0, Long)
        Me.KVFlags.Location = New System.Drawing.Point(3, 3)
        Me.KVFlags.Name = "KVFlags"
        Me.KVFlags.SingleColMode = False
        Me.KVFlags.Size = New System.Drawing.Size(729, 382)
        Me.KVFlags.TabIndex = 2
        'TabPage5
        Me.TabPage5.Controls.Add(Me.Flags1)
        Me.TabPage5.Location = New System.Drawing.Point(4, 24)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(732, 384)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Flags 1"
        Me.TabPage5.UseVisualStyleBackColor = True
        'Flags1
        Me.Flags1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Flags1.Flag = CType(0, Long)
        Me.Flags1.Location = New System.Drawing.Point(3, 3)
        Me.Flags1.Name = "Flags1"
        Me.Flags1.SingleColMode = False
        Me.Flags1.Size = New System.Drawing.Size(729, 382)
        Me.Flags1.TabIndex = 0
        'TabPage10
        Me.TabPage10.Controls.Add(Me.Flags2)
        Me.TabPage10.Location = New System.Drawing.Point(4, 24)
        Me.TabPage10.Name = "TabPage10"
        Me.TabPage10.Size = New System.Drawing.Size(732, 384)
        Me.TabPage10.TabIndex = 9
        Me.TabPage10.Text = "Flags 2"
        Me.TabPage10.UseVisualStyleBackColor = True
        'Flags2
        Me.Flags2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Flags2.Flag = CType(0, Long)
        Me.Flags2.Location = New System.Drawing.Point(3, 3)
        Me.Flags2.Name = "Flags2"
        Me.Flags2.SingleColMode = False
        Me.Flags2.Size = New System.Drawing.Size(726, 372)
        Me.Flags2.TabIndex = 1
        'TabPage9
        Me.TabPage9.Controls.Add(Me.txtMasterConnectionTimeout)
        Me.TabPage9.Controls.Add(Me.Label54)
        Me.TabPage9.Controls.Add(Me.comRoomsSiteID)
        Me.TabPage9.Controls.Add(Me.Label48)
        Me.TabPage9.Controls.Add(Me.txtKioskTableNo)
        Me.TabPage9.Controls.Add(Me.Label33)
        Me.TabPage9.Controls.Add(Me.comScreenSaver)
        Me.TabPage9.Controls.Add(Me.Label11)
        Me.TabPage9.Controls.Add(Me.txtScreenSaverTimeoutSeconds)
        Me.TabPage9.Controls.Add(Me.Label47)
        Me.TabPage9.Controls.Add(Me.Label46)
        Me.TabPage9.Controls.Add(Me.comMainMenuStyle)
        Me.TabPage9.Controls.Add(Me.Label43)
        Me.TabPage9.Controls.Add(Me.txtLocalAppFileName)
        Me.TabPage9.Controls.Add(Me.Label40)
        Me.TabPage9.Controls.Add(Me.txtPepperTerminalCode)
        Me.TabPage9.Controls.Add(Me.txtMasterConnectionRetrys)
        Me.TabPage9.Controls.Add(Me.Label38)
        Me.TabPage9.Controls.Add(Me.comRearLCDDisplayType)
        Me.TabPage9.Controls.Add(Me.Label36)
        Me.TabPage9.Controls.Add(Me.comKeyGap)
        Me.TabPage9.Controls.Add(Me.Label25)
        Me.TabPage9.Controls.Add(Me.chkWindowsScreenSaverEnabled)
        Me.TabPage9.Controls.Add(Me.chkHandHeldQtrScreen)
        Me.TabPage9.Controls.Add(Me.comClerkLogonLoadsPlan)
        Me.TabPage9.Controls.Add(Me.Label51)
        Me.TabPage9.Controls.Add(Me.comCompulsoryTables)
        Me.TabPage9.Controls.Add(Me.Label50)
        Me.TabPage9.Controls.Add(Me.comClerkLogoffAfterSale)
        Me.TabPage9.Controls.Add(Me.Label49)
        Me.TabPage9.Controls.Add(Me.comButtonStyle)
        Me.TabPage9.Controls.Add(Me.Label37)
        Me.TabPage9.Location = New System.Drawing.Point(4, 24)
        Me.TabPage9.Name = "TabPage9"
        Me.TabPage9.Size = New System.Drawing.Size(732, 384)
        Me.TabPage9.TabIndex = 10
        Me.TabPage9.Text = "Flags 3"
        Me.TabPage9.UseVisualStyleBackColor = True
        'txtMasterConnectionTimeout
        Me.txtMasterConnectionTimeout.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMasterConnectionTimeout.ClearIsBackSpace = False
        Me.txtMasterConnectionTimeout.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtMasterConnectionTimeout.Location = New System.Drawing.Point(566, 66)
        Me.txtMasterConnectionTimeout.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtMasterConnectionTimeout.Name = "txtMasterConnectionTimeout"
        Me.txtMasterConnectionTimeout.PopUpTitle = ""
        Me.txtMasterConnectionTimeout.PopupType = CustomControl.InputBox.MaskOptions.Numbers_Only
        Me.txtMasterConnectionTimeout.Size = New System.Drawing.Size(153, 22)
        Me.txtMasterConnectionTimeout.TabIndex = 124
        'Label54
        Me.Label54.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label54.Location = New System.Drawing.Point(382, 66)
        Me.Label54.Name = "Label54"
        Me.Label54.Size = New System.Drawing.Size(172, 23)
        Me.Label54.TabIndex = 123
        Me.Label54.Text = "Master Connection Timeout:"
        Me.Label54.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comRoomsSiteID
        Me.comRoomsSiteID.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comRoomsSiteID.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comRoomsSiteID.FormattingEnabled = True
        Me.comRoomsSiteID.Location = New System.Drawing.Point(209, 289)
        Me.comRoomsSiteID.Name = "comRoomsSiteID"
        Me.comRoomsSiteID.Size = New System.Drawing.Size(206, 22)
        Me.comRoomsSiteID.TabIndex = 122
        'Label48
        Me.Label48.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label48.Location = New System.Drawing.Point(3, 289)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(200, 21)
        Me.Label48.TabIndex = 121
        Me.Label48.Text = "Rooms SiteID:"
        Me.Label48.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtKioskTableNo
        Me.txtKioskTableNo.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtKioskTableNo.ClearIsBackSpace = False
        Me.txtKioskTableNo.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtKioskTableNo.Location = New System.Drawing.Point(209, 264)
        Me.txtKioskTableNo.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtKioskTableNo.Name = "txtKioskTableNo"
        Me.txtKioskTableNo.PopUpTitle = ""
        Me.txtKioskTableNo.PopupType = CustomControl.InputBox.MaskOptions.Numbers_Only
        Me.txtKioskTableNo.Size = New System.Drawing.Size(86, 22)
        Me.txtKioskTableNo.TabIndex = 120
        'Label33
        Me.Label33.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label33.Location = New System.Drawing.Point(3, 263)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(200, 23)
        Me.Label33.TabIndex = 119
        Me.Label33.Text = "Preset Table/Tab No:"
        Me.Label33.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comScreenSaver
        Me.comScreenSaver.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comScreenSaver.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comScreenSaver.FormattingEnabled = True
        Me.comScreenSaver.Location = New System.Drawing.Point(209, 209)
        Me.comScreenSaver.Name = "comScreenSaver"
        Me.comScreenSaver.Size = New System.Drawing.Size(154, 22)
        Me.comScreenSaver.TabIndex = 118
        'Label11
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(3, 209)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(200, 21)
        Me.Label11.TabIndex = 117
        Me.Label11.Text = "ScreenSaver:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtScreenSaverTimeoutSeconds
        Me.txtScreenSaverTimeoutSeconds.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtScreenSaverTimeoutSeconds.ClearIsBackSpace = False
        Me.txtScreenSaverTimeoutSeconds.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtScreenSaverTimeoutSeconds.Location = New System.Drawing.Point(208, 237)
        Me.txtScreenSaverTimeoutSeconds.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtScreenSaverTimeoutSeconds.Name = "txtScreenSaverTimeoutSeconds"
        Me.txtScreenSaverTimeoutSeconds.PopUpTitle = ""
        Me.txtScreenSaverTimeoutSeconds.PopupType = CustomControl.InputBox.MaskOptions.Numbers_Only
        Me.txtScreenSaverTimeoutSeconds.Size = New System.Drawing.Size(86, 22)
        Me.txtScreenSaverTimeoutSeconds.TabIndex = 116
        'Label47
        Me.Label47.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label47.Location = New System.Drawing.Point(3, 236)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(200, 23)
        Me.Label47.TabIndex = 115
        Me.Label47.Text = "ScreenSaver Timeout (Sec):"
        Me.Label47.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'Label46
        Me.Label46.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label46.Location = New System.Drawing.Point(382, 12)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(172, 21)
        Me.Label46.TabIndex = 114
        Me.Label46.Text = "Main Menu Keyboard:"
        Me.Label46.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comMainMenuStyle
        Me.comMainMenuStyle.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comMainMenuStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comMainMenuStyle.FormattingEnabled = True
        Me.comMainMenuStyle.Location = New System.Drawing.Point(566, 12)
        Me.comMainMenuStyle.Name = "comMainMenuStyle"
        Me.comMainMenuStyle.Size = New System.Drawing.Size(153, 22)
        Me.comMainMenuStyle.TabIndex = 113
        Me.comMainMenuStyle.Tag = "1"
        'Label43
        Me.Label43.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label43.Location = New System.Drawing.Point(3, 320)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(200, 20)
        Me.Label43.TabIndex = 107
        Me.Label43.Text = "Local Application FileName:"
        Me.Label43.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtLocalAppFileName
        Me.txtLocalAppFileName.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtLocalAppFileName.ClearIsBackSpace = False
        Me.txtLocalAppFileName.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtLocalAppFileName.Location = New System.Drawing.Point(209, 320)
        Me.txtLocalAppFileName.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtLocalAppFileName.MaxLength = 250
        Me.txtLocalAppFileName.Name = "txtLocalAppFileName"
        Me.txtLocalAppFileName.PopUpTitle = ""
        Me.txtLocalAppFileName.PopupType = CustomControl.InputBox.MaskOptions.Alphanumeric_Only
        Me.txtLocalAppFileName.Size = New System.Drawing.Size(492, 22)
        Me.txtLocalAppFileName.TabIndex = 108
        'Label40
        Me.Label40.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label40.Location = New System.Drawing.Point(3, 154)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(200, 20)
        Me.Label40.TabIndex = 101
        Me.Label40.Text = "Pepper Register ID:"
        Me.Label40.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtPepperTerminalCode
        Me.txtPepperTerminalCode.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtPepperTerminalCode.ClearIsBackSpace = False
        Me.txtPepperTerminalCode.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtPepperTerminalCode.Location = New System.Drawing.Point(209, 154)
        Me.txtPepperTerminalCode.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtPepperTerminalCode.Name = "txtPepperTerminalCode"
        Me.txtPepperTerminalCode.PopUpTitle = ""
        Me.txtPepperTerminalCode.PopupType = CustomControl.InputBox.MaskOptions.Alphanumeric_Only
        Me.txtPepperTerminalCode.Size = New System.Drawing.Size(185, 22)
        Me.txtPepperTerminalCode.TabIndex = 102
        'txtMasterConnectionRetrys
        Me.txtMasterConnectionRetrys.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMasterConnectionRetrys.ClearIsBackSpace = False
        Me.txtMasterConnectionRetrys.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtMasterConnectionRetrys.Location = New System.Drawing.Point(566, 40)
        Me.txtMasterConnectionRetrys.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtMasterConnectionRetrys.Name = "txtMasterConnectionRetrys"
        Me.txtMasterConnectionRetrys.PopUpTitle = ""
        Me.txtMasterConnectionRetrys.PopupType = CustomControl.InputBox.MaskOptions.Numbers_Only
        Me.txtMasterConnectionRetrys.Size = New System.Drawing.Size(153, 22)
        Me.txtMasterConnectionRetrys.TabIndex = 98
        'Label38
        Me.Label38.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label38.Location = New System.Drawing.Point(382, 40)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(172, 23)
        Me.Label38.TabIndex = 97
        Me.Label38.Text = "Master Connection Retrys:"
        Me.Label38.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comRearLCDDisplayType
        Me.comRearLCDDisplayType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comRearLCDDisplayType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comRearLCDDisplayType.FormattingEnabled = True
        Me.comRearLCDDisplayType.Location = New System.Drawing.Point(209, 181)
        Me.comRearLCDDisplayType.Name = "comRearLCDDisplayType"
        Me.comRearLCDDisplayType.Size = New System.Drawing.Size(185, 22)
        Me.comRearLCDDisplayType.TabIndex = 96
        'Label36
        Me.Label36.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label36.Location = New System.Drawing.Point(3, 180)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(200, 21)
        Me.Label36.TabIndex = 95
        Me.Label36.Text = "Rear LCD Display Type:"
        Me.Label36.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comKeyGap
        Me.comKeyGap.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKeyGap.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKeyGap.FormattingEnabled = True
        Me.comKeyGap.Location = New System.Drawing.Point(209, 125)
        Me.comKeyGap.Name = "comKeyGap"
        Me.comKeyGap.Size = New System.Drawing.Size(63, 22)
        Me.comKeyGap.TabIndex = 90
        'Label25
        Me.Label25.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.Location = New System.Drawing.Point(3, 124)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(200, 21)
        Me.Label25.TabIndex = 89
        Me.Label25.Text = "Key Gap:"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'chkWindowsScreenSaverEnabled
        Me.chkWindowsScreenSaverEnabled.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkWindowsScreenSaverEnabled.Location = New System.Drawing.Point(450, 103)
        Me.chkWindowsScreenSaverEnabled.Name = "chkWindowsScreenSaverEnabled"
        Me.chkWindowsScreenSaverEnabled.Size = New System.Drawing.Size(215, 20)
        Me.chkWindowsScreenSaverEnabled.TabIndex = 86
        Me.chkWindowsScreenSaverEnabled.Text = "Windows Screen Saver Enabled"
        'chkHandHeldQtrScreen
        Me.chkHandHeldQtrScreen.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkHandHeldQtrScreen.Location = New System.Drawing.Point(450, 127)
        Me.chkHandHeldQtrScreen.Name = "chkHandHeldQtrScreen"
        Me.chkHandHeldQtrScreen.Size = New System.Drawing.Size(197, 20)
        Me.chkHandHeldQtrScreen.TabIndex = 85
        Me.chkHandHeldQtrScreen.Text = "Quarter Screen Buttons"
        'comClerkLogonLoadsPlan
        Me.comClerkLogonLoadsPlan.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comClerkLogonLoadsPlan.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comClerkLogonLoadsPlan.FormattingEnabled = True
        Me.comClerkLogonLoadsPlan.Location = New System.Drawing.Point(209, 97)
        Me.comClerkLogonLoadsPlan.Name = "comClerkLogonLoadsPlan"
        Me.comClerkLogonLoadsPlan.Size = New System.Drawing.Size(166, 22)
        Me.comClerkLogonLoadsPlan.TabIndex = 82
        'Label51
        Me.Label51.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label51.Location = New System.Drawing.Point(3, 96)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(200, 21)
        Me.Label51.TabIndex = 81
        Me.Label51.Text = "Clerk Logon Loads Table Plan:"
        Me.Label51.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comCompulsoryTables
        Me.comCompulsoryTables.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCompulsoryTables.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCompulsoryTables.FormattingEnabled = True
        Me.comCompulsoryTables.Location = New System.Drawing.Point(209, 68)
        Me.comCompulsoryTables.Name = "comCompulsoryTables"
        Me.comCompulsoryTables.Size = New System.Drawing.Size(166, 22)
        Me.comCompulsoryTables.TabIndex = 80
        'Label50
        Me.Label50.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label50.Location = New System.Drawing.Point(3, 67)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(200, 21)
        Me.Label50.TabIndex = 79
        Me.Label50.Text = "Compulsory Tables:"
        Me.Label50.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comClerkLogoffAfterSale
        Me.comClerkLogoffAfterSale.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comClerkLogoffAfterSale.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comClerkLogoffAfterSale.FormattingEnabled = True
        Me.comClerkLogoffAfterSale.Location = New System.Drawing.Point(209, 40)
        Me.comClerkLogoffAfterSale.Name = "comClerkLogoffAfterSale"
        Me.comClerkLogoffAfterSale.Size = New System.Drawing.Size(166, 22)
        Me.comClerkLogoffAfterSale.TabIndex = 78
        'Label49
        Me.Label49.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label49.Location = New System.Drawing.Point(3, 40)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(200, 21)
        Me.Label49.TabIndex = 77
        Me.Label49.Text = "Clerk Logoff After Sale:"
        Me.Label49.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comButtonStyle
        Me.comButtonStyle.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comButtonStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comButtonStyle.FormattingEnabled = True
        Me.comButtonStyle.Location = New System.Drawing.Point(209, 12)
        Me.comButtonStyle.Name = "comButtonStyle"
        Me.comButtonStyle.Size = New System.Drawing.Size(166, 22)
        Me.comButtonStyle.TabIndex = 76
        'Label37
        Me.Label37.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label37.Location = New System.Drawing.Point(3, 12)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(200, 21)
        Me.Label37.TabIndex = 75
        Me.Label37.Text = "Button Style:"
        Me.Label37.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'tabFlags4
        Me.tabFlags4.Controls.Add(Me.Flags3)
        Me.tabFlags4.Location = New System.Drawing.Point(4, 24)
        Me.tabFlags4.Name = "tabFlags4"
        Me.tabFlags4.Size = New System.Drawing.Size(732, 384)
        Me.tabFlags4.TabIndex = 12
        Me.tabFlags4.Text = "Flags 4"
        Me.tabFlags4.UseVisualStyleBackColor = True
        'Flags3
        Me.Flags3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Flags3.Flag = CType(0, Long)
        Me.Flags3.Location = New System.Drawing.Point(3, 3)
        Me.Flags3.Name = "Flags3"
        Me.Flags3.SingleColMode = False
        Me.Flags3.Size = New System.Drawing.Size(751, 372)
        Me.Flags3.TabIndex = 1
        'TabPage7
        Me.TabPage7.Controls.Add(Me.comDefaultEFTDevice)
        Me.TabPage7.Controls.Add(Me.Label26)
        Me.TabPage7.Controls.Add(Me.txtOciusAccountNo)
        Me.TabPage7.Controls.Add(Me.Label29)
        Me.TabPage7.Controls.Add(Me.Label32)
        Me.TabPage7.Controls.Add(Me.txtOciusUserID)
        Me.TabPage7.Controls.Add(Me.txtOciusAccountID)
        Me.TabPage7.Controls.Add(Me.Label30)
        Me.TabPage7.Controls.Add(Me.Label31)
        Me.TabPage7.Controls.Add(Me.txtOciusUserPin)
        Me.TabPage7.Location = New System.Drawing.Point(4, 24)
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage7.Size = New System.Drawing.Size(732, 384)
        Me.TabPage7.TabIndex = 6
        Me.TabPage7.Text = "EFT"
        Me.TabPage7.UseVisualStyleBackColor = True
        'comDefaultEFTDevice
        Me.comDefaultEFTDevice.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comDefaultEFTDevice.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comDefaultEFTDevice.FormattingEnabled = True
        Me.comDefaultEFTDevice.Location = New System.Drawing.Point(170, 14)
        Me.comDefaultEFTDevice.Name = "comDefaultEFTDevice"
        Me.comDefaultEFTDevice.Size = New System.Drawing.Size(162, 22)
        Me.comDefaultEFTDevice.TabIndex = 59
        Me.comDefaultEFTDevice.Tag = "1"
        'Label26
        Me.Label26.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(17, 15)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(146, 21)
        Me.Label26.TabIndex = 60
        Me.Label26.Text = "Default EFT Device:"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtOciusAccountNo
        Me.txtOciusAccountNo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtOciusAccountNo.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtOciusAccountNo.ClearIsBackSpace = False
        Me.txtOciusAccountNo.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtOciusAccountNo.Location = New System.Drawing.Point(170, 87)
        Me.txtOciusAccountNo.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtOciusAccountNo.Name = "txtOciusAccountNo"
        Me.txtOciusAccountNo.PopUpTitle = ""
        Me.txtOciusAccountNo.PopupType = CustomControl.InputBox.MaskOptions.Alphanumeric_Only
        Me.txtOciusAccountNo.Size = New System.Drawing.Size(289, 22)
        Me.txtOciusAccountNo.TabIndex = 68
        'Label29
        Me.Label29.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label29.Location = New System.Drawing.Point(17, 41)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(146, 20)
        Me.Label29.TabIndex = 61
        Me.Label29.Text = "Ocius User ID:"
        Me.Label29.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'Label32
        Me.Label32.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label32.Location = New System.Drawing.Point(17, 87)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(146, 22)
        Me.Label32.TabIndex = 67
        Me.Label32.Text = "Ocius Account No:"
        Me.Label32.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtOciusUserID
        Me.txtOciusUserID.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtOciusUserID.ClearIsBackSpace = False
        Me.txtOciusUserID.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtOciusUserID.Location = New System.Drawing.Point(170, 39)
        Me.txtOciusUserID.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtOciusUserID.Name = "txtOciusUserID"
        Me.txtOciusUserID.PopUpTitle = ""
        Me.txtOciusUserID.PopupType = CustomControl.InputBox.MaskOptions.Alphanumeric_Only
        Me.txtOciusUserID.Size = New System.Drawing.Size(162, 22)
        Me.txtOciusUserID.TabIndex = 62
        'txtOciusAccountID
        Me.txtOciusAccountID.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtOciusAccountID.ClearIsBackSpace = False
        Me.txtOciusAccountID.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtOciusAccountID.Location = New System.Drawing.Point(170, 111)
        Me.txtOciusAccountID.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtOciusAccountID.Name = "txtOciusAccountID"
        Me.txtOciusAccountID.PopUpTitle = ""
        Me.txtOciusAccountID.PopupType = CustomControl.InputBox.MaskOptions.Alphanumeric_Only
        Me.txtOciusAccountID.Size = New System.Drawing.Size(162, 22)
        Me.txtOciusAccountID.TabIndex = 66
        'Label30
        Me.Label30.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label30.Location = New System.Drawing.Point(17, 62)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(146, 22)
        Me.Label30.TabIndex = 63
        Me.Label30.Text = "Ocius User Pin:"
        Me.Label30.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'Label31
        Me.Label31.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label31.Location = New System.Drawing.Point(17, 111)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(146, 22)
        Me.Label31.TabIndex = 65
        Me.Label31.Text = "Ocius Account ID:"
        Me.Label31.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtOciusUserPin
        Me.txtOciusUserPin.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtOciusUserPin.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtOciusUserPin.ClearIsBackSpace = False
        Me.txtOciusUserPin.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtOciusUserPin.Location = New System.Drawing.Point(170, 62)
        Me.txtOciusUserPin.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtOciusUserPin.Name = "txtOciusUserPin"
        Me.txtOciusUserPin.PopUpTitle = ""
        Me.txtOciusUserPin.PopupType = CustomControl.InputBox.MaskOptions.Alphanumeric_Only
        Me.txtOciusUserPin.Size = New System.Drawing.Size(289, 22)
        Me.txtOciusUserPin.TabIndex = 64
        'TabPage3
        Me.TabPage3.Controls.Add(Me.chkOverrideGlobalFlagsReceiptSettings)
        Me.TabPage3.Controls.Add(Me.Label9)
        Me.TabPage3.Controls.Add(Me.txtHeaderText5)
        Me.TabPage3.Controls.Add(Me.Label10)
        Me.TabPage3.Controls.Add(Me.txtHeaderText4)
        Me.TabPage3.Controls.Add(Me.Label17)
        Me.TabPage3.Controls.Add(Me.txtHeaderText3)
        Me.TabPage3.Controls.Add(Me.Label18)
        Me.TabPage3.Controls.Add(Me.txtHeaderText2)
        Me.TabPage3.Controls.Add(Me.Label19)
        Me.TabPage3.Controls.Add(Me.txtHeaderText1)
        Me.TabPage3.Location = New System.Drawing.Point(4, 24)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(732, 384)
        Me.TabPage3.TabIndex = 11
        Me.TabPage3.Text = "Receipt Text"
        Me.TabPage3.UseVisualStyleBackColor = True
        'chkOverrideGlobalFlagsReceiptSettings
        Me.chkOverrideGlobalFlagsReceiptSettings.Location = New System.Drawing.Point(152, 159)
        Me.chkOverrideGlobalFlagsReceiptSettings.Name = "chkOverrideGlobalFlagsReceiptSettings"
        Me.chkOverrideGlobalFlagsReceiptSettings.Size = New System.Drawing.Size(254, 20)
        Me.chkOverrideGlobalFlagsReceiptSettings.TabIndex = 87
        Me.chkOverrideGlobalFlagsReceiptSettings.Text = "Override Printer Text"
        'Label9
        Me.Label9.Location = New System.Drawing.Point(12, 120)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(134, 20)
        Me.Label9.TabIndex = 33
        Me.Label9.Text = "Header Text 5:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtHeaderText5
        Me.txtHeaderText5.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtHeaderText5.ClearIsBackSpace = False
        Me.txtHeaderText5.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtHeaderText5.Location = New System.Drawing.Point(152, 120)
        Me.txtHeaderText5.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtHeaderText5.Name = "txtHeaderText5"
        Me.txtHeaderText5.PopUpTitle = ""
        Me.txtHeaderText5.PopupType = CustomControl.InputBox.MaskOptions.Alphanumeric_Only
        Me.txtHeaderText5.Size = New System.Drawing.Size(230, 23)
        Me.txtHeaderText5.TabIndex = 32
        'Label10
        Me.Label10.Location = New System.Drawing.Point(12, 94)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(134, 20)
        Me.Label10.TabIndex = 31
        Me.Label10.Text = "Header Text 4:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtHeaderText4
        Me.txtHeaderText4.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtHeaderText4.ClearIsBackSpace = False
        Me.txtHeaderText4.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtHeaderText4.Location = New System.Drawing.Point(152, 94)
        Me.txtHeaderText4.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtHeaderText4.Name = "txtHeaderText4"
        Me.txtHeaderText4.PopUpTitle = ""
        Me.txtHeaderText4.PopupType = CustomControl.InputBox.MaskOptions.Alphanumeric_Only
        Me.txtHeaderText4.Size = New System.Drawing.Size(230, 23)
        Me.txtHeaderText4.TabIndex = 30
        'Label17
        Me.Label17.Location = New System.Drawing.Point(12, 68)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(134, 20)
        Me.Label17.TabIndex = 29
        Me.Label17.Text = "Header Text 3:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtHeaderText3
        Me.txtHeaderText3.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtHeaderText3.ClearIsBackSpace = False
        Me.txtHeaderText3.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtHeaderText3.Location = New System.Drawing.Point(152, 68)
        Me.txtHeaderText3.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtHeaderText3.Name = "txtHeaderText3"
        Me.txtHeaderText3.PopUpTitle = ""
        Me.txtHeaderText3.PopupType = CustomControl.InputBox.MaskOptions.Alphanumeric_Only
        Me.txtHeaderText3.Size = New System.Drawing.Size(230, 23)
        Me.txtHeaderText3.TabIndex = 28
        'Label18
        Me.Label18.Location = New System.Drawing.Point(12, 42)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(134, 20)
        Me.Label18.TabIndex = 27
        Me.Label18.Text = "Header Text 2:"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtHeaderText2
        Me.txtHeaderText2.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtHeaderText2.ClearIsBackSpace = False
        Me.txtHeaderText2.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtHeaderText2.Location = New System.Drawing.Point(152, 42)
        Me.txtHeaderText2.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtHeaderText2.Name = "txtHeaderText2"
        Me.txtHeaderText2.PopUpTitle = ""
        Me.txtHeaderText2.PopupType = CustomControl.InputBox.MaskOptions.Alphanumeric_Only
        Me.txtHeaderText2.Size = New System.Drawing.Size(230, 23)
        Me.txtHeaderText2.TabIndex = 26
        'Label19
        Me.Label19.Location = New System.Drawing.Point(12, 16)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(134, 20)
        Me.Label19.TabIndex = 25
        Me.Label19.Text = "Header Text 1:"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtHeaderText1
        Me.txtHeaderText1.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtHeaderText1.ClearIsBackSpace = False
        Me.txtHeaderText1.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtHeaderText1.Location = New System.Drawing.Point(152, 16)
        Me.txtHeaderText1.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtHeaderText1.Name = "txtHeaderText1"
        Me.txtHeaderText1.PopUpTitle = ""
        Me.txtHeaderText1.PopupType = CustomControl.InputBox.MaskOptions.Alphanumeric_Only
        Me.txtHeaderText1.Size = New System.Drawing.Size(230, 23)
        Me.txtHeaderText1.TabIndex = 24
        'TabPage6
        Me.TabPage6.Controls.Add(Me.lblThisIP)
        Me.TabPage6.Controls.Add(Me.txtBillManagerEFTReleaseTimeout)
        Me.TabPage6.Controls.Add(Me.Label55)
        Me.TabPage6.Controls.Add(Me.txtBillManagerRetrys)
        Me.TabPage6.Controls.Add(Me.Label53)
        Me.TabPage6.Controls.Add(Me.comBillManagerClerkType)
        Me.TabPage6.Controls.Add(Me.Label45)
        Me.TabPage6.Controls.Add(Me.Label44)
        Me.TabPage6.Controls.Add(Me.txtBillManagerIP)
        Me.TabPage6.Controls.Add(Me.txtBillMgrPortNo)
        Me.TabPage6.Controls.Add(Me.Label42)
        Me.TabPage6.Controls.Add(Me.txtBillManagerTimeOutSec)
        Me.TabPage6.Controls.Add(Me.Label41)
        Me.TabPage6.Controls.Add(Me.comEFTBillSystem)
        Me.TabPage6.Controls.Add(Me.Label39)
        Me.TabPage6.Controls.Add(Me.comBillManagerCashMedia)
        Me.TabPage6.Controls.Add(Me.Label28)
        Me.TabPage6.Controls.Add(Me.comBillManagerReceiptPrinter)
        Me.TabPage6.Controls.Add(Me.Label20)
        Me.TabPage6.Controls.Add(Me.comBillManagerEFTMedia)
        Me.TabPage6.Controls.Add(Me.Label1)
        Me.TabPage6.Location = New System.Drawing.Point(4, 24)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Size = New System.Drawing.Size(732, 384)
        Me.TabPage6.TabIndex = 13
        Me.TabPage6.Text = "Bill Manager"
        Me.TabPage6.UseVisualStyleBackColor = True
        'lblThisIP
        Me.lblThisIP.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblThisIP.Location = New System.Drawing.Point(467, 13)
        Me.lblThisIP.Name = "lblThisIP"
        Me.lblThisIP.Size = New System.Drawing.Size(243, 21)
        Me.lblThisIP.TabIndex = 125
        Me.lblThisIP.Text = "This IP:"
        Me.lblThisIP.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtBillManagerEFTReleaseTimeout
        Me.txtBillManagerEFTReleaseTimeout.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtBillManagerEFTReleaseTimeout.ClearIsBackSpace = False
        Me.txtBillManagerEFTReleaseTimeout.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtBillManagerEFTReleaseTimeout.Location = New System.Drawing.Point(273, 269)
        Me.txtBillManagerEFTReleaseTimeout.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtBillManagerEFTReleaseTimeout.Name = "txtBillManagerEFTReleaseTimeout"
        Me.txtBillManagerEFTReleaseTimeout.PopUpTitle = ""
        Me.txtBillManagerEFTReleaseTimeout.PopupType = CustomControl.InputBox.MaskOptions.Numbers_Only
        Me.txtBillManagerEFTReleaseTimeout.Size = New System.Drawing.Size(141, 22)
        Me.txtBillManagerEFTReleaseTimeout.TabIndex = 124
        'Label55
        Me.Label55.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label55.Location = New System.Drawing.Point(16, 269)
        Me.Label55.Name = "Label55"
        Me.Label55.Size = New System.Drawing.Size(243, 23)
        Me.Label55.TabIndex = 123
        Me.Label55.Text = "Bill Manager EFT Release Timeout (sec)"
        Me.Label55.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtBillManagerRetrys
        Me.txtBillManagerRetrys.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtBillManagerRetrys.ClearIsBackSpace = False
        Me.txtBillManagerRetrys.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtBillManagerRetrys.Location = New System.Drawing.Point(273, 241)
        Me.txtBillManagerRetrys.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtBillManagerRetrys.Name = "txtBillManagerRetrys"
        Me.txtBillManagerRetrys.PopUpTitle = ""
        Me.txtBillManagerRetrys.PopupType = CustomControl.InputBox.MaskOptions.Numbers_Only
        Me.txtBillManagerRetrys.Size = New System.Drawing.Size(141, 22)
        Me.txtBillManagerRetrys.TabIndex = 122
        'Label53
        Me.Label53.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label53.Location = New System.Drawing.Point(16, 241)
        Me.Label53.Name = "Label53"
        Me.Label53.Size = New System.Drawing.Size(243, 23)
        Me.Label53.TabIndex = 121
        Me.Label53.Text = "Bill Manager Retrys:"
        Me.Label53.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comBillManagerClerkType
        Me.comBillManagerClerkType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comBillManagerClerkType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comBillManagerClerkType.FormattingEnabled = True
        Me.comBillManagerClerkType.Location = New System.Drawing.Point(273, 213)
        Me.comBillManagerClerkType.Name = "comBillManagerClerkType"
        Me.comBillManagerClerkType.Size = New System.Drawing.Size(176, 22)
        Me.comBillManagerClerkType.TabIndex = 120
        'Label45
        Me.Label45.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label45.Location = New System.Drawing.Point(16, 214)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(243, 21)
        Me.Label45.TabIndex = 119
        Me.Label45.Text = "Bill Manager Clerk:"
        Me.Label45.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'Label44
        Me.Label44.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label44.Location = New System.Drawing.Point(16, 125)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(243, 20)
        Me.Label44.TabIndex = 117
        Me.Label44.Text = "Bill Manager IP:"
        Me.Label44.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtBillManagerIP
        Me.txtBillManagerIP.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtBillManagerIP.ClearIsBackSpace = False
        Me.txtBillManagerIP.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtBillManagerIP.Location = New System.Drawing.Point(273, 125)
        Me.txtBillManagerIP.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtBillManagerIP.Name = "txtBillManagerIP"
        Me.txtBillManagerIP.PopUpTitle = ""
        Me.txtBillManagerIP.PopupType = CustomControl.InputBox.MaskOptions.Alphanumeric_Only
        Me.txtBillManagerIP.Size = New System.Drawing.Size(141, 22)
        Me.txtBillManagerIP.TabIndex = 118
        'txtBillMgrPortNo
        Me.txtBillMgrPortNo.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtBillMgrPortNo.ClearIsBackSpace = False
        Me.txtBillMgrPortNo.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtBillMgrPortNo.Location = New System.Drawing.Point(273, 185)
        Me.txtBillMgrPortNo.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtBillMgrPortNo.Name = "txtBillMgrPortNo"
        Me.txtBillMgrPortNo.PopUpTitle = ""
        Me.txtBillMgrPortNo.PopupType = CustomControl.InputBox.MaskOptions.Numbers_Only
        Me.txtBillMgrPortNo.Size = New System.Drawing.Size(141, 22)
        Me.txtBillMgrPortNo.TabIndex = 116
        'Label42
        Me.Label42.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label42.Location = New System.Drawing.Point(16, 185)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(243, 23)
        Me.Label42.TabIndex = 115
        Me.Label42.Text = "Bill Manager PortNo:"
        Me.Label42.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtBillManagerTimeOutSec
        Me.txtBillManagerTimeOutSec.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtBillManagerTimeOutSec.ClearIsBackSpace = False
        Me.txtBillManagerTimeOutSec.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtBillManagerTimeOutSec.Location = New System.Drawing.Point(273, 154)
        Me.txtBillManagerTimeOutSec.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtBillManagerTimeOutSec.Name = "txtBillManagerTimeOutSec"
        Me.txtBillManagerTimeOutSec.PopUpTitle = ""
        Me.txtBillManagerTimeOutSec.PopupType = CustomControl.InputBox.MaskOptions.Numbers_Only
        Me.txtBillManagerTimeOutSec.Size = New System.Drawing.Size(141, 22)
        Me.txtBillManagerTimeOutSec.TabIndex = 114
        'Label41
        Me.Label41.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label41.Location = New System.Drawing.Point(16, 154)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(243, 23)
        Me.Label41.TabIndex = 113
        Me.Label41.Text = "Bill Manager Timeout (sec)"
        Me.Label41.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comEFTBillSystem
        Me.comEFTBillSystem.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comEFTBillSystem.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comEFTBillSystem.FormattingEnabled = True
        Me.comEFTBillSystem.Location = New System.Drawing.Point(273, 13)
        Me.comEFTBillSystem.Name = "comEFTBillSystem"
        Me.comEFTBillSystem.Size = New System.Drawing.Size(188, 22)
        Me.comEFTBillSystem.TabIndex = 108
        'Label39
        Me.Label39.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label39.Location = New System.Drawing.Point(16, 14)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(243, 21)
        Me.Label39.TabIndex = 107
        Me.Label39.Text = "Bill System:"
        Me.Label39.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comBillManagerCashMedia
        Me.comBillManagerCashMedia.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comBillManagerCashMedia.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comBillManagerCashMedia.FormattingEnabled = True
        Me.comBillManagerCashMedia.Location = New System.Drawing.Point(273, 69)
        Me.comBillManagerCashMedia.Name = "comBillManagerCashMedia"
        Me.comBillManagerCashMedia.Size = New System.Drawing.Size(188, 22)
        Me.comBillManagerCashMedia.TabIndex = 106
        'Label28
        Me.Label28.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label28.Location = New System.Drawing.Point(16, 69)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(243, 21)
        Me.Label28.TabIndex = 105
        Me.Label28.Text = "Bill Manager CASH Media:"
        Me.Label28.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comBillManagerReceiptPrinter
        Me.comBillManagerReceiptPrinter.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comBillManagerReceiptPrinter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comBillManagerReceiptPrinter.FormattingEnabled = True
        Me.comBillManagerReceiptPrinter.Location = New System.Drawing.Point(273, 97)
        Me.comBillManagerReceiptPrinter.Name = "comBillManagerReceiptPrinter"
        Me.comBillManagerReceiptPrinter.Size = New System.Drawing.Size(188, 22)
        Me.comBillManagerReceiptPrinter.TabIndex = 104
        'Label20
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(16, 97)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(243, 21)
        Me.Label20.TabIndex = 103
        Me.Label20.Text = "Bill Manager Receipt Printer:"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comBillManagerEFTMedia
        Me.comBillManagerEFTMedia.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comBillManagerEFTMedia.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comBillManagerEFTMedia.FormattingEnabled = True
        Me.comBillManagerEFTMedia.Location = New System.Drawing.Point(273, 41)
        Me.comBillManagerEFTMedia.Name = "comBillManagerEFTMedia"
        Me.comBillManagerEFTMedia.Size = New System.Drawing.Size(188, 22)
        Me.comBillManagerEFTMedia.TabIndex = 102
        'Label1
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(16, 42)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(243, 21)
        Me.Label1.TabIndex = 101
        Me.Label1.Text = "Bill Manager EFT Media:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'TabPage11
        Me.TabPage11.Controls.Add(Me.comRearScreenJournalFontSize)
        Me.TabPage11.Controls.Add(Me.Label35)
        Me.TabPage11.Controls.Add(Me.comSubTotalFontSize)
        Me.TabPage11.Controls.Add(Me.Label105)
        Me.TabPage11.Controls.Add(Me.comKeyTextFontSize)
        Me.TabPage11.Controls.Add(Me.Label58)
        Me.TabPage11.Controls.Add(Me.comheaderFontSize)
        Me.TabPage11.Controls.Add(Me.Label69)
        Me.TabPage11.Controls.Add(Me.comJournalFontSize)
        Me.TabPage11.Controls.Add(Me.Label64)
        Me.TabPage11.Controls.Add(Me.comFontSize)
        Me.TabPage11.Controls.Add(Me.Label60)
        Me.TabPage11.Location = New System.Drawing.Point(4, 24)
        Me.TabPage11.Name = "TabPage11"
        Me.TabPage11.Size = New System.Drawing.Size(732, 384)
        Me.TabPage11.TabIndex = 14
        Me.TabPage11.Text = "Font Sizes"
        Me.TabPage11.UseVisualStyleBackColor = True
        'comRearScreenJournalFontSize
        Me.comRearScreenJournalFontSize.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comRearScreenJournalFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comRearScreenJournalFontSize.FormattingEnabled = True
        Me.comRearScreenJournalFontSize.Location = New System.Drawing.Point(240, 155)
        Me.comRearScreenJournalFontSize.Name = "comRearScreenJournalFontSize"
        Me.comRearScreenJournalFontSize.Size = New System.Drawing.Size(116, 22)
        Me.comRearScreenJournalFontSize.TabIndex = 167
        'Label35
        Me.Label35.BackColor = System.Drawing.Color.Transparent
        Me.Label35.Location = New System.Drawing.Point(15, 156)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(219, 21)
        Me.Label35.TabIndex = 166
        Me.Label35.Text = "Rear Screen Journal Font Size:"
        Me.Label35.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comSubTotalFontSize
        Me.comSubTotalFontSize.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comSubTotalFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comSubTotalFontSize.FormattingEnabled = True
        Me.comSubTotalFontSize.Location = New System.Drawing.Point(240, 127)
        Me.comSubTotalFontSize.Name = "comSubTotalFontSize"
        Me.comSubTotalFontSize.Size = New System.Drawing.Size(116, 22)
        Me.comSubTotalFontSize.TabIndex = 165
        'Label105
        Me.Label105.BackColor = System.Drawing.Color.Transparent
        Me.Label105.Location = New System.Drawing.Point(15, 128)
        Me.Label105.Name = "Label105"
        Me.Label105.Size = New System.Drawing.Size(219, 21)
        Me.Label105.TabIndex = 164
        Me.Label105.Text = "Subtotal Font Size:"
        Me.Label105.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comKeyTextFontSize
        Me.comKeyTextFontSize.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKeyTextFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKeyTextFontSize.FormattingEnabled = True
        Me.comKeyTextFontSize.Location = New System.Drawing.Point(240, 99)
        Me.comKeyTextFontSize.Name = "comKeyTextFontSize"
        Me.comKeyTextFontSize.Size = New System.Drawing.Size(116, 22)
        Me.comKeyTextFontSize.TabIndex = 145
        'Label58
        Me.Label58.BackColor = System.Drawing.Color.Transparent
        Me.Label58.Location = New System.Drawing.Point(15, 100)
        Me.Label58.Name = "Label58"
        Me.Label58.Size = New System.Drawing.Size(219, 21)
        Me.Label58.TabIndex = 144
        Me.Label58.Text = "KeyPad Text Font Size:"
        Me.Label58.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comheaderFontSize
        Me.comheaderFontSize.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comheaderFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comheaderFontSize.FormattingEnabled = True
        Me.comheaderFontSize.Location = New System.Drawing.Point(240, 71)
        Me.comheaderFontSize.Name = "comheaderFontSize"
        Me.comheaderFontSize.Size = New System.Drawing.Size(116, 22)
        Me.comheaderFontSize.TabIndex = 139
        'Label69
        Me.Label69.BackColor = System.Drawing.Color.Transparent
        Me.Label69.Location = New System.Drawing.Point(15, 72)
        Me.Label69.Name = "Label69"
        Me.Label69.Size = New System.Drawing.Size(219, 21)
        Me.Label69.TabIndex = 138
        Me.Label69.Text = "Header Font Size:"
        Me.Label69.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comJournalFontSize
        Me.comJournalFontSize.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comJournalFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comJournalFontSize.FormattingEnabled = True
        Me.comJournalFontSize.Location = New System.Drawing.Point(240, 43)
        Me.comJournalFontSize.Name = "comJournalFontSize"
        Me.comJournalFontSize.Size = New System.Drawing.Size(116, 22)
        Me.comJournalFontSize.TabIndex = 127
        'Label64
        Me.Label64.BackColor = System.Drawing.Color.Transparent
        Me.Label64.Location = New System.Drawing.Point(15, 44)
        Me.Label64.Name = "Label64"
        Me.Label64.Size = New System.Drawing.Size(219, 21)
        Me.Label64.TabIndex = 126
        Me.Label64.Text = "Journal Font Size:"
        Me.Label64.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comFontSize
        Me.comFontSize.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comFontSize.FormattingEnabled = True
        Me.comFontSize.Location = New System.Drawing.Point(240, 15)
        Me.comFontSize.Name = "comFontSize"
        Me.comFontSize.Size = New System.Drawing.Size(116, 22)
        Me.comFontSize.TabIndex = 118
        'Label60
        Me.Label60.BackColor = System.Drawing.Color.Transparent
        Me.Label60.Location = New System.Drawing.Point(15, 15)
        Me.Label60.Name = "Label60"
        Me.Label60.Size = New System.Drawing.Size(219, 21)
        Me.Label60.TabIndex = 117
        Me.Label60.Text = "Font Size:"
        Me.Label60.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'frmConfig
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(755, 508)
        Me.Controls.Add(Me.TabControl1)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmConfig"
        Me.OKButtonVisible = True
        Me.Title = "This Terminal Configuration"
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage8.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage10.ResumeLayout(False)
        Me.TabPage9.ResumeLayout(False)
        Me.tabFlags4.ResumeLayout(False)
        Me.TabPage7.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage6.ResumeLayout(False)
        Me.TabPage11.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
