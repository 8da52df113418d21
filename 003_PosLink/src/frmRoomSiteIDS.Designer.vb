Partial Class frmRoomSiteIDS
    Inherits PosLink.frmProgramBase

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtOffset = New System.Windows.Forms.TextBox()
        Me.txtDescription = New CustomControl.InputBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.txtRoomNumberMask = New CustomControl.InputBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.txtDefaultGuestNo = New CustomControl.InputBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtDefaultRevenueCentre = New CustomControl.InputBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtDefaultServingTime = New CustomControl.InputBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.comRoomsPrinter = New CustomControl.ComboBoxEx2()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.comServiceChargePostingCode = New CustomControl.ComboBoxEx2()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.comTipsPostingCode = New CustomControl.ComboBoxEx2()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.comPostingMethod = New CustomControl.ComboBoxEx2()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.comInterface = New CustomControl.ComboBoxEx2()
        Me.txtRoomAreaID = New CustomControl.InputBox()
        Me.lblRoomAreaID = New System.Windows.Forms.Label()
        Me.chkDisabled = New System.Windows.Forms.CheckBox()
        Me.txtRoomSiteID = New CustomControl.InputBox()
        Me.lblRoomSiteID = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.txtIPPort = New CustomControl.InputBox()
        Me.lblIPPort = New System.Windows.Forms.Label()
        Me.chkRTSEnable = New System.Windows.Forms.CheckBox()
        Me.chkDTREnable = New System.Windows.Forms.CheckBox()
        Me.lblConnectedToEcr = New System.Windows.Forms.Label()
        Me.comConnectedToEcr = New CustomControl.ComboBoxEx2()
        Me.lblHandshake = New System.Windows.Forms.Label()
        Me.comHandshake = New CustomControl.ComboBoxEx2()
        Me.lblStopBits = New System.Windows.Forms.Label()
        Me.comStopBits = New CustomControl.ComboBoxEx2()
        Me.lblParity = New System.Windows.Forms.Label()
        Me.comParity = New CustomControl.ComboBoxEx2()
        Me.lblDataBits = New System.Windows.Forms.Label()
        Me.comDataBits = New CustomControl.ComboBoxEx2()
        Me.lblBaudRate = New System.Windows.Forms.Label()
        Me.comBaudRate = New CustomControl.ComboBoxEx2()
        Me.lblComPort = New System.Windows.Forms.Label()
        Me.comComPort = New CustomControl.ComboBoxEx2()
        Me.txtPassword = New CustomControl.InputBox()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.txtUserName = New CustomControl.InputBox()
        Me.lblUserName = New System.Windows.Forms.Label()
        Me.txtTimeOut = New CustomControl.InputBox()
        Me.lblTimeout = New System.Windows.Forms.Label()
        Me.txtURL = New CustomControl.InputBox()
        Me.lblURL = New System.Windows.Forms.Label()
        Me.lblCommsMode = New System.Windows.Forms.Label()
        Me.comCommsMode = New CustomControl.ComboBoxEx2()
        Me.TabPage8 = New System.Windows.Forms.TabPage()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.comGuestLineHeaderFormat = New CustomControl.ComboBoxEx2()
        Me.FlagsControl1 = New CustomControl.FlagsControl()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.btnDeleteShiftNo = New CustomControl.fsButton()
        Me.btnAddNewShiftNo = New CustomControl.fsButton()
        Me.lstShiftNumbers = New System.Windows.Forms.ListView()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.btnGetPMSItemCodes = New CustomControl.fsButton()
        Me.btnPMSItemDelete = New CustomControl.fsButton()
        Me.btnPMSItemAddNew = New CustomControl.fsButton()
        Me.lstPMSItemCodes = New System.Windows.Forms.ListView()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.btnGetPMSMediaCodes = New CustomControl.fsButton()
        Me.btnPMSMediaDelete = New CustomControl.fsButton()
        Me.btnPMSMediaAddNew = New CustomControl.fsButton()
        Me.lstPMSMediaCodes = New System.Windows.Forms.ListView()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.btnDeleteItemMapping = New CustomControl.fsButton()
        Me.btnAddItemMapping = New CustomControl.fsButton()
        Me.treeItemMappings = New CustomControl.TriStateTreeViewEx()
        Me.TabPage7 = New System.Windows.Forms.TabPage()
        Me.btnDeleteMadiaMapping = New CustomControl.fsButton()
        Me.btnAddMediaMapping = New CustomControl.fsButton()
        Me.treeMediaMappings = New CustomControl.TriStateTreeViewEx()
        Me.lblPaidOutPostingCode = New System.Windows.Forms.Label()
        Me.comPaidOutPostingCode = New CustomControl.ComboBoxEx2()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage8.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.TabPage7.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(12, 35)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(137, 19)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Code:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(154, 35)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(83, 21)
        Me.txtOffset.TabIndex = 76
        '
        'txtDescription
        '
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.ClearIsBackSpace = False
        Me.txtDescription.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDescription.Location = New System.Drawing.Point(154, 61)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.PosLink
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopUpTitle = ""
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumericKeyBoard
        Me.txtDescription.Size = New System.Drawing.Size(284, 24)
        Me.txtDescription.TabIndex = 78
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(40, 61)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(109, 20)
        Me.Label2.TabIndex = 77
        Me.Label2.Text = "Description:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage8)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Controls.Add(Me.TabPage6)
        Me.TabControl1.Controls.Add(Me.TabPage7)
        Me.TabControl1.Location = New System.Drawing.Point(19, 97)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(630, 417)
        Me.TabControl1.TabIndex = 95
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.lblPaidOutPostingCode)
        Me.TabPage1.Controls.Add(Me.comPaidOutPostingCode)
        Me.TabPage1.Controls.Add(Me.txtRoomNumberMask)
        Me.TabPage1.Controls.Add(Me.Label18)
        Me.TabPage1.Controls.Add(Me.txtDefaultGuestNo)
        Me.TabPage1.Controls.Add(Me.Label17)
        Me.TabPage1.Controls.Add(Me.txtDefaultRevenueCentre)
        Me.TabPage1.Controls.Add(Me.Label16)
        Me.TabPage1.Controls.Add(Me.txtDefaultServingTime)
        Me.TabPage1.Controls.Add(Me.Label15)
        Me.TabPage1.Controls.Add(Me.Label14)
        Me.TabPage1.Controls.Add(Me.comRoomsPrinter)
        Me.TabPage1.Controls.Add(Me.Label13)
        Me.TabPage1.Controls.Add(Me.comServiceChargePostingCode)
        Me.TabPage1.Controls.Add(Me.Label12)
        Me.TabPage1.Controls.Add(Me.comTipsPostingCode)
        Me.TabPage1.Controls.Add(Me.Label9)
        Me.TabPage1.Controls.Add(Me.comPostingMethod)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.comInterface)
        Me.TabPage1.Controls.Add(Me.txtRoomAreaID)
        Me.TabPage1.Controls.Add(Me.lblRoomAreaID)
        Me.TabPage1.Controls.Add(Me.chkDisabled)
        Me.TabPage1.Controls.Add(Me.txtRoomSiteID)
        Me.TabPage1.Controls.Add(Me.lblRoomSiteID)
        Me.TabPage1.Location = New System.Drawing.Point(4, 24)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(622, 389)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Configuration"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'txtRoomNumberMask
        '
        Me.txtRoomNumberMask.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtRoomNumberMask.ClearIsBackSpace = False
        Me.txtRoomNumberMask.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtRoomNumberMask.Location = New System.Drawing.Point(208, 354)
        Me.txtRoomNumberMask.LookFeel = CustomControl.InputBox.enumLookAndFeel.PosLink
        Me.txtRoomNumberMask.MaxLength = 30
        Me.txtRoomNumberMask.Name = "txtRoomNumberMask"
        Me.txtRoomNumberMask.PopUpTitle = ""
        Me.txtRoomNumberMask.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumericKeyBoard
        Me.txtRoomNumberMask.Size = New System.Drawing.Size(255, 24)
        Me.txtRoomNumberMask.TabIndex = 125
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(9, 354)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(194, 20)
        Me.Label18.TabIndex = 124
        Me.Label18.Text = "Room Number Mask:"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDefaultGuestNo
        '
        Me.txtDefaultGuestNo.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDefaultGuestNo.ClearIsBackSpace = False
        Me.txtDefaultGuestNo.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDefaultGuestNo.Location = New System.Drawing.Point(208, 324)
        Me.txtDefaultGuestNo.LookFeel = CustomControl.InputBox.enumLookAndFeel.PosLink
        Me.txtDefaultGuestNo.MaxLength = 30
        Me.txtDefaultGuestNo.Name = "txtDefaultGuestNo"
        Me.txtDefaultGuestNo.PopUpTitle = ""
        Me.txtDefaultGuestNo.PopupType = CustomControl.InputBox.MaskOptions.NumericKeyPad
        Me.txtDefaultGuestNo.Size = New System.Drawing.Size(111, 24)
        Me.txtDefaultGuestNo.TabIndex = 123
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(9, 324)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(194, 20)
        Me.Label17.TabIndex = 122
        Me.Label17.Text = "Default Guest No:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDefaultRevenueCentre
        '
        Me.txtDefaultRevenueCentre.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDefaultRevenueCentre.ClearIsBackSpace = False
        Me.txtDefaultRevenueCentre.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDefaultRevenueCentre.Location = New System.Drawing.Point(208, 294)
        Me.txtDefaultRevenueCentre.LookFeel = CustomControl.InputBox.enumLookAndFeel.PosLink
        Me.txtDefaultRevenueCentre.MaxLength = 30
        Me.txtDefaultRevenueCentre.Name = "txtDefaultRevenueCentre"
        Me.txtDefaultRevenueCentre.PopUpTitle = ""
        Me.txtDefaultRevenueCentre.PopupType = CustomControl.InputBox.MaskOptions.NumericKeyPad
        Me.txtDefaultRevenueCentre.Size = New System.Drawing.Size(111, 24)
        Me.txtDefaultRevenueCentre.TabIndex = 121
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(9, 294)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(194, 20)
        Me.Label16.TabIndex = 120
        Me.Label16.Text = "Default Revenue Centre:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDefaultServingTime
        '
        Me.txtDefaultServingTime.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDefaultServingTime.ClearIsBackSpace = False
        Me.txtDefaultServingTime.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDefaultServingTime.Location = New System.Drawing.Point(208, 264)
        Me.txtDefaultServingTime.LookFeel = CustomControl.InputBox.enumLookAndFeel.PosLink
        Me.txtDefaultServingTime.MaxLength = 30
        Me.txtDefaultServingTime.Name = "txtDefaultServingTime"
        Me.txtDefaultServingTime.PopUpTitle = ""
        Me.txtDefaultServingTime.PopupType = CustomControl.InputBox.MaskOptions.NumericKeyPad
        Me.txtDefaultServingTime.Size = New System.Drawing.Size(111, 24)
        Me.txtDefaultServingTime.TabIndex = 119
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(9, 264)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(194, 20)
        Me.Label15.TabIndex = 118
        Me.Label15.Text = "Default Serving Time:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(6, 236)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(196, 20)
        Me.Label14.TabIndex = 113
        Me.Label14.Text = "Rooms Printer:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comRoomsPrinter
        '
        Me.comRoomsPrinter.BackgroundColour = System.Drawing.Color.White
        Me.comRoomsPrinter.BeepDisabled = False
        Me.comRoomsPrinter.ButtonColour = System.Drawing.Color.Empty
        Me.comRoomsPrinter.ButtonTextColour = System.Drawing.Color.Empty
        Me.comRoomsPrinter.ButtonTheme = CustomControl.fsButton.Themes.DefaultTheme
        Me.comRoomsPrinter.Location = New System.Drawing.Point(208, 233)
        Me.comRoomsPrinter.MaxDropItems = 10
        Me.comRoomsPrinter.Name = "comRoomsPrinter"
        Me.comRoomsPrinter.SelectedIndex = 0
        Me.comRoomsPrinter.SelectedItem = Nothing
        Me.comRoomsPrinter.SingleClickSelection = True
        Me.comRoomsPrinter.Size = New System.Drawing.Size(219, 23)
        Me.comRoomsPrinter.TabIndex = 112
        Me.comRoomsPrinter.Text = "ComboBoxEx21"
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(6, 179)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(196, 20)
        Me.Label13.TabIndex = 111
        Me.Label13.Text = "Service Charge Posting Code:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comServiceChargePostingCode
        '
        Me.comServiceChargePostingCode.BackgroundColour = System.Drawing.Color.White
        Me.comServiceChargePostingCode.BeepDisabled = False
        Me.comServiceChargePostingCode.ButtonColour = System.Drawing.Color.Empty
        Me.comServiceChargePostingCode.ButtonTextColour = System.Drawing.Color.Empty
        Me.comServiceChargePostingCode.ButtonTheme = CustomControl.fsButton.Themes.DefaultTheme
        Me.comServiceChargePostingCode.Location = New System.Drawing.Point(208, 176)
        Me.comServiceChargePostingCode.MaxDropItems = 10
        Me.comServiceChargePostingCode.Name = "comServiceChargePostingCode"
        Me.comServiceChargePostingCode.SelectedIndex = 0
        Me.comServiceChargePostingCode.SelectedItem = Nothing
        Me.comServiceChargePostingCode.SingleClickSelection = True
        Me.comServiceChargePostingCode.Size = New System.Drawing.Size(219, 23)
        Me.comServiceChargePostingCode.TabIndex = 110
        Me.comServiceChargePostingCode.Text = "ComboBoxEx21"
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(6, 150)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(196, 20)
        Me.Label12.TabIndex = 109
        Me.Label12.Text = "Tips Posting Code:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comTipsPostingCode
        '
        Me.comTipsPostingCode.BackgroundColour = System.Drawing.Color.White
        Me.comTipsPostingCode.BeepDisabled = False
        Me.comTipsPostingCode.ButtonColour = System.Drawing.Color.Empty
        Me.comTipsPostingCode.ButtonTextColour = System.Drawing.Color.Empty
        Me.comTipsPostingCode.ButtonTheme = CustomControl.fsButton.Themes.DefaultTheme
        Me.comTipsPostingCode.Location = New System.Drawing.Point(208, 147)
        Me.comTipsPostingCode.MaxDropItems = 10
        Me.comTipsPostingCode.Name = "comTipsPostingCode"
        Me.comTipsPostingCode.SelectedIndex = 0
        Me.comTipsPostingCode.SelectedItem = Nothing
        Me.comTipsPostingCode.SingleClickSelection = True
        Me.comTipsPostingCode.Size = New System.Drawing.Size(219, 23)
        Me.comTipsPostingCode.TabIndex = 108
        Me.comTipsPostingCode.Text = "ComboBoxEx21"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(6, 122)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(196, 20)
        Me.Label9.TabIndex = 103
        Me.Label9.Text = "Posting Method:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comPostingMethod
        '
        Me.comPostingMethod.BackgroundColour = System.Drawing.Color.White
        Me.comPostingMethod.BeepDisabled = False
        Me.comPostingMethod.ButtonColour = System.Drawing.Color.Empty
        Me.comPostingMethod.ButtonTextColour = System.Drawing.Color.Empty
        Me.comPostingMethod.ButtonTheme = CustomControl.fsButton.Themes.DefaultTheme
        Me.comPostingMethod.Location = New System.Drawing.Point(208, 119)
        Me.comPostingMethod.MaxDropItems = 10
        Me.comPostingMethod.Name = "comPostingMethod"
        Me.comPostingMethod.SelectedIndex = 0
        Me.comPostingMethod.SelectedItem = Nothing
        Me.comPostingMethod.SingleClickSelection = True
        Me.comPostingMethod.Size = New System.Drawing.Size(219, 23)
        Me.comPostingMethod.TabIndex = 102
        Me.comPostingMethod.Text = "ComboBoxEx21"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(6, 65)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(133, 20)
        Me.Label1.TabIndex = 101
        Me.Label1.Text = "Interface:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comInterface
        '
        Me.comInterface.BackgroundColour = System.Drawing.Color.White
        Me.comInterface.BeepDisabled = False
        Me.comInterface.ButtonColour = System.Drawing.Color.Empty
        Me.comInterface.ButtonTextColour = System.Drawing.Color.Empty
        Me.comInterface.ButtonTheme = CustomControl.fsButton.Themes.DefaultTheme
        Me.comInterface.Location = New System.Drawing.Point(143, 62)
        Me.comInterface.MaxDropItems = 10
        Me.comInterface.Name = "comInterface"
        Me.comInterface.SelectedIndex = 0
        Me.comInterface.SelectedItem = Nothing
        Me.comInterface.SingleClickSelection = True
        Me.comInterface.Size = New System.Drawing.Size(284, 23)
        Me.comInterface.TabIndex = 100
        Me.comInterface.Text = "comInterface"
        '
        'txtRoomAreaID
        '
        Me.txtRoomAreaID.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtRoomAreaID.ClearIsBackSpace = False
        Me.txtRoomAreaID.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtRoomAreaID.Location = New System.Drawing.Point(143, 34)
        Me.txtRoomAreaID.LookFeel = CustomControl.InputBox.enumLookAndFeel.PosLink
        Me.txtRoomAreaID.MaxLength = 30
        Me.txtRoomAreaID.Name = "txtRoomAreaID"
        Me.txtRoomAreaID.PopUpTitle = ""
        Me.txtRoomAreaID.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumericKeyBoard
        Me.txtRoomAreaID.Size = New System.Drawing.Size(284, 24)
        Me.txtRoomAreaID.TabIndex = 99
        '
        'lblRoomAreaID
        '
        Me.lblRoomAreaID.Location = New System.Drawing.Point(5, 34)
        Me.lblRoomAreaID.Name = "lblRoomAreaID"
        Me.lblRoomAreaID.Size = New System.Drawing.Size(133, 20)
        Me.lblRoomAreaID.TabIndex = 98
        Me.lblRoomAreaID.Text = "Area ID:"
        Me.lblRoomAreaID.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkDisabled
        '
        Me.chkDisabled.AutoSize = True
        Me.chkDisabled.BackColor = System.Drawing.Color.Transparent
        Me.chkDisabled.Location = New System.Drawing.Point(143, 93)
        Me.chkDisabled.Name = "chkDisabled"
        Me.chkDisabled.Size = New System.Drawing.Size(75, 19)
        Me.chkDisabled.TabIndex = 97
        Me.chkDisabled.Text = "Disabled"
        Me.chkDisabled.UseVisualStyleBackColor = False
        '
        'txtRoomSiteID
        '
        Me.txtRoomSiteID.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtRoomSiteID.ClearIsBackSpace = False
        Me.txtRoomSiteID.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtRoomSiteID.Location = New System.Drawing.Point(143, 6)
        Me.txtRoomSiteID.LookFeel = CustomControl.InputBox.enumLookAndFeel.PosLink
        Me.txtRoomSiteID.MaxLength = 30
        Me.txtRoomSiteID.Name = "txtRoomSiteID"
        Me.txtRoomSiteID.PopUpTitle = ""
        Me.txtRoomSiteID.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumericKeyBoard
        Me.txtRoomSiteID.Size = New System.Drawing.Size(284, 24)
        Me.txtRoomSiteID.TabIndex = 96
        '
        'lblRoomSiteID
        '
        Me.lblRoomSiteID.Location = New System.Drawing.Point(5, 6)
        Me.lblRoomSiteID.Name = "lblRoomSiteID"
        Me.lblRoomSiteID.Size = New System.Drawing.Size(133, 20)
        Me.lblRoomSiteID.TabIndex = 95
        Me.lblRoomSiteID.Text = "Site ID:"
        Me.lblRoomSiteID.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.txtIPPort)
        Me.TabPage2.Controls.Add(Me.lblIPPort)
        Me.TabPage2.Controls.Add(Me.chkRTSEnable)
        Me.TabPage2.Controls.Add(Me.chkDTREnable)
        Me.TabPage2.Controls.Add(Me.lblConnectedToEcr)
        Me.TabPage2.Controls.Add(Me.comConnectedToEcr)
        Me.TabPage2.Controls.Add(Me.lblHandshake)
        Me.TabPage2.Controls.Add(Me.comHandshake)
        Me.TabPage2.Controls.Add(Me.lblStopBits)
        Me.TabPage2.Controls.Add(Me.comStopBits)
        Me.TabPage2.Controls.Add(Me.lblParity)
        Me.TabPage2.Controls.Add(Me.comParity)
        Me.TabPage2.Controls.Add(Me.lblDataBits)
        Me.TabPage2.Controls.Add(Me.comDataBits)
        Me.TabPage2.Controls.Add(Me.lblBaudRate)
        Me.TabPage2.Controls.Add(Me.comBaudRate)
        Me.TabPage2.Controls.Add(Me.lblComPort)
        Me.TabPage2.Controls.Add(Me.comComPort)
        Me.TabPage2.Controls.Add(Me.txtPassword)
        Me.TabPage2.Controls.Add(Me.lblPassword)
        Me.TabPage2.Controls.Add(Me.txtUserName)
        Me.TabPage2.Controls.Add(Me.lblUserName)
        Me.TabPage2.Controls.Add(Me.txtTimeOut)
        Me.TabPage2.Controls.Add(Me.lblTimeout)
        Me.TabPage2.Controls.Add(Me.txtURL)
        Me.TabPage2.Controls.Add(Me.lblURL)
        Me.TabPage2.Controls.Add(Me.lblCommsMode)
        Me.TabPage2.Controls.Add(Me.comCommsMode)
        Me.TabPage2.Location = New System.Drawing.Point(4, 24)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(622, 377)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Connection Details"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'txtIPPort
        '
        Me.txtIPPort.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtIPPort.ClearIsBackSpace = False
        Me.txtIPPort.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtIPPort.Location = New System.Drawing.Point(177, 400)
        Me.txtIPPort.LookFeel = CustomControl.InputBox.enumLookAndFeel.PosLink
        Me.txtIPPort.MaxLength = 30
        Me.txtIPPort.Name = "txtIPPort"
        Me.txtIPPort.PopUpTitle = ""
        Me.txtIPPort.PopupType = CustomControl.InputBox.MaskOptions.NumericKeyPad
        Me.txtIPPort.Size = New System.Drawing.Size(111, 24)
        Me.txtIPPort.TabIndex = 139
        '
        'lblIPPort
        '
        Me.lblIPPort.Location = New System.Drawing.Point(8, 400)
        Me.lblIPPort.Name = "lblIPPort"
        Me.lblIPPort.Size = New System.Drawing.Size(162, 20)
        Me.lblIPPort.TabIndex = 138
        Me.lblIPPort.Text = "IP Port:"
        Me.lblIPPort.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkRTSEnable
        '
        Me.chkRTSEnable.AutoSize = True
        Me.chkRTSEnable.Location = New System.Drawing.Point(177, 351)
        Me.chkRTSEnable.Name = "chkRTSEnable"
        Me.chkRTSEnable.Size = New System.Drawing.Size(99, 19)
        Me.chkRTSEnable.TabIndex = 137
        Me.chkRTSEnable.Text = "RTS Enabled"
        Me.chkRTSEnable.UseVisualStyleBackColor = True
        '
        'chkDTREnable
        '
        Me.chkDTREnable.AutoSize = True
        Me.chkDTREnable.Location = New System.Drawing.Point(177, 326)
        Me.chkDTREnable.Name = "chkDTREnable"
        Me.chkDTREnable.Size = New System.Drawing.Size(100, 19)
        Me.chkDTREnable.TabIndex = 136
        Me.chkDTREnable.Text = "DTR Enabled"
        Me.chkDTREnable.UseVisualStyleBackColor = True
        '
        'lblConnectedToEcr
        '
        Me.lblConnectedToEcr.Location = New System.Drawing.Point(9, 379)
        Me.lblConnectedToEcr.Name = "lblConnectedToEcr"
        Me.lblConnectedToEcr.Size = New System.Drawing.Size(162, 20)
        Me.lblConnectedToEcr.TabIndex = 135
        Me.lblConnectedToEcr.Text = "Connected To Terminal:"
        Me.lblConnectedToEcr.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comConnectedToEcr
        '
        Me.comConnectedToEcr.BackgroundColour = System.Drawing.Color.White
        Me.comConnectedToEcr.BeepDisabled = False
        Me.comConnectedToEcr.ButtonColour = System.Drawing.Color.Empty
        Me.comConnectedToEcr.ButtonTextColour = System.Drawing.Color.Empty
        Me.comConnectedToEcr.ButtonTheme = CustomControl.fsButton.Themes.DefaultTheme
        Me.comConnectedToEcr.Location = New System.Drawing.Point(177, 376)
        Me.comConnectedToEcr.MaxDropItems = 10
        Me.comConnectedToEcr.Name = "comConnectedToEcr"
        Me.comConnectedToEcr.SelectedIndex = 0
        Me.comConnectedToEcr.SelectedItem = Nothing
        Me.comConnectedToEcr.SingleClickSelection = True
        Me.comConnectedToEcr.Size = New System.Drawing.Size(134, 23)
        Me.comConnectedToEcr.TabIndex = 134
        Me.comConnectedToEcr.Text = "comConnectedToEcr"
        '
        'lblHandshake
        '
        Me.lblHandshake.Location = New System.Drawing.Point(9, 303)
        Me.lblHandshake.Name = "lblHandshake"
        Me.lblHandshake.Size = New System.Drawing.Size(162, 20)
        Me.lblHandshake.TabIndex = 133
        Me.lblHandshake.Text = "Handshake:"
        Me.lblHandshake.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comHandshake
        '
        Me.comHandshake.BackgroundColour = System.Drawing.Color.White
        Me.comHandshake.BeepDisabled = False
        Me.comHandshake.ButtonColour = System.Drawing.Color.Empty
        Me.comHandshake.ButtonTextColour = System.Drawing.Color.Empty
        Me.comHandshake.ButtonTheme = CustomControl.fsButton.Themes.DefaultTheme
        Me.comHandshake.Location = New System.Drawing.Point(177, 300)
        Me.comHandshake.MaxDropItems = 10
        Me.comHandshake.Name = "comHandshake"
        Me.comHandshake.SelectedIndex = 0
        Me.comHandshake.SelectedItem = Nothing
        Me.comHandshake.SingleClickSelection = True
        Me.comHandshake.Size = New System.Drawing.Size(134, 23)
        Me.comHandshake.TabIndex = 132
        Me.comHandshake.Text = "comParity"
        '
        'lblStopBits
        '
        Me.lblStopBits.Location = New System.Drawing.Point(9, 274)
        Me.lblStopBits.Name = "lblStopBits"
        Me.lblStopBits.Size = New System.Drawing.Size(162, 20)
        Me.lblStopBits.TabIndex = 131
        Me.lblStopBits.Text = "Stop Bits:"
        Me.lblStopBits.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comStopBits
        '
        Me.comStopBits.BackgroundColour = System.Drawing.Color.White
        Me.comStopBits.BeepDisabled = False
        Me.comStopBits.ButtonColour = System.Drawing.Color.Empty
        Me.comStopBits.ButtonTextColour = System.Drawing.Color.Empty
        Me.comStopBits.ButtonTheme = CustomControl.fsButton.Themes.DefaultTheme
        Me.comStopBits.Location = New System.Drawing.Point(177, 271)
        Me.comStopBits.MaxDropItems = 10
        Me.comStopBits.Name = "comStopBits"
        Me.comStopBits.SelectedIndex = 0
        Me.comStopBits.SelectedItem = Nothing
        Me.comStopBits.SingleClickSelection = True
        Me.comStopBits.Size = New System.Drawing.Size(134, 23)
        Me.comStopBits.TabIndex = 130
        Me.comStopBits.Text = "comParity"
        '
        'lblParity
        '
        Me.lblParity.Location = New System.Drawing.Point(9, 245)
        Me.lblParity.Name = "lblParity"
        Me.lblParity.Size = New System.Drawing.Size(162, 20)
        Me.lblParity.TabIndex = 129
        Me.lblParity.Text = "Parity:"
        Me.lblParity.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comParity
        '
        Me.comParity.BackgroundColour = System.Drawing.Color.White
        Me.comParity.BeepDisabled = False
        Me.comParity.ButtonColour = System.Drawing.Color.Empty
        Me.comParity.ButtonTextColour = System.Drawing.Color.Empty
        Me.comParity.ButtonTheme = CustomControl.fsButton.Themes.DefaultTheme
        Me.comParity.Location = New System.Drawing.Point(177, 242)
        Me.comParity.MaxDropItems = 10
        Me.comParity.Name = "comParity"
        Me.comParity.SelectedIndex = 0
        Me.comParity.SelectedItem = Nothing
        Me.comParity.SingleClickSelection = True
        Me.comParity.Size = New System.Drawing.Size(134, 23)
        Me.comParity.TabIndex = 128
        Me.comParity.Text = "comParity"
        '
        'lblDataBits
        '
        Me.lblDataBits.Location = New System.Drawing.Point(9, 216)
        Me.lblDataBits.Name = "lblDataBits"
        Me.lblDataBits.Size = New System.Drawing.Size(162, 20)
        Me.lblDataBits.TabIndex = 127
        Me.lblDataBits.Text = "Data Bits:"
        Me.lblDataBits.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comDataBits
        '
        Me.comDataBits.BackgroundColour = System.Drawing.Color.White
        Me.comDataBits.BeepDisabled = False
        Me.comDataBits.ButtonColour = System.Drawing.Color.Empty
        Me.comDataBits.ButtonTextColour = System.Drawing.Color.Empty
        Me.comDataBits.ButtonTheme = CustomControl.fsButton.Themes.DefaultTheme
        Me.comDataBits.Location = New System.Drawing.Point(177, 213)
        Me.comDataBits.MaxDropItems = 10
        Me.comDataBits.Name = "comDataBits"
        Me.comDataBits.SelectedIndex = 0
        Me.comDataBits.SelectedItem = Nothing
        Me.comDataBits.SingleClickSelection = True
        Me.comDataBits.Size = New System.Drawing.Size(134, 23)
        Me.comDataBits.TabIndex = 126
        Me.comDataBits.Text = "ComboBoxEx26"
        '
        'lblBaudRate
        '
        Me.lblBaudRate.Location = New System.Drawing.Point(9, 187)
        Me.lblBaudRate.Name = "lblBaudRate"
        Me.lblBaudRate.Size = New System.Drawing.Size(162, 20)
        Me.lblBaudRate.TabIndex = 125
        Me.lblBaudRate.Text = "Baud Rate:"
        Me.lblBaudRate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comBaudRate
        '
        Me.comBaudRate.BackgroundColour = System.Drawing.Color.White
        Me.comBaudRate.BeepDisabled = False
        Me.comBaudRate.ButtonColour = System.Drawing.Color.Empty
        Me.comBaudRate.ButtonTextColour = System.Drawing.Color.Empty
        Me.comBaudRate.ButtonTheme = CustomControl.fsButton.Themes.DefaultTheme
        Me.comBaudRate.Location = New System.Drawing.Point(177, 184)
        Me.comBaudRate.MaxDropItems = 10
        Me.comBaudRate.Name = "comBaudRate"
        Me.comBaudRate.SelectedIndex = 0
        Me.comBaudRate.SelectedItem = Nothing
        Me.comBaudRate.SingleClickSelection = True
        Me.comBaudRate.Size = New System.Drawing.Size(134, 23)
        Me.comBaudRate.TabIndex = 124
        Me.comBaudRate.Text = "ComboBoxEx26"
        '
        'lblComPort
        '
        Me.lblComPort.Location = New System.Drawing.Point(9, 158)
        Me.lblComPort.Name = "lblComPort"
        Me.lblComPort.Size = New System.Drawing.Size(162, 20)
        Me.lblComPort.TabIndex = 123
        Me.lblComPort.Text = "Com Port:"
        Me.lblComPort.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comComPort
        '
        Me.comComPort.BackgroundColour = System.Drawing.Color.White
        Me.comComPort.BeepDisabled = False
        Me.comComPort.ButtonColour = System.Drawing.Color.Empty
        Me.comComPort.ButtonTextColour = System.Drawing.Color.Empty
        Me.comComPort.ButtonTheme = CustomControl.fsButton.Themes.DefaultTheme
        Me.comComPort.Location = New System.Drawing.Point(177, 155)
        Me.comComPort.MaxDropItems = 10
        Me.comComPort.Name = "comComPort"
        Me.comComPort.SelectedIndex = 0
        Me.comComPort.SelectedItem = Nothing
        Me.comComPort.SingleClickSelection = True
        Me.comComPort.Size = New System.Drawing.Size(134, 23)
        Me.comComPort.TabIndex = 122
        Me.comComPort.Text = "ComboBoxEx26"
        '
        'txtPassword
        '
        Me.txtPassword.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtPassword.ClearIsBackSpace = False
        Me.txtPassword.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtPassword.Location = New System.Drawing.Point(177, 125)
        Me.txtPassword.LookFeel = CustomControl.InputBox.enumLookAndFeel.PosLink
        Me.txtPassword.MaxLength = 30
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PopUpTitle = ""
        Me.txtPassword.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumericKeyBoard
        Me.txtPassword.Size = New System.Drawing.Size(284, 24)
        Me.txtPassword.TabIndex = 121
        '
        'lblPassword
        '
        Me.lblPassword.Location = New System.Drawing.Point(9, 129)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(162, 20)
        Me.lblPassword.TabIndex = 120
        Me.lblPassword.Text = "Password:"
        Me.lblPassword.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtUserName
        '
        Me.txtUserName.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtUserName.ClearIsBackSpace = False
        Me.txtUserName.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtUserName.Location = New System.Drawing.Point(177, 95)
        Me.txtUserName.LookFeel = CustomControl.InputBox.enumLookAndFeel.PosLink
        Me.txtUserName.MaxLength = 30
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.PopUpTitle = ""
        Me.txtUserName.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumericKeyBoard
        Me.txtUserName.Size = New System.Drawing.Size(284, 24)
        Me.txtUserName.TabIndex = 119
        '
        'lblUserName
        '
        Me.lblUserName.Location = New System.Drawing.Point(8, 95)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(162, 20)
        Me.lblUserName.TabIndex = 118
        Me.lblUserName.Text = "User Name:"
        Me.lblUserName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtTimeOut
        '
        Me.txtTimeOut.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtTimeOut.ClearIsBackSpace = False
        Me.txtTimeOut.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtTimeOut.Location = New System.Drawing.Point(177, 65)
        Me.txtTimeOut.LookFeel = CustomControl.InputBox.enumLookAndFeel.PosLink
        Me.txtTimeOut.MaxLength = 30
        Me.txtTimeOut.Name = "txtTimeOut"
        Me.txtTimeOut.PopUpTitle = ""
        Me.txtTimeOut.PopupType = CustomControl.InputBox.MaskOptions.NumericKeyPad
        Me.txtTimeOut.Size = New System.Drawing.Size(111, 24)
        Me.txtTimeOut.TabIndex = 117
        '
        'lblTimeout
        '
        Me.lblTimeout.Location = New System.Drawing.Point(8, 65)
        Me.lblTimeout.Name = "lblTimeout"
        Me.lblTimeout.Size = New System.Drawing.Size(162, 20)
        Me.lblTimeout.TabIndex = 116
        Me.lblTimeout.Text = "TimeOut:"
        Me.lblTimeout.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtURL
        '
        Me.txtURL.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtURL.ClearIsBackSpace = False
        Me.txtURL.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtURL.Location = New System.Drawing.Point(172, 35)
        Me.txtURL.LookFeel = CustomControl.InputBox.enumLookAndFeel.PosLink
        Me.txtURL.MaxLength = 30
        Me.txtURL.Name = "txtURL"
        Me.txtURL.PopUpTitle = ""
        Me.txtURL.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumericKeyBoard
        Me.txtURL.Size = New System.Drawing.Size(431, 24)
        Me.txtURL.TabIndex = 115
        '
        'lblURL
        '
        Me.lblURL.Location = New System.Drawing.Point(8, 35)
        Me.lblURL.Name = "lblURL"
        Me.lblURL.Size = New System.Drawing.Size(162, 20)
        Me.lblURL.TabIndex = 114
        Me.lblURL.Text = "URL:"
        Me.lblURL.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCommsMode
        '
        Me.lblCommsMode.Location = New System.Drawing.Point(5, 9)
        Me.lblCommsMode.Name = "lblCommsMode"
        Me.lblCommsMode.Size = New System.Drawing.Size(162, 20)
        Me.lblCommsMode.TabIndex = 113
        Me.lblCommsMode.Text = "Comms Mode:"
        Me.lblCommsMode.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCommsMode
        '
        Me.comCommsMode.BackgroundColour = System.Drawing.Color.White
        Me.comCommsMode.BeepDisabled = False
        Me.comCommsMode.ButtonColour = System.Drawing.Color.Empty
        Me.comCommsMode.ButtonTextColour = System.Drawing.Color.Empty
        Me.comCommsMode.ButtonTheme = CustomControl.fsButton.Themes.DefaultTheme
        Me.comCommsMode.Location = New System.Drawing.Point(173, 6)
        Me.comCommsMode.MaxDropItems = 10
        Me.comCommsMode.Name = "comCommsMode"
        Me.comCommsMode.SelectedIndex = 0
        Me.comCommsMode.SelectedItem = Nothing
        Me.comCommsMode.SingleClickSelection = True
        Me.comCommsMode.Size = New System.Drawing.Size(167, 23)
        Me.comCommsMode.TabIndex = 112
        Me.comCommsMode.Text = "comCommsMode"
        '
        'TabPage8
        '
        Me.TabPage8.Controls.Add(Me.Label3)
        Me.TabPage8.Controls.Add(Me.comGuestLineHeaderFormat)
        Me.TabPage8.Controls.Add(Me.FlagsControl1)
        Me.TabPage8.Location = New System.Drawing.Point(4, 24)
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.Size = New System.Drawing.Size(622, 377)
        Me.TabPage8.TabIndex = 7
        Me.TabPage8.Text = "Flags1"
        Me.TabPage8.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 251)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(154, 20)
        Me.Label3.TabIndex = 115
        Me.Label3.Text = "GuestLine Header Format:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comGuestLineHeaderFormat
        '
        Me.comGuestLineHeaderFormat.BackgroundColour = System.Drawing.Color.White
        Me.comGuestLineHeaderFormat.BeepDisabled = False
        Me.comGuestLineHeaderFormat.ButtonColour = System.Drawing.Color.Empty
        Me.comGuestLineHeaderFormat.ButtonTextColour = System.Drawing.Color.Empty
        Me.comGuestLineHeaderFormat.ButtonTheme = CustomControl.fsButton.Themes.DefaultTheme
        Me.comGuestLineHeaderFormat.Location = New System.Drawing.Point(168, 250)
        Me.comGuestLineHeaderFormat.MaxDropItems = 10
        Me.comGuestLineHeaderFormat.Name = "comGuestLineHeaderFormat"
        Me.comGuestLineHeaderFormat.SelectedIndex = 0
        Me.comGuestLineHeaderFormat.SelectedItem = Nothing
        Me.comGuestLineHeaderFormat.SingleClickSelection = True
        Me.comGuestLineHeaderFormat.Size = New System.Drawing.Size(219, 23)
        Me.comGuestLineHeaderFormat.TabIndex = 114
        Me.comGuestLineHeaderFormat.Text = "comGuestLineHeaderFormat"
        '
        'FlagsControl1
        '
        Me.FlagsControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlagsControl1.Flag = 0L
        Me.FlagsControl1.Location = New System.Drawing.Point(4, 4)
        Me.FlagsControl1.Name = "FlagsControl1"
        Me.FlagsControl1.SingleColMode = False
        Me.FlagsControl1.Size = New System.Drawing.Size(615, 203)
        Me.FlagsControl1.TabIndex = 0
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.btnDeleteShiftNo)
        Me.TabPage3.Controls.Add(Me.btnAddNewShiftNo)
        Me.TabPage3.Controls.Add(Me.lstShiftNumbers)
        Me.TabPage3.Location = New System.Drawing.Point(4, 24)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(622, 377)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Shift Numbers"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'btnDeleteShiftNo
        '
        Me.btnDeleteShiftNo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteShiftNo.BackColor = System.Drawing.Color.Transparent
        Me.btnDeleteShiftNo.ButtonTheme = CustomControl.fsButton.Themes.WhiteTheme
        Me.btnDeleteShiftNo.DisableClick = False
        Me.btnDeleteShiftNo.Location = New System.Drawing.Point(528, 342)
        Me.btnDeleteShiftNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnDeleteShiftNo.Name = "btnDeleteShiftNo"
        Me.btnDeleteShiftNo.Size = New System.Drawing.Size(88, 30)
        Me.btnDeleteShiftNo.TabIndex = 88
        Me.btnDeleteShiftNo.Text = "Delete"
        Me.btnDeleteShiftNo.TextPosition = CustomControl.Theme.TextAlignment.Left
        Me.btnDeleteShiftNo.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnAddNewShiftNo
        '
        Me.btnAddNewShiftNo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNewShiftNo.BackColor = System.Drawing.Color.Transparent
        Me.btnAddNewShiftNo.ButtonTheme = CustomControl.fsButton.Themes.WhiteTheme
        Me.btnAddNewShiftNo.DisableClick = False
        Me.btnAddNewShiftNo.Location = New System.Drawing.Point(436, 342)
        Me.btnAddNewShiftNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnAddNewShiftNo.Name = "btnAddNewShiftNo"
        Me.btnAddNewShiftNo.Size = New System.Drawing.Size(86, 30)
        Me.btnAddNewShiftNo.TabIndex = 87
        Me.btnAddNewShiftNo.Text = "Add New"
        Me.btnAddNewShiftNo.TextPosition = CustomControl.Theme.TextAlignment.Left
        Me.btnAddNewShiftNo.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'lstShiftNumbers
        '
        Me.lstShiftNumbers.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstShiftNumbers.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstShiftNumbers.FullRowSelect = True
        Me.lstShiftNumbers.HideSelection = False
        Me.lstShiftNumbers.Location = New System.Drawing.Point(6, 5)
        Me.lstShiftNumbers.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lstShiftNumbers.MultiSelect = False
        Me.lstShiftNumbers.Name = "lstShiftNumbers"
        Me.lstShiftNumbers.Size = New System.Drawing.Size(610, 333)
        Me.lstShiftNumbers.TabIndex = 80
        Me.lstShiftNumbers.UseCompatibleStateImageBehavior = False
        Me.lstShiftNumbers.View = System.Windows.Forms.View.Details
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.btnGetPMSItemCodes)
        Me.TabPage4.Controls.Add(Me.btnPMSItemDelete)
        Me.TabPage4.Controls.Add(Me.btnPMSItemAddNew)
        Me.TabPage4.Controls.Add(Me.lstPMSItemCodes)
        Me.TabPage4.Location = New System.Drawing.Point(4, 24)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(622, 377)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "PMS Item Analysis Codes"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'btnGetPMSItemCodes
        '
        Me.btnGetPMSItemCodes.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnGetPMSItemCodes.BackColor = System.Drawing.Color.Transparent
        Me.btnGetPMSItemCodes.ButtonTheme = CustomControl.fsButton.Themes.WhiteTheme
        Me.btnGetPMSItemCodes.DisableClick = False
        Me.btnGetPMSItemCodes.Location = New System.Drawing.Point(6, 342)
        Me.btnGetPMSItemCodes.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnGetPMSItemCodes.Name = "btnGetPMSItemCodes"
        Me.btnGetPMSItemCodes.Size = New System.Drawing.Size(120, 30)
        Me.btnGetPMSItemCodes.TabIndex = 92
        Me.btnGetPMSItemCodes.Text = "Get PMS Codes"
        Me.btnGetPMSItemCodes.TextPosition = CustomControl.Theme.TextAlignment.Left
        Me.btnGetPMSItemCodes.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnPMSItemDelete
        '
        Me.btnPMSItemDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPMSItemDelete.BackColor = System.Drawing.Color.Transparent
        Me.btnPMSItemDelete.ButtonTheme = CustomControl.fsButton.Themes.WhiteTheme
        Me.btnPMSItemDelete.DisableClick = False
        Me.btnPMSItemDelete.Location = New System.Drawing.Point(528, 342)
        Me.btnPMSItemDelete.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnPMSItemDelete.Name = "btnPMSItemDelete"
        Me.btnPMSItemDelete.Size = New System.Drawing.Size(88, 30)
        Me.btnPMSItemDelete.TabIndex = 91
        Me.btnPMSItemDelete.Text = "Delete"
        Me.btnPMSItemDelete.TextPosition = CustomControl.Theme.TextAlignment.Left
        Me.btnPMSItemDelete.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnPMSItemAddNew
        '
        Me.btnPMSItemAddNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPMSItemAddNew.BackColor = System.Drawing.Color.Transparent
        Me.btnPMSItemAddNew.ButtonTheme = CustomControl.fsButton.Themes.WhiteTheme
        Me.btnPMSItemAddNew.DisableClick = False
        Me.btnPMSItemAddNew.Location = New System.Drawing.Point(436, 342)
        Me.btnPMSItemAddNew.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnPMSItemAddNew.Name = "btnPMSItemAddNew"
        Me.btnPMSItemAddNew.Size = New System.Drawing.Size(86, 30)
        Me.btnPMSItemAddNew.TabIndex = 90
        Me.btnPMSItemAddNew.Text = "Add New"
        Me.btnPMSItemAddNew.TextPosition = CustomControl.Theme.TextAlignment.Left
        Me.btnPMSItemAddNew.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'lstPMSItemCodes
        '
        Me.lstPMSItemCodes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstPMSItemCodes.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstPMSItemCodes.FullRowSelect = True
        Me.lstPMSItemCodes.HideSelection = False
        Me.lstPMSItemCodes.Location = New System.Drawing.Point(6, 5)
        Me.lstPMSItemCodes.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lstPMSItemCodes.MultiSelect = False
        Me.lstPMSItemCodes.Name = "lstPMSItemCodes"
        Me.lstPMSItemCodes.Size = New System.Drawing.Size(610, 333)
        Me.lstPMSItemCodes.TabIndex = 89
        Me.lstPMSItemCodes.UseCompatibleStateImageBehavior = False
        Me.lstPMSItemCodes.View = System.Windows.Forms.View.Details
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.btnGetPMSMediaCodes)
        Me.TabPage5.Controls.Add(Me.btnPMSMediaDelete)
        Me.TabPage5.Controls.Add(Me.btnPMSMediaAddNew)
        Me.TabPage5.Controls.Add(Me.lstPMSMediaCodes)
        Me.TabPage5.Location = New System.Drawing.Point(4, 24)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(622, 377)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "PMS Media Analysis Codes"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'btnGetPMSMediaCodes
        '
        Me.btnGetPMSMediaCodes.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnGetPMSMediaCodes.BackColor = System.Drawing.Color.Transparent
        Me.btnGetPMSMediaCodes.ButtonTheme = CustomControl.fsButton.Themes.WhiteTheme
        Me.btnGetPMSMediaCodes.DisableClick = False
        Me.btnGetPMSMediaCodes.Location = New System.Drawing.Point(6, 342)
        Me.btnGetPMSMediaCodes.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnGetPMSMediaCodes.Name = "btnGetPMSMediaCodes"
        Me.btnGetPMSMediaCodes.Size = New System.Drawing.Size(120, 30)
        Me.btnGetPMSMediaCodes.TabIndex = 93
        Me.btnGetPMSMediaCodes.Text = "Get PMS Codes"
        Me.btnGetPMSMediaCodes.TextPosition = CustomControl.Theme.TextAlignment.Left
        Me.btnGetPMSMediaCodes.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnPMSMediaDelete
        '
        Me.btnPMSMediaDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPMSMediaDelete.BackColor = System.Drawing.Color.Transparent
        Me.btnPMSMediaDelete.ButtonTheme = CustomControl.fsButton.Themes.WhiteTheme
        Me.btnPMSMediaDelete.DisableClick = False
        Me.btnPMSMediaDelete.Location = New System.Drawing.Point(528, 342)
        Me.btnPMSMediaDelete.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnPMSMediaDelete.Name = "btnPMSMediaDelete"
        Me.btnPMSMediaDelete.Size = New System.Drawing.Size(88, 30)
        Me.btnPMSMediaDelete.TabIndex = 91
        Me.btnPMSMediaDelete.Text = "Delete"
        Me.btnPMSMediaDelete.TextPosition = CustomControl.Theme.TextAlignment.Left
        Me.btnPMSMediaDelete.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnPMSMediaAddNew
        '
        Me.btnPMSMediaAddNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPMSMediaAddNew.BackColor = System.Drawing.Color.Transparent
        Me.btnPMSMediaAddNew.ButtonTheme = CustomControl.fsButton.Themes.WhiteTheme
        Me.btnPMSMediaAddNew.DisableClick = False
        Me.btnPMSMediaAddNew.Location = New System.Drawing.Point(436, 342)
        Me.btnPMSMediaAddNew.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnPMSMediaAddNew.Name = "btnPMSMediaAddNew"
        Me.btnPMSMediaAddNew.Size = New System.Drawing.Size(86, 30)
        Me.btnPMSMediaAddNew.TabIndex = 90
        Me.btnPMSMediaAddNew.Text = "Add New"
        Me.btnPMSMediaAddNew.TextPosition = CustomControl.Theme.TextAlignment.Left
        Me.btnPMSMediaAddNew.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'lstPMSMediaCodes
        '
        Me.lstPMSMediaCodes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstPMSMediaCodes.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstPMSMediaCodes.FullRowSelect = True
        Me.lstPMSMediaCodes.HideSelection = False
        Me.lstPMSMediaCodes.Location = New System.Drawing.Point(6, 5)
        Me.lstPMSMediaCodes.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lstPMSMediaCodes.MultiSelect = False
        Me.lstPMSMediaCodes.Name = "lstPMSMediaCodes"
        Me.lstPMSMediaCodes.Size = New System.Drawing.Size(610, 333)
        Me.lstPMSMediaCodes.TabIndex = 89
        Me.lstPMSMediaCodes.UseCompatibleStateImageBehavior = False
        Me.lstPMSMediaCodes.View = System.Windows.Forms.View.Details
        '
        'TabPage6
        '
        Me.TabPage6.Controls.Add(Me.btnDeleteItemMapping)
        Me.TabPage6.Controls.Add(Me.btnAddItemMapping)
        Me.TabPage6.Controls.Add(Me.treeItemMappings)
        Me.TabPage6.Location = New System.Drawing.Point(4, 24)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Size = New System.Drawing.Size(622, 377)
        Me.TabPage6.TabIndex = 5
        Me.TabPage6.Text = "Item Charge Code Mappings"
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'btnDeleteItemMapping
        '
        Me.btnDeleteItemMapping.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteItemMapping.BackColor = System.Drawing.Color.Transparent
        Me.btnDeleteItemMapping.ButtonTheme = CustomControl.fsButton.Themes.WhiteTheme
        Me.btnDeleteItemMapping.DisableClick = False
        Me.btnDeleteItemMapping.Location = New System.Drawing.Point(528, 393)
        Me.btnDeleteItemMapping.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnDeleteItemMapping.Name = "btnDeleteItemMapping"
        Me.btnDeleteItemMapping.Size = New System.Drawing.Size(88, 30)
        Me.btnDeleteItemMapping.TabIndex = 93
        Me.btnDeleteItemMapping.Text = "Delete"
        Me.btnDeleteItemMapping.TextPosition = CustomControl.Theme.TextAlignment.Left
        Me.btnDeleteItemMapping.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnAddItemMapping
        '
        Me.btnAddItemMapping.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddItemMapping.BackColor = System.Drawing.Color.Transparent
        Me.btnAddItemMapping.ButtonTheme = CustomControl.fsButton.Themes.WhiteTheme
        Me.btnAddItemMapping.DisableClick = False
        Me.btnAddItemMapping.Location = New System.Drawing.Point(436, 393)
        Me.btnAddItemMapping.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnAddItemMapping.Name = "btnAddItemMapping"
        Me.btnAddItemMapping.Size = New System.Drawing.Size(86, 30)
        Me.btnAddItemMapping.TabIndex = 92
        Me.btnAddItemMapping.Text = "Add New"
        Me.btnAddItemMapping.TextPosition = CustomControl.Theme.TextAlignment.Left
        Me.btnAddItemMapping.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'treeItemMappings
        '
        Me.treeItemMappings.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.treeItemMappings.ColStartPosition = 100
        Me.treeItemMappings.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawText
        Me.treeItemMappings.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.treeItemMappings.FullRowSelect = True
        Me.treeItemMappings.Location = New System.Drawing.Point(6, 5)
        Me.treeItemMappings.Name = "treeItemMappings"
        Me.treeItemMappings.Size = New System.Drawing.Size(610, 383)
        Me.treeItemMappings.TabIndex = 81
        Me.treeItemMappings.ToggleChecks = False
        '
        'TabPage7
        '
        Me.TabPage7.Controls.Add(Me.btnDeleteMadiaMapping)
        Me.TabPage7.Controls.Add(Me.btnAddMediaMapping)
        Me.TabPage7.Controls.Add(Me.treeMediaMappings)
        Me.TabPage7.Location = New System.Drawing.Point(4, 24)
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.Size = New System.Drawing.Size(622, 377)
        Me.TabPage7.TabIndex = 6
        Me.TabPage7.Text = "Media Charge Code Mappings"
        Me.TabPage7.UseVisualStyleBackColor = True
        '
        'btnDeleteMadiaMapping
        '
        Me.btnDeleteMadiaMapping.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteMadiaMapping.BackColor = System.Drawing.Color.Transparent
        Me.btnDeleteMadiaMapping.ButtonTheme = CustomControl.fsButton.Themes.WhiteTheme
        Me.btnDeleteMadiaMapping.DisableClick = False
        Me.btnDeleteMadiaMapping.Location = New System.Drawing.Point(528, 342)
        Me.btnDeleteMadiaMapping.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnDeleteMadiaMapping.Name = "btnDeleteMadiaMapping"
        Me.btnDeleteMadiaMapping.Size = New System.Drawing.Size(88, 30)
        Me.btnDeleteMadiaMapping.TabIndex = 96
        Me.btnDeleteMadiaMapping.Text = "Delete"
        Me.btnDeleteMadiaMapping.TextPosition = CustomControl.Theme.TextAlignment.Left
        Me.btnDeleteMadiaMapping.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnAddMediaMapping
        '
        Me.btnAddMediaMapping.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddMediaMapping.BackColor = System.Drawing.Color.Transparent
        Me.btnAddMediaMapping.ButtonTheme = CustomControl.fsButton.Themes.WhiteTheme
        Me.btnAddMediaMapping.DisableClick = False
        Me.btnAddMediaMapping.Location = New System.Drawing.Point(436, 342)
        Me.btnAddMediaMapping.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnAddMediaMapping.Name = "btnAddMediaMapping"
        Me.btnAddMediaMapping.Size = New System.Drawing.Size(86, 30)
        Me.btnAddMediaMapping.TabIndex = 95
        Me.btnAddMediaMapping.Text = "Add New"
        Me.btnAddMediaMapping.TextPosition = CustomControl.Theme.TextAlignment.Left
        Me.btnAddMediaMapping.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'treeMediaMappings
        '
        Me.treeMediaMappings.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.treeMediaMappings.ColStartPosition = 100
        Me.treeMediaMappings.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawText
        Me.treeMediaMappings.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.treeMediaMappings.FullRowSelect = True
        Me.treeMediaMappings.Location = New System.Drawing.Point(6, 4)
        Me.treeMediaMappings.Name = "treeMediaMappings"
        Me.treeMediaMappings.Size = New System.Drawing.Size(610, 333)
        Me.treeMediaMappings.TabIndex = 94
        Me.treeMediaMappings.ToggleChecks = False
        '
        'lblPaidOutPostingCode
        '
        Me.lblPaidOutPostingCode.Location = New System.Drawing.Point(6, 208)
        Me.lblPaidOutPostingCode.Name = "lblPaidOutPostingCode"
        Me.lblPaidOutPostingCode.Size = New System.Drawing.Size(196, 20)
        Me.lblPaidOutPostingCode.TabIndex = 127
        Me.lblPaidOutPostingCode.Text = "Petty Cash Posting Code:"
        Me.lblPaidOutPostingCode.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comPaidOutPostingCode
        '
        Me.comPaidOutPostingCode.BackgroundColour = System.Drawing.Color.White
        Me.comPaidOutPostingCode.BeepDisabled = False
        Me.comPaidOutPostingCode.ButtonColour = System.Drawing.Color.Empty
        Me.comPaidOutPostingCode.ButtonTextColour = System.Drawing.Color.Empty
        Me.comPaidOutPostingCode.ButtonTheme = CustomControl.fsButton.Themes.DefaultTheme
        Me.comPaidOutPostingCode.Location = New System.Drawing.Point(208, 205)
        Me.comPaidOutPostingCode.MaxDropItems = 10
        Me.comPaidOutPostingCode.Name = "comPaidOutPostingCode"
        Me.comPaidOutPostingCode.SelectedIndex = 0
        Me.comPaidOutPostingCode.SelectedItem = Nothing
        Me.comPaidOutPostingCode.SingleClickSelection = True
        Me.comPaidOutPostingCode.Size = New System.Drawing.Size(219, 23)
        Me.comPaidOutPostingCode.TabIndex = 126
        Me.comPaidOutPostingCode.Text = "comPaidOutPostingCode"
        '
        'frmRoomSiteIDS
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(664, 562)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmRoomSiteIDS"
        Me.OKButtonVisible = True
        Me.Title = "Room Site IDs"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage8.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage6.ResumeLayout(False)
        Me.TabPage7.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
