Partial Class frmPlus
    Inherits PosLink.frmProgramBase

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtOffset = New System.Windows.Forms.TextBox()
        Me.chkDisabled = New System.Windows.Forms.CheckBox()
        Me.txtDescription = New CustomControl.InputBox()
        Me.comPrintGroup = New CustomControl.ComboBoxEx()
        Me.comSalesGroup = New CustomControl.ComboBoxEx()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.txtCondPrice18 = New CustomControl.InputBox()
        Me.txtCondPrice17 = New CustomControl.InputBox()
        Me.txtCondPrice16 = New CustomControl.InputBox()
        Me.txtCondPrice15 = New CustomControl.InputBox()
        Me.txtCondPrice14 = New CustomControl.InputBox()
        Me.txtCondPrice13 = New CustomControl.InputBox()
        Me.txtCondPrice12 = New CustomControl.InputBox()
        Me.txtCondPrice11 = New CustomControl.InputBox()
        Me.txtCondPrice10 = New CustomControl.InputBox()
        Me.txtModPrice18 = New CustomControl.InputBox()
        Me.txtModPrice17 = New CustomControl.InputBox()
        Me.txtModPrice16 = New CustomControl.InputBox()
        Me.txtModPrice15 = New CustomControl.InputBox()
        Me.txtModPrice14 = New CustomControl.InputBox()
        Me.txtModPrice13 = New CustomControl.InputBox()
        Me.txtModPrice12 = New CustomControl.InputBox()
        Me.txtModPrice11 = New CustomControl.InputBox()
        Me.txtModPrice10 = New CustomControl.InputBox()
        Me.lblModDesc18 = New System.Windows.Forms.Label()
        Me.lblModDesc17 = New System.Windows.Forms.Label()
        Me.lblModDesc16 = New System.Windows.Forms.Label()
        Me.lblModDesc15 = New System.Windows.Forms.Label()
        Me.lblModDesc14 = New System.Windows.Forms.Label()
        Me.lblModDesc13 = New System.Windows.Forms.Label()
        Me.lblModDesc12 = New System.Windows.Forms.Label()
        Me.lblModDesc11 = New System.Windows.Forms.Label()
        Me.lblModDesc10 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.txtCondPrice09 = New CustomControl.InputBox()
        Me.txtCondPrice08 = New CustomControl.InputBox()
        Me.txtCondPrice07 = New CustomControl.InputBox()
        Me.txtCondPrice06 = New CustomControl.InputBox()
        Me.txtCondPrice05 = New CustomControl.InputBox()
        Me.txtCondPrice04 = New CustomControl.InputBox()
        Me.txtCondPrice03 = New CustomControl.InputBox()
        Me.txtCondPrice02 = New CustomControl.InputBox()
        Me.txtCondPrice01 = New CustomControl.InputBox()
        Me.txtModPrice9 = New CustomControl.InputBox()
        Me.txtModPrice8 = New CustomControl.InputBox()
        Me.txtModPrice7 = New CustomControl.InputBox()
        Me.txtModPrice6 = New CustomControl.InputBox()
        Me.txtModPrice5 = New CustomControl.InputBox()
        Me.txtModPrice4 = New CustomControl.InputBox()
        Me.txtModPrice3 = New CustomControl.InputBox()
        Me.txtModPrice2 = New CustomControl.InputBox()
        Me.txtModPrice1 = New CustomControl.InputBox()
        Me.comPriceLevel = New CustomControl.ComboBoxEx()
        Me.lblModDesc9 = New System.Windows.Forms.Label()
        Me.lblModDesc8 = New System.Windows.Forms.Label()
        Me.lblModDesc7 = New System.Windows.Forms.Label()
        Me.lblModDesc6 = New System.Windows.Forms.Label()
        Me.lblModDesc5 = New System.Windows.Forms.Label()
        Me.lblModDesc4 = New System.Windows.Forms.Label()
        Me.lblModDesc3 = New System.Windows.Forms.Label()
        Me.lblModDesc2 = New System.Windows.Forms.Label()
        Me.lblModDesc1 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TabPageCondLists = New System.Windows.Forms.TabPage()
        Me.comTriggerList10 = New CustomControl.ComboBoxEx()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.comTriggerList09 = New CustomControl.ComboBoxEx()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.comTriggerList08 = New CustomControl.ComboBoxEx()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.comTriggerList07 = New CustomControl.ComboBoxEx()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.comTriggerList06 = New CustomControl.ComboBoxEx()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.comTriggerList05 = New CustomControl.ComboBoxEx()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.comTriggerList04 = New CustomControl.ComboBoxEx()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.comTriggerList03 = New CustomControl.ComboBoxEx()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.comTriggerList02 = New CustomControl.ComboBoxEx()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.comTriggerList01 = New CustomControl.ComboBoxEx()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.TabPageBarcodes = New System.Windows.Forms.TabPage()
        Me.btnAddBarcode = New System.Windows.Forms.Button()
        Me.btnRemoveBarcode = New System.Windows.Forms.Button()
        Me.ListBoxExBarcodes = New CustomControl.ListBoxEx(Me.components)
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.comPriorityKPPrinter = New CustomControl.ComboBoxEx()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.KPFlags = New CustomControl.FlagsControl()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.comPrinterControlFlagsFrom = New CustomControl.ComboBoxEx()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.PrinterControlFlags = New CustomControl.FlagsControl()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Flags1 = New CustomControl.FlagsControl()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.comDRSValue = New CustomControl.ComboBoxEx()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.txtShelfLife = New CustomControl.InputBox()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.chkIsMealDeal = New System.Windows.Forms.CheckBox()
        Me.txtModifier1Suffix = New CustomControl.InputBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.txtModifier1Prefix = New CustomControl.InputBox()
        Me.lblModifier1Prefix = New System.Windows.Forms.Label()
        Me.txtEmployeePointsValue = New CustomControl.InputBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.txtCoversQtyFactor = New CustomControl.InputBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.txtCookingTimeMins = New CustomControl.InputBox()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.comPlayLinkGroup = New CustomControl.ComboBoxEx()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.txtChargeTime = New CustomControl.InputBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.comTaxCode = New CustomControl.ComboBoxEx()
        Me.lblTaxRate = New System.Windows.Forms.Label()
        Me.txtBonusPoints = New CustomControl.InputBox()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.txtMaxOpenValue = New CustomControl.InputBox()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.txtMinOpenValue = New CustomControl.InputBox()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.txtReportQtyFactor = New CustomControl.InputBox()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.txtNonLoopCondimentAfterXItems = New CustomControl.InputBox()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.txtMaxMultiPly = New CustomControl.InputBox()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.txtMinMultiPly = New CustomControl.InputBox()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.comCreditPluType = New CustomControl.ComboBoxEx()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.txtTicketsToPrint = New CustomControl.InputBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.comRoomChargeCode = New CustomControl.ComboBoxEx()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.txtMaxQtyPerSale = New CustomControl.InputBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtAgeLimit = New CustomControl.InputBox()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.TabPage10 = New System.Windows.Forms.TabPage()
        Me.Flags2 = New CustomControl.FlagsControl()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.FsButton1 = New CustomControl.fsButton()
        Me.NotesInputKeyboard = New CustomControl.OnScreenKeyboard()
        Me.comImage = New CustomControl.ComboBoxEx()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.txtNotes = New System.Windows.Forms.TextBox()
        Me.TabPage7 = New System.Windows.Forms.TabPage()
        Me.comPriorityKVPrinter = New CustomControl.ComboBoxEx()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.comQSRItemType = New CustomControl.ComboBoxEx()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.KVFlags = New CustomControl.FlagsControl()
        Me.TabPage8 = New System.Windows.Forms.TabPage()
        Me.chkDisableWhenZero = New System.Windows.Forms.CheckBox()
        Me.chkCountDownEnabled = New System.Windows.Forms.CheckBox()
        Me.txtPluCountDownLevel = New CustomControl.InputBox()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.TabPage9 = New System.Windows.Forms.TabPage()
        Me.lstBaskets = New CustomControl.RoundedListview()
        Me.TabTaxGroups = New System.Windows.Forms.TabPage()
        Me.btnaddRule = New CustomControl.fsButton()
        Me.treeTaxGroupLinks = New CustomControl.TriStateTreeViewEx()
        Me.tabDietReq = New System.Windows.Forms.TabPage()
        Me.lstDietRequirements = New CustomControl.RoundedListview()
        Me.tabPluOptions = New System.Windows.Forms.TabPage()
        Me.TreeGlobalFlags = New CustomControl.TriStateTreeViewEx()
        Me.comPluOptionsList = New CustomControl.ComboBoxEx()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.tabDietarySuitability = New System.Windows.Forms.TabPage()
        Me.lstDietSuitability = New CustomControl.RoundedListview()
        Me.comContainsDeitarySuitability = New CustomControl.ComboBoxEx()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.tabAllergens = New System.Windows.Forms.TabPage()
        Me.ComboBoxEx1 = New CustomControl.ComboBoxEx()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.tabVariants = New System.Windows.Forms.TabPage()
        Me.btnDeleteVariants = New CustomControl.fsButton()
        Me.btnAddNewVariants = New CustomControl.fsButton()
        Me.lstVariants = New System.Windows.Forms.ListView()
        Me.comKeyboardGroup = New CustomControl.ComboBoxEx()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.comPromptGroup = New CustomControl.ComboBoxEx()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.txtKPDescription = New CustomControl.InputBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.txtReceiptDescription = New CustomControl.InputBox()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.txtSecondaryDescription = New CustomControl.InputBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPageCondLists.SuspendLayout()
        Me.TabPageBarcodes.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage10.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.TabPage7.SuspendLayout()
        Me.TabPage8.SuspendLayout()
        Me.TabPage9.SuspendLayout()
        Me.TabTaxGroups.SuspendLayout()
        Me.tabDietReq.SuspendLayout()
        Me.tabPluOptions.SuspendLayout()
        Me.tabDietarySuitability.SuspendLayout()
        Me.tabAllergens.SuspendLayout()
        Me.tabVariants.SuspendLayout()
        Me.SuspendLayout()
        'Label6
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(10, 31)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(166, 19)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Plu No:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtOffset
        Me.txtOffset.Location = New System.Drawing.Point(183, 31)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(180, 21)
        Me.txtOffset.TabIndex = 76
        'chkDisabled
        Me.chkDisabled.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkDisabled.AutoSize = True
        Me.chkDisabled.Location = New System.Drawing.Point(623, 60)
        Me.chkDisabled.Name = "chkDisabled"
        Me.chkDisabled.Size = New System.Drawing.Size(102, 19)
        Me.chkDisabled.TabIndex = 84
        Me.chkDisabled.Text = "PLU Disabled"
        Me.chkDisabled.UseVisualStyleBackColor = True
        'txtDescription
        Me.txtDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.ClearIsBackSpace = False
        Me.txtDescription.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDescription.Location = New System.Drawing.Point(182, 57)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopUpTitle = ""
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.msAnyString
        Me.txtDescription.Size = New System.Drawing.Size(424, 22)
        Me.txtDescription.TabIndex = 83
        'comPrintGroup
        Me.comPrintGroup.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comPrintGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comPrintGroup.FormattingEnabled = True
        Me.comPrintGroup.Location = New System.Drawing.Point(182, 181)
        Me.comPrintGroup.Name = "comPrintGroup"
        Me.comPrintGroup.Size = New System.Drawing.Size(191, 22)
        Me.comPrintGroup.TabIndex = 82
        'comSalesGroup
        Me.comSalesGroup.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comSalesGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comSalesGroup.FormattingEnabled = True
        Me.comSalesGroup.Location = New System.Drawing.Point(182, 157)
        Me.comSalesGroup.Name = "comSalesGroup"
        Me.comSalesGroup.Size = New System.Drawing.Size(191, 22)
        Me.comSalesGroup.TabIndex = 81
        'Label3
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(10, 181)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(166, 22)
        Me.Label3.TabIndex = 80
        Me.Label3.Text = "Print Group:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'Label2
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(10, 157)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(166, 22)
        Me.Label2.TabIndex = 78
        Me.Label2.Text = "Sales Group:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'Label4
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(10, 57)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(166, 22)
        Me.Label4.TabIndex = 77
        Me.Label4.Text = "Description:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'TabControl1
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPageCondLists)
        Me.TabControl1.Controls.Add(Me.TabPageBarcodes)
        Me.TabControl1.Controls.Add(Me.TabPage6)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage10)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Controls.Add(Me.TabPage7)
        Me.TabControl1.Controls.Add(Me.TabPage8)
        Me.TabControl1.Controls.Add(Me.TabPage9)
        Me.TabControl1.Controls.Add(Me.TabTaxGroups)
        Me.TabControl1.Controls.Add(Me.tabDietReq)
        Me.TabControl1.Controls.Add(Me.tabPluOptions)
        Me.TabControl1.Controls.Add(Me.tabDietarySuitability)
        Me.TabControl1.Controls.Add(Me.tabAllergens)
        Me.TabControl1.Controls.Add(Me.tabVariants)
        Me.TabControl1.Location = New System.Drawing.Point(6, 209)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(869, 387)
        Me.TabControl1.TabIndex = 79
        'TabPage1
        Me.TabPage1.Controls.Add(Me.Label26)
        Me.TabPage1.Controls.Add(Me.Label28)
        Me.TabPage1.Controls.Add(Me.txtCondPrice18)
        Me.TabPage1.Controls.Add(Me.txtCondPrice17)
        Me.TabPage1.Controls.Add(Me.txtCondPrice16)
        Me.TabPage1.Controls.Add(Me.txtCondPrice15)
        Me.TabPage1.Controls.Add(Me.txtCondPrice14)
        Me.TabPage1.Controls.Add(Me.txtCondPrice13)
        Me.TabPage1.Controls.Add(Me.txtCondPrice12)
        Me.TabPage1.Controls.Add(Me.txtCondPrice11)
        Me.TabPage1.Controls.Add(Me.txtCondPrice10)
        Me.TabPage1.Controls.Add(Me.txtModPrice18)
        Me.TabPage1.Controls.Add(Me.txtModPrice17)
        Me.TabPage1.Controls.Add(Me.txtModPrice16)
        Me.TabPage1.Controls.Add(Me.txtModPrice15)
        Me.TabPage1.Controls.Add(Me.txtModPrice14)
        Me.TabPage1.Controls.Add(Me.txtModPrice13)
        Me.TabPage1.Controls.Add(Me.txtModPrice12)
        Me.TabPage1.Controls.Add(Me.txtModPrice11)
        Me.TabPage1.Controls.Add(Me.txtModPrice10)
        Me.TabPage1.Controls.Add(Me.lblModDesc18)
        Me.TabPage1.Controls.Add(Me.lblModDesc17)
        Me.TabPage1.Controls.Add(Me.lblModDesc16)
        Me.TabPage1.Controls.Add(Me.lblModDesc15)
        Me.TabPage1.Controls.Add(Me.lblModDesc14)
        Me.TabPage1.Controls.Add(Me.lblModDesc13)
        Me.TabPage1.Controls.Add(Me.lblModDesc12)
        Me.TabPage1.Controls.Add(Me.lblModDesc11)
        Me.TabPage1.Controls.Add(Me.lblModDesc10)
        Me.TabPage1.Controls.Add(Me.Label27)
        Me.TabPage1.Controls.Add(Me.Label51)
        Me.TabPage1.Controls.Add(Me.txtCondPrice09)
        Me.TabPage1.Controls.Add(Me.txtCondPrice08)
        Me.TabPage1.Controls.Add(Me.txtCondPrice07)
        Me.TabPage1.Controls.Add(Me.txtCondPrice06)
        Me.TabPage1.Controls.Add(Me.txtCondPrice05)
        Me.TabPage1.Controls.Add(Me.txtCondPrice04)
        Me.TabPage1.Controls.Add(Me.txtCondPrice03)
        Me.TabPage1.Controls.Add(Me.txtCondPrice02)
        Me.TabPage1.Controls.Add(Me.txtCondPrice01)
        Me.TabPage1.Controls.Add(Me.txtModPrice9)
        Me.TabPage1.Controls.Add(Me.txtModPrice8)
        Me.TabPage1.Controls.Add(Me.txtModPrice7)
        Me.TabPage1.Controls.Add(Me.txtModPrice6)
        Me.TabPage1.Controls.Add(Me.txtModPrice5)
        Me.TabPage1.Controls.Add(Me.txtModPrice4)
        Me.TabPage1.Controls.Add(Me.txtModPrice3)
        Me.TabPage1.Controls.Add(Me.txtModPrice2)
        Me.TabPage1.Controls.Add(Me.txtModPrice1)
        Me.TabPage1.Controls.Add(Me.comPriceLevel)
        Me.TabPage1.Controls.Add(Me.lblModDesc9)
        Me.TabPage1.Controls.Add(Me.lblModDesc8)
        Me.TabPage1.Controls.Add(Me.lblModDesc7)
        Me.TabPage1.Controls.Add(Me.lblModDesc6)
        Me.TabPage1.Controls.Add(Me.lblModDesc5)
        Me.TabPage1.Controls.Add(Me.lblModDesc4)
        Me.TabPage1.Controls.Add(Me.lblModDesc3)
        Me.TabPage1.Controls.Add(Me.lblModDesc2)
        Me.TabPage1.Controls.Add(Me.lblModDesc1)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Location = New System.Drawing.Point(4, 24)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(861, 359)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Prices"
        Me.TabPage1.UseVisualStyleBackColor = True
        'Label26
        Me.Label26.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(475, 32)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(106, 20)
        Me.Label26.TabIndex = 91
        Me.Label26.Text = "Sales Price:"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'Label28
        Me.Label28.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label28.Location = New System.Drawing.Point(586, 32)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(106, 20)
        Me.Label28.TabIndex = 90
        Me.Label28.Text = "Condiment Price:"
        Me.Label28.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'txtCondPrice18
        Me.txtCondPrice18.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice18.ClearIsBackSpace = False
        Me.txtCondPrice18.DecimalPlaces = 2
        Me.txtCondPrice18.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtCondPrice18.Location = New System.Drawing.Point(588, 267)
        Me.txtCondPrice18.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtCondPrice18.Name = "txtCondPrice18"
        Me.txtCondPrice18.PopUpTitle = ""
        Me.txtCondPrice18.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtCondPrice18.Size = New System.Drawing.Size(103, 20)
        Me.txtCondPrice18.TabIndex = 89
        'txtCondPrice17
        Me.txtCondPrice17.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice17.ClearIsBackSpace = False
        Me.txtCondPrice17.DecimalPlaces = 2
        Me.txtCondPrice17.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtCondPrice17.Location = New System.Drawing.Point(588, 242)
        Me.txtCondPrice17.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtCondPrice17.Name = "txtCondPrice17"
        Me.txtCondPrice17.PopUpTitle = ""
        Me.txtCondPrice17.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtCondPrice17.Size = New System.Drawing.Size(103, 20)
        Me.txtCondPrice17.TabIndex = 88
        'txtCondPrice16
        Me.txtCondPrice16.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice16.ClearIsBackSpace = False
        Me.txtCondPrice16.DecimalPlaces = 2
        Me.txtCondPrice16.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtCondPrice16.Location = New System.Drawing.Point(588, 216)
        Me.txtCondPrice16.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtCondPrice16.Name = "txtCondPrice16"
        Me.txtCondPrice16.PopUpTitle = ""
        Me.txtCondPrice16.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtCondPrice16.Size = New System.Drawing.Size(103, 20)
        Me.txtCondPrice16.TabIndex = 87
        'txtCondPrice15
        Me.txtCondPrice15.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice15.ClearIsBackSpace = False
        Me.txtCondPrice15.DecimalPlaces = 2
        Me.txtCondPrice15.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtCondPrice15.Location = New System.Drawing.Point(588, 190)
        Me.txtCondPrice15.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtCondPrice15.Name = "txtCondPrice15"
        Me.txtCondPrice15.PopUpTitle = ""
        Me.txtCondPrice15.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtCondPrice15.Size = New System.Drawing.Size(103, 20)
        Me.txtCondPrice15.TabIndex = 86
        'txtCondPrice14
        Me.txtCondPrice14.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice14.ClearIsBackSpace = False
        Me.txtCondPrice14.DecimalPlaces = 2
        Me.txtCondPrice14.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtCondPrice14.Location = New System.Drawing.Point(588, 163)
        Me.txtCondPrice14.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtCondPrice14.Name = "txtCondPrice14"
        Me.txtCondPrice14.PopUpTitle = ""
        Me.txtCondPrice14.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtCondPrice14.Size = New System.Drawing.Size(103, 20)
        Me.txtCondPrice14.TabIndex = 85
        'txtCondPrice13
        Me.txtCondPrice13.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice13.ClearIsBackSpace = False
        Me.txtCondPrice13.DecimalPlaces = 2
        Me.txtCondPrice13.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtCondPrice13.Location = New System.Drawing.Point(588, 137)
        Me.txtCondPrice13.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtCondPrice13.Name = "txtCondPrice13"
        Me.txtCondPrice13.PopUpTitle = ""
        Me.txtCondPrice13.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtCondPrice13.Size = New System.Drawing.Size(103, 20)
        Me.txtCondPrice13.TabIndex = 84
        'txtCondPrice12
        Me.txtCondPrice12.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice12.ClearIsBackSpace = False
        Me.txtCondPrice12.DecimalPlaces = 2
        Me.txtCondPrice12.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtCondPrice12.Location = New System.Drawing.Point(588, 112)
        Me.txtCondPrice12.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtCondPrice12.Name = "txtCondPrice12"
        Me.txtCondPrice12.PopUpTitle = ""
        Me.txtCondPrice12.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtCondPrice12.Size = New System.Drawing.Size(103, 20)
        Me.txtCondPrice12.TabIndex = 83
        'txtCondPrice11
        Me.txtCondPrice11.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice11.ClearIsBackSpace = False
        Me.txtCondPrice11.DecimalPlaces = 2
        Me.txtCondPrice11.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtCondPrice11.Location = New System.Drawing.Point(588, 86)
        Me.txtCondPrice11.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtCondPrice11.Name = "txtCondPrice11"
        Me.txtCondPrice11.PopUpTitle = ""
        Me.txtCondPrice11.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtCondPrice11.Size = New System.Drawing.Size(103, 20)
        Me.txtCondPrice11.TabIndex = 82
        'txtCondPrice10
        Me.txtCondPrice10.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice10.ClearIsBackSpace = False
        Me.txtCondPrice10.DecimalPlaces = 2
        Me.txtCondPrice10.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtCondPrice10.Location = New System.Drawing.Point(588, 60)
        Me.txtCondPrice10.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtCondPrice10.Name = "txtCondPrice10"
        Me.txtCondPrice10.PopUpTitle = ""
        Me.txtCondPrice10.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtCondPrice10.Size = New System.Drawing.Size(103, 20)
        Me.txtCondPrice10.TabIndex = 81
        'txtModPrice18
        Me.txtModPrice18.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice18.ClearIsBackSpace = False
        Me.txtModPrice18.DecimalPlaces = 2
        Me.txtModPrice18.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtModPrice18.Location = New System.Drawing.Point(478, 267)
        Me.txtModPrice18.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtModPrice18.Name = "txtModPrice18"
        Me.txtModPrice18.PopUpTitle = ""
        Me.txtModPrice18.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtModPrice18.Size = New System.Drawing.Size(103, 20)
        Me.txtModPrice18.TabIndex = 80
        'txtModPrice17
        Me.txtModPrice17.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice17.ClearIsBackSpace = False
        Me.txtModPrice17.DecimalPlaces = 2
        Me.txtModPrice17.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtModPrice17.Location = New System.Drawing.Point(478, 242)
        Me.txtModPrice17.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtModPrice17.Name = "txtModPrice17"
        Me.txtModPrice17.PopUpTitle = ""
        Me.txtModPrice17.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtModPrice17.Size = New System.Drawing.Size(103, 20)
        Me.txtModPrice17.TabIndex = 79
        'txtModPrice16
        Me.txtModPrice16.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice16.ClearIsBackSpace = False
        Me.txtModPrice16.DecimalPlaces = 2
        Me.txtModPrice16.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtModPrice16.Location = New System.Drawing.Point(478, 216)
        Me.txtModPrice16.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtModPrice16.Name = "txtModPrice16"
        Me.txtModPrice16.PopUpTitle = ""
        Me.txtModPrice16.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtModPrice16.Size = New System.Drawing.Size(103, 20)
        Me.txtModPrice16.TabIndex = 78
        'txtModPrice15
        Me.txtModPrice15.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice15.ClearIsBackSpace = False
        Me.txtModPrice15.DecimalPlaces = 2
        Me.txtModPrice15.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtModPrice15.Location = New System.Drawing.Point(478, 190)
        Me.txtModPrice15.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtModPrice15.Name = "txtModPrice15"
        Me.txtModPrice15.PopUpTitle = ""
        Me.txtModPrice15.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtModPrice15.Size = New System.Drawing.Size(103, 20)
        Me.txtModPrice15.TabIndex = 77
        'txtModPrice14
        Me.txtModPrice14.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice14.ClearIsBackSpace = False
        Me.txtModPrice14.DecimalPlaces = 2
        Me.txtModPrice14.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtModPrice14.Location = New System.Drawing.Point(478, 163)
        Me.txtModPrice14.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtModPrice14.Name = "txtModPrice14"
        Me.txtModPrice14.PopUpTitle = ""
        Me.txtModPrice14.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtModPrice14.Size = New System.Drawing.Size(103, 20)
        Me.txtModPrice14.TabIndex = 76
        'txtModPrice13
        Me.txtModPrice13.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice13.ClearIsBackSpace = False
        Me.txtModPrice13.DecimalPlaces = 2
        Me.txtModPrice13.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtModPrice13.Location = New System.Drawing.Point(478, 137)
        Me.txtModPrice13.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtModPrice13.Name = "txtModPrice13"
        Me.txtModPrice13.PopUpTitle = ""
        Me.txtModPrice13.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtModPrice13.Size = New System.Drawing.Size(103, 20)
        Me.txtModPrice13.TabIndex = 75
        'txtModPrice12
        Me.txtModPrice12.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice12.ClearIsBackSpace = False
        Me.txtModPrice12.DecimalPlaces = 2
        Me.txtModPrice12.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtModPrice12.Location = New System.Drawing.Point(478, 112)
        Me.txtModPrice12.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtModPrice12.Name = "txtModPrice12"
        Me.txtModPrice12.PopUpTitle = ""
        Me.txtModPrice12.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtModPrice12.Size = New System.Drawing.Size(103, 20)
        Me.txtModPrice12.TabIndex = 74
        'txtModPrice11
        Me.txtModPrice11.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice11.ClearIsBackSpace = False
        Me.txtModPrice11.DecimalPlaces = 2
        Me.txtModPrice11.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtModPrice11.Location = New System.Drawing.Point(478, 86)
        Me.txtModPrice11.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtModPrice11.Name = "txtModPrice11"
        Me.txtModPrice11.PopUpTitle = ""
        Me.txtModPrice11.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtModPrice11.Size = New System.Drawing.Size(103, 20)
        Me.txtModPrice11.TabIndex = 73
        'txtModPrice10
        Me.txtModPrice10.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice10.ClearIsBackSpace = False
        Me.txtModPrice10.DecimalPlaces = 2
        Me.txtModPrice10.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtModPrice10.Location = New System.Drawing.Point(478, 60)
        Me.txtModPrice10.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtModPrice10.Name = "txtModPrice10"
        Me.txtModPrice10.PopUpTitle = ""
        Me.txtModPrice10.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtModPrice10.Size = New System.Drawing.Size(103, 20)
        Me.txtModPrice10.TabIndex = 72
        'lblModDesc18
        Me.lblModDesc18.Location = New System.Drawing.Point(352, 267)
        Me.lblModDesc18.Name = "lblModDesc18"
        Me.lblModDesc18.Size = New System.Drawing.Size(122, 20)
        Me.lblModDesc18.TabIndex = 71
        Me.lblModDesc18.Text = "Modifier 18:"
        Me.lblModDesc18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'lblModDesc17
        Me.lblModDesc17.Location = New System.Drawing.Point(352, 242)
        Me.lblModDesc17.Name = "lblModDesc17"
        Me.lblModDesc17.Size = New System.Drawing.Size(122, 20)
        Me.lblModDesc17.TabIndex = 70
        Me.lblModDesc17.Text = "Modifier 17:"
        Me.lblModDesc17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'lblModDesc16
        Me.lblModDesc16.Location = New System.Drawing.Point(352, 216)
        Me.lblModDesc16.Name = "lblModDesc16"
        Me.lblModDesc16.Size = New System.Drawing.Size(122, 20)
        Me.lblModDesc16.TabIndex = 69
        Me.lblModDesc16.Text = "Modifier 16:"
        Me.lblModDesc16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'lblModDesc15
        Me.lblModDesc15.Location = New System.Drawing.Point(352, 190)
        Me.lblModDesc15.Name = "lblModDesc15"
        Me.lblModDesc15.Size = New System.Drawing.Size(122, 20)
        Me.lblModDesc15.TabIndex = 68
        Me.lblModDesc15.Text = "Modifier 15:"
        Me.lblModDesc15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'lblModDesc14
        Me.lblModDesc14.Location = New System.Drawing.Point(352, 163)
        Me.lblModDesc14.Name = "lblModDesc14"
        Me.lblModDesc14.Size = New System.Drawing.Size(122, 20)
        Me.lblModDesc14.TabIndex = 67
        Me.lblModDesc14.Text = "Modifier 14:"
        Me.lblModDesc14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'lblModDesc13
        Me.lblModDesc13.Location = New System.Drawing.Point(352, 137)
        Me.lblModDesc13.Name = "lblModDesc13"
        Me.lblModDesc13.Size = New System.Drawing.Size(122, 20)
        Me.lblModDesc13.TabIndex = 66
        Me.lblModDesc13.Text = "Modifier 13:"
        Me.lblModDesc13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'lblModDesc12
        Me.lblModDesc12.Location = New System.Drawing.Point(352, 112)
        Me.lblModDesc12.Name = "lblModDesc12"
        Me.lblModDesc12.Size = New System.Drawing.Size(122, 20)
        Me.lblModDesc12.TabIndex = 65
        Me.lblModDesc12.Text = "Modifier 12:"
        Me.lblModDesc12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'lblModDesc11
        Me.lblModDesc11.Location = New System.Drawing.Point(352, 86)
        Me.lblModDesc11.Name = "lblModDesc11"
        Me.lblModDesc11.Size = New System.Drawing.Size(122, 20)
        Me.lblModDesc11.TabIndex = 64
        Me.lblModDesc11.Text = "Modifier 11:"
        Me.lblModDesc11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'lblModDesc10
        Me.lblModDesc10.Location = New System.Drawing.Point(352, 60)
        Me.lblModDesc10.Name = "lblModDesc10"
        Me.lblModDesc10.Size = New System.Drawing.Size(122, 20)
        Me.lblModDesc10.TabIndex = 63
        Me.lblModDesc10.Text = "Modifier 10:"
        Me.lblModDesc10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'Label27
        Me.Label27.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label27.Location = New System.Drawing.Point(129, 32)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(106, 20)
        Me.Label27.TabIndex = 62
        Me.Label27.Text = "Sales Price:"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'Label51
        Me.Label51.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label51.Location = New System.Drawing.Point(242, 32)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(106, 20)
        Me.Label51.TabIndex = 60
        Me.Label51.Text = "Condiment Price:"
        Me.Label51.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'txtCondPrice09
        Me.txtCondPrice09.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice09.ClearIsBackSpace = False
        Me.txtCondPrice09.DecimalPlaces = 2
        Me.txtCondPrice09.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtCondPrice09.Location = New System.Drawing.Point(243, 267)
        Me.txtCondPrice09.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtCondPrice09.Name = "txtCondPrice09"
        Me.txtCondPrice09.PopUpTitle = ""
        Me.txtCondPrice09.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtCondPrice09.Size = New System.Drawing.Size(103, 20)
        Me.txtCondPrice09.TabIndex = 51
        'txtCondPrice08
        Me.txtCondPrice08.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice08.ClearIsBackSpace = False
        Me.txtCondPrice08.DecimalPlaces = 2
        Me.txtCondPrice08.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtCondPrice08.Location = New System.Drawing.Point(243, 242)
        Me.txtCondPrice08.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtCondPrice08.Name = "txtCondPrice08"
        Me.txtCondPrice08.PopUpTitle = ""
        Me.txtCondPrice08.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtCondPrice08.Size = New System.Drawing.Size(103, 20)
        Me.txtCondPrice08.TabIndex = 50
        'txtCondPrice07
        Me.txtCondPrice07.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice07.ClearIsBackSpace = False
        Me.txtCondPrice07.DecimalPlaces = 2
        Me.txtCondPrice07.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtCondPrice07.Location = New System.Drawing.Point(243, 216)
        Me.txtCondPrice07.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtCondPrice07.Name = "txtCondPrice07"
        Me.txtCondPrice07.PopUpTitle = ""
        Me.txtCondPrice07.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtCondPrice07.Size = New System.Drawing.Size(103, 20)
        Me.txtCondPrice07.TabIndex = 49
        'txtCondPrice06
        Me.txtCondPrice06.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice06.ClearIsBackSpace = False
        Me.txtCondPrice06.DecimalPlaces = 2
        Me.txtCondPrice06.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtCondPrice06.Location = New System.Drawing.Point(243, 190)
        Me.txtCondPrice06.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtCondPrice06.Name = "txtCondPrice06"
        Me.txtCondPrice06.PopUpTitle = ""
        Me.txtCondPrice06.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtCondPrice06.Size = New System.Drawing.Size(103, 20)
        Me.txtCondPrice06.TabIndex = 48
        'txtCondPrice05
        Me.txtCondPrice05.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice05.ClearIsBackSpace = False
        Me.txtCondPrice05.DecimalPlaces = 2
        Me.txtCondPrice05.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtCondPrice05.Location = New System.Drawing.Point(243, 163)
        Me.txtCondPrice05.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtCondPrice05.Name = "txtCondPrice05"
        Me.txtCondPrice05.PopUpTitle = ""
        Me.txtCondPrice05.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtCondPrice05.Size = New System.Drawing.Size(103, 20)
        Me.txtCondPrice05.TabIndex = 47
        'txtCondPrice04
        Me.txtCondPrice04.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice04.ClearIsBackSpace = False
        Me.txtCondPrice04.DecimalPlaces = 2
        Me.txtCondPrice04.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtCondPrice04.Location = New System.Drawing.Point(243, 137)
        Me.txtCondPrice04.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtCondPrice04.Name = "txtCondPrice04"
        Me.txtCondPrice04.PopUpTitle = ""
        Me.txtCondPrice04.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtCondPrice04.Size = New System.Drawing.Size(103, 20)
        Me.txtCondPrice04.TabIndex = 46
        'txtCondPrice03
        Me.txtCondPrice03.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice03.ClearIsBackSpace = False
        Me.txtCondPrice03.DecimalPlaces = 2
        Me.txtCondPrice03.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtCondPrice03.Location = New System.Drawing.Point(243, 112)
        Me.txtCondPrice03.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtCondPrice03.Name = "txtCondPrice03"
        Me.txtCondPrice03.PopUpTitle = ""
        Me.txtCondPrice03.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtCondPrice03.Size = New System.Drawing.Size(103, 20)
        Me.txtCondPrice03.TabIndex = 45
        'txtCondPrice02
        Me.txtCondPrice02.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice02.ClearIsBackSpace = False
        Me.txtCondPrice02.DecimalPlaces = 2
        Me.txtCondPrice02.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtCondPrice02.Location = New System.Drawing.Point(243, 86)
        Me.txtCondPrice02.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtCondPrice02.Name = "txtCondPrice02"
        Me.txtCondPrice02.PopUpTitle = ""
        Me.txtCondPrice02.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtCondPrice02.Size = New System.Drawing.Size(103, 20)
        Me.txtCondPrice02.TabIndex = 44
        'txtCondPrice01
        Me.txtCondPrice01.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCondPrice01.ClearIsBackSpace = False
        Me.txtCondPrice01.DecimalPlaces = 2
        Me.txtCondPrice01.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtCondPrice01.Location = New System.Drawing.Point(243, 60)
        Me.txtCondPrice01.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtCondPrice01.Name = "txtCondPrice01"
        Me.txtCondPrice01.PopUpTitle = ""
        Me.txtCondPrice01.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtCondPrice01.Size = New System.Drawing.Size(103, 20)
        Me.txtCondPrice01.TabIndex = 43
        'txtModPrice9
        Me.txtModPrice9.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice9.ClearIsBackSpace = False
        Me.txtModPrice9.DecimalPlaces = 2
        Me.txtModPrice9.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtModPrice9.Location = New System.Drawing.Point(132, 267)
        Me.txtModPrice9.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtModPrice9.Name = "txtModPrice9"
        Me.txtModPrice9.PopUpTitle = ""
        Me.txtModPrice9.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtModPrice9.Size = New System.Drawing.Size(103, 20)
        Me.txtModPrice9.TabIndex = 33
        'txtModPrice8
        Me.txtModPrice8.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice8.ClearIsBackSpace = False
        Me.txtModPrice8.DecimalPlaces = 2
        Me.txtModPrice8.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtModPrice8.Location = New System.Drawing.Point(132, 242)
        Me.txtModPrice8.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtModPrice8.Name = "txtModPrice8"
        Me.txtModPrice8.PopUpTitle = ""
        Me.txtModPrice8.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtModPrice8.Size = New System.Drawing.Size(103, 20)
        Me.txtModPrice8.TabIndex = 32
        'txtModPrice7
        Me.txtModPrice7.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice7.ClearIsBackSpace = False
        Me.txtModPrice7.DecimalPlaces = 2
        Me.txtModPrice7.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtModPrice7.Location = New System.Drawing.Point(132, 216)
        Me.txtModPrice7.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtModPrice7.Name = "txtModPrice7"
        Me.txtModPrice7.PopUpTitle = ""
        Me.txtModPrice7.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtModPrice7.Size = New System.Drawing.Size(103, 20)
        Me.txtModPrice7.TabIndex = 31
        'txtModPrice6
        Me.txtModPrice6.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice6.ClearIsBackSpace = False
        Me.txtModPrice6.DecimalPlaces = 2
        Me.txtModPrice6.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtModPrice6.Location = New System.Drawing.Point(132, 190)
        Me.txtModPrice6.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtModPrice6.Name = "txtModPrice6"
        Me.txtModPrice6.PopUpTitle = ""
        Me.txtModPrice6.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtModPrice6.Size = New System.Drawing.Size(103, 20)
        Me.txtModPrice6.TabIndex = 30
        'txtModPrice5
        Me.txtModPrice5.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice5.ClearIsBackSpace = False
        Me.txtModPrice5.DecimalPlaces = 2
        Me.txtModPrice5.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtModPrice5.Location = New System.Drawing.Point(132, 163)
        Me.txtModPrice5.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtModPrice5.Name = "txtModPrice5"
        Me.txtModPrice5.PopUpTitle = ""
        Me.txtModPrice5.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtModPrice5.Size = New System.Drawing.Size(103, 20)
        Me.txtModPrice5.TabIndex = 29
        'txtModPrice4
        Me.txtModPrice4.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice4.ClearIsBackSpace = False
        Me.txtModPrice4.DecimalPlaces = 2
        Me.txtModPrice4.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtModPrice4.Location = New System.Drawing.Point(132, 137)
        Me.txtModPrice4.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtModPrice4.Name = "txtModPrice4"
        Me.txtModPrice4.PopUpTitle = ""
        Me.txtModPrice4.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtModPrice4.Size = New System.Drawing.Size(103, 20)
        Me.txtModPrice4.TabIndex = 28
        'txtModPrice3
        Me.txtModPrice3.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice3.ClearIsBackSpace = False
        Me.txtModPrice3.DecimalPlaces = 2
        Me.txtModPrice3.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtModPrice3.Location = New System.Drawing.Point(132, 112)
        Me.txtModPrice3.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtModPrice3.Name = "txtModPrice3"
        Me.txtModPrice3.PopUpTitle = ""
        Me.txtModPrice3.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtModPrice3.Size = New System.Drawing.Size(103, 20)
        Me.txtModPrice3.TabIndex = 27
        'txtModPrice2
        Me.txtModPrice2.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice2.ClearIsBackSpace = False
        Me.txtModPrice2.DecimalPlaces = 2
        Me.txtModPrice2.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtModPrice2.Location = New System.Drawing.Point(132, 86)
        Me.txtModPrice2.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtModPrice2.Name = "txtModPrice2"
        Me.txtModPrice2.PopUpTitle = ""
        Me.txtModPrice2.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtModPrice2.Size = New System.Drawing.Size(103, 20)
        Me.txtModPrice2.TabIndex = 26
        'txtModPrice1
        Me.txtModPrice1.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModPrice1.ClearIsBackSpace = False
        Me.txtModPrice1.DecimalPlaces = 2
        Me.txtModPrice1.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtModPrice1.Location = New System.Drawing.Point(132, 60)
        Me.txtModPrice1.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtModPrice1.Name = "txtModPrice1"
        Me.txtModPrice1.PopUpTitle = ""
        Me.txtModPrice1.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtModPrice1.Size = New System.Drawing.Size(103, 20)
        Me.txtModPrice1.TabIndex = 25
        'comPriceLevel
        Me.comPriceLevel.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comPriceLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comPriceLevel.FormattingEnabled = True
        Me.comPriceLevel.Location = New System.Drawing.Point(135, 6)
        Me.comPriceLevel.Name = "comPriceLevel"
        Me.comPriceLevel.Size = New System.Drawing.Size(218, 22)
        Me.comPriceLevel.TabIndex = 24
        'lblModDesc9
        Me.lblModDesc9.Location = New System.Drawing.Point(7, 267)
        Me.lblModDesc9.Name = "lblModDesc9"
        Me.lblModDesc9.Size = New System.Drawing.Size(122, 20)
        Me.lblModDesc9.TabIndex = 22
        Me.lblModDesc9.Text = "Modifier 9:"
        Me.lblModDesc9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'lblModDesc8
        Me.lblModDesc8.Location = New System.Drawing.Point(7, 242)
        Me.lblModDesc8.Name = "lblModDesc8"
        Me.lblModDesc8.Size = New System.Drawing.Size(122, 20)
        Me.lblModDesc8.TabIndex = 20
        Me.lblModDesc8.Text = "Modifier 8:"
        Me.lblModDesc8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'lblModDesc7
        Me.lblModDesc7.Location = New System.Drawing.Point(7, 216)
        Me.lblModDesc7.Name = "lblModDesc7"
        Me.lblModDesc7.Size = New System.Drawing.Size(122, 20)
        Me.lblModDesc7.TabIndex = 18
        Me.lblModDesc7.Text = "Modifier 7:"
        Me.lblModDesc7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'lblModDesc6
        Me.lblModDesc6.Location = New System.Drawing.Point(7, 190)
        Me.lblModDesc6.Name = "lblModDesc6"
        Me.lblModDesc6.Size = New System.Drawing.Size(122, 20)
        Me.lblModDesc6.TabIndex = 16
        Me.lblModDesc6.Text = "Modifier 6:"
        Me.lblModDesc6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'lblModDesc5
        Me.lblModDesc5.Location = New System.Drawing.Point(7, 163)
        Me.lblModDesc5.Name = "lblModDesc5"
        Me.lblModDesc5.Size = New System.Drawing.Size(122, 20)
        Me.lblModDesc5.TabIndex = 14
        Me.lblModDesc5.Text = "Modifier 5:"
        Me.lblModDesc5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'lblModDesc4
        Me.lblModDesc4.Location = New System.Drawing.Point(7, 137)
        Me.lblModDesc4.Name = "lblModDesc4"
        Me.lblModDesc4.Size = New System.Drawing.Size(122, 20)
        Me.lblModDesc4.TabIndex = 12
        Me.lblModDesc4.Text = "Modifier 4:"
        Me.lblModDesc4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'lblModDesc3
        Me.lblModDesc3.Location = New System.Drawing.Point(7, 112)
        Me.lblModDesc3.Name = "lblModDesc3"
        Me.lblModDesc3.Size = New System.Drawing.Size(122, 20)
        Me.lblModDesc3.TabIndex = 10
        Me.lblModDesc3.Text = "Modifier 3:"
        Me.lblModDesc3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'lblModDesc2
        Me.lblModDesc2.Location = New System.Drawing.Point(7, 86)
        Me.lblModDesc2.Name = "lblModDesc2"
        Me.lblModDesc2.Size = New System.Drawing.Size(122, 20)
        Me.lblModDesc2.TabIndex = 8
        Me.lblModDesc2.Text = "Modifier 2:"
        Me.lblModDesc2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'lblModDesc1
        Me.lblModDesc1.Location = New System.Drawing.Point(7, 60)
        Me.lblModDesc1.Name = "lblModDesc1"
        Me.lblModDesc1.Size = New System.Drawing.Size(122, 20)
        Me.lblModDesc1.TabIndex = 6
        Me.lblModDesc1.Text = "Modifier 1:"
        Me.lblModDesc1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'Label5
        Me.Label5.Location = New System.Drawing.Point(32, 7)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(96, 20)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Price Level"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'TabPageCondLists
        Me.TabPageCondLists.Controls.Add(Me.comTriggerList10)
        Me.TabPageCondLists.Controls.Add(Me.Label14)
        Me.TabPageCondLists.Controls.Add(Me.comTriggerList09)
        Me.TabPageCondLists.Controls.Add(Me.Label13)
        Me.TabPageCondLists.Controls.Add(Me.comTriggerList08)
        Me.TabPageCondLists.Controls.Add(Me.Label12)
        Me.TabPageCondLists.Controls.Add(Me.comTriggerList07)
        Me.TabPageCondLists.Controls.Add(Me.Label11)
        Me.TabPageCondLists.Controls.Add(Me.comTriggerList06)
        Me.TabPageCondLists.Controls.Add(Me.Label10)
        Me.TabPageCondLists.Controls.Add(Me.comTriggerList05)
        Me.TabPageCondLists.Controls.Add(Me.Label9)
        Me.TabPageCondLists.Controls.Add(Me.comTriggerList04)
        Me.TabPageCondLists.Controls.Add(Me.Label8)
        Me.TabPageCondLists.Controls.Add(Me.comTriggerList03)
        Me.TabPageCondLists.Controls.Add(Me.Label7)
        Me.TabPageCondLists.Controls.Add(Me.comTriggerList02)
        Me.TabPageCondLists.Controls.Add(Me.Label15)
        Me.TabPageCondLists.Controls.Add(Me.comTriggerList01)
        Me.TabPageCondLists.Controls.Add(Me.Label16)
        Me.TabPageCondLists.Location = New System.Drawing.Point(4, 24)
        Me.TabPageCondLists.Name = "TabPageCondLists"
        Me.TabPageCondLists.Size = New System.Drawing.Size(861, 359)
        Me.TabPageCondLists.TabIndex = 7
        Me.TabPageCondLists.Text = "Condiment Lists"
        Me.TabPageCondLists.UseVisualStyleBackColor = True
        'comTriggerList10
        Me.comTriggerList10.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTriggerList10.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTriggerList10.FormattingEnabled = True
        Me.comTriggerList10.Location = New System.Drawing.Point(83, 251)
        Me.comTriggerList10.Name = "comTriggerList10"
        Me.comTriggerList10.Size = New System.Drawing.Size(311, 22)
        Me.comTriggerList10.TabIndex = 44
        'Label14
        Me.Label14.Location = New System.Drawing.Point(10, 252)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(67, 20)
        Me.Label14.TabIndex = 43
        Me.Label14.Text = "List 10:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comTriggerList09
        Me.comTriggerList09.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTriggerList09.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTriggerList09.FormattingEnabled = True
        Me.comTriggerList09.Location = New System.Drawing.Point(83, 224)
        Me.comTriggerList09.Name = "comTriggerList09"
        Me.comTriggerList09.Size = New System.Drawing.Size(311, 22)
        Me.comTriggerList09.TabIndex = 42
        'Label13
        Me.Label13.Location = New System.Drawing.Point(10, 225)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(67, 20)
        Me.Label13.TabIndex = 41
        Me.Label13.Text = "List 9:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comTriggerList08
        Me.comTriggerList08.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTriggerList08.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTriggerList08.FormattingEnabled = True
        Me.comTriggerList08.Location = New System.Drawing.Point(83, 197)
        Me.comTriggerList08.Name = "comTriggerList08"
        Me.comTriggerList08.Size = New System.Drawing.Size(311, 22)
        Me.comTriggerList08.TabIndex = 40
        'Label12
        Me.Label12.Location = New System.Drawing.Point(10, 198)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(67, 20)
        Me.Label12.TabIndex = 39
        Me.Label12.Text = "List 8:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comTriggerList07
        Me.comTriggerList07.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTriggerList07.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTriggerList07.FormattingEnabled = True
        Me.comTriggerList07.Location = New System.Drawing.Point(83, 170)
        Me.comTriggerList07.Name = "comTriggerList07"
        Me.comTriggerList07.Size = New System.Drawing.Size(311, 22)
        Me.comTriggerList07.TabIndex = 38
        'Label11
        Me.Label11.Location = New System.Drawing.Point(10, 171)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(67, 20)
        Me.Label11.TabIndex = 37
        Me.Label11.Text = "List 7:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comTriggerList06
        Me.comTriggerList06.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTriggerList06.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTriggerList06.FormattingEnabled = True
        Me.comTriggerList06.Location = New System.Drawing.Point(83, 143)
        Me.comTriggerList06.Name = "comTriggerList06"
        Me.comTriggerList06.Size = New System.Drawing.Size(311, 22)
        Me.comTriggerList06.TabIndex = 36
        'Label10
        Me.Label10.Location = New System.Drawing.Point(10, 144)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(67, 20)
        Me.Label10.TabIndex = 35
        Me.Label10.Text = "List 6:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comTriggerList05
        Me.comTriggerList05.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTriggerList05.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTriggerList05.FormattingEnabled = True
        Me.comTriggerList05.Location = New System.Drawing.Point(83, 116)
        Me.comTriggerList05.Name = "comTriggerList05"
        Me.comTriggerList05.Size = New System.Drawing.Size(311, 22)
        Me.comTriggerList05.TabIndex = 34
        'Label9
        Me.Label9.Location = New System.Drawing.Point(10, 117)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(67, 20)
        Me.Label9.TabIndex = 33
        Me.Label9.Text = "List 5:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comTriggerList04
        Me.comTriggerList04.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTriggerList04.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTriggerList04.FormattingEnabled = True
        Me.comTriggerList04.Location = New System.Drawing.Point(83, 89)
        Me.comTriggerList04.Name = "comTriggerList04"
        Me.comTriggerList04.Size = New System.Drawing.Size(311, 22)
        Me.comTriggerList04.TabIndex = 32
        'Label8
        Me.Label8.Location = New System.Drawing.Point(10, 90)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(67, 20)
        Me.Label8.TabIndex = 31
        Me.Label8.Text = "List 4:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comTriggerList03
        Me.comTriggerList03.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTriggerList03.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTriggerList03.FormattingEnabled = True
        Me.comTriggerList03.Location = New System.Drawing.Point(83, 62)
        Me.comTriggerList03.Name = "comTriggerList03"
        Me.comTriggerList03.Size = New System.Drawing.Size(311, 22)
        Me.comTriggerList03.TabIndex = 30
        'Label7
        Me.Label7.Location = New System.Drawing.Point(10, 63)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(67, 20)
        Me.Label7.TabIndex = 29
        Me.Label7.Text = "List 3:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comTriggerList02
        Me.comTriggerList02.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTriggerList02.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTriggerList02.FormattingEnabled = True
        Me.comTriggerList02.Location = New System.Drawing.Point(83, 35)
        Me.comTriggerList02.Name = "comTriggerList02"
        Me.comTriggerList02.Size = New System.Drawing.Size(311, 22)
        Me.comTriggerList02.TabIndex = 28
        'Label15
        Me.Label15.Location = New System.Drawing.Point(10, 36)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(67, 20)
        Me.Label15.TabIndex = 27
        Me.Label15.Text = "List 2:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comTriggerList01
        Me.comTriggerList01.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTriggerList01.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTriggerList01.FormattingEnabled = True
        Me.comTriggerList01.Location = New System.Drawing.Point(83, 8)
        Me.comTriggerList01.Name = "comTriggerList01"
        Me.comTriggerList01.Size = New System.Drawing.Size(311, 22)
        Me.comTriggerList01.TabIndex = 26
        'Label16
        Me.Label16.Location = New System.Drawing.Point(10, 9)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(67, 20)
        Me.Label16.TabIndex = 25
        Me.Label16.Text = "List 1:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'TabPageBarcodes
        Me.TabPageBarcodes.Controls.Add(Me.btnAddBarcode)
        Me.TabPageBarcodes.Controls.Add(Me.btnRemoveBarcode)
        Me.TabPageBarcodes.Controls.Add(Me.ListBoxExBarcodes)
        Me.TabPageBarcodes.Location = New System.Drawing.Point(4, 24)
        Me.TabPageBarcodes.Name = "TabPageBarcodes"
        Me.TabPageBarcodes.Size = New System.Drawing.Size(861, 359)
        Me.TabPageBarcodes.TabIndex = 8
        Me.TabPageBarcodes.Text = "Barcodes"
        Me.TabPageBarcodes.UseVisualStyleBackColor = True
        'btnAddBarcode
        Me.btnAddBarcode.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddBarcode.Location = New System.Drawing.Point(771, 319)
        Me.btnAddBarcode.Name = "btnAddBarcode"
        Me.btnAddBarcode.Size = New System.Drawing.Size(85, 31)
        Me.btnAddBarcode.TabIndex = 0
        Me.btnAddBarcode.Text = "Add"
        'btnRemoveBarcode
        Me.btnRemoveBarcode.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRemoveBarcode.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnRemoveBarcode.Location = New System.Drawing.Point(679, 319)
        Me.btnRemoveBarcode.Name = "btnRemoveBarcode"
        Me.btnRemoveBarcode.Size = New System.Drawing.Size(86, 31)
        Me.btnRemoveBarcode.TabIndex = 1
        Me.btnRemoveBarcode.Text = "Remove"
        'ListBoxExBarcodes
        Me.ListBoxExBarcodes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListBoxExBarcodes.BackColor = System.Drawing.SystemColors.Window
        Me.ListBoxExBarcodes.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ListBoxExBarcodes.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.ListBoxExBarcodes.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListBoxExBarcodes.FormattingEnabled = True
        Me.ListBoxExBarcodes.HilightForeColour = System.Drawing.Color.White
        Me.ListBoxExBarcodes.LinePadding = 0
        Me.ListBoxExBarcodes.Location = New System.Drawing.Point(3, 3)
        Me.ListBoxExBarcodes.MultiSelectMode = False
        Me.ListBoxExBarcodes.Name = "ListBoxExBarcodes"
        Me.ListBoxExBarcodes.SelectedItemData = Nothing
        Me.ListBoxExBarcodes.Size = New System.Drawing.Size(853, 311)
        Me.ListBoxExBarcodes.TabIndex = 0
        Me.ListBoxExBarcodes.ThemeColour = System.Drawing.Color.Empty
        'TabPage6
        Me.TabPage6.Controls.Add(Me.comPriorityKPPrinter)
        Me.TabPage6.Controls.Add(Me.Label40)
        Me.TabPage6.Controls.Add(Me.KPFlags)
        Me.TabPage6.Location = New System.Drawing.Point(4, 24)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Size = New System.Drawing.Size(861, 359)
        Me.TabPage6.TabIndex = 5
        Me.TabPage6.Text = "Printers"
        Me.TabPage6.UseVisualStyleBackColor = True
        'comPriorityKPPrinter
        Me.comPriorityKPPrinter.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.comPriorityKPPrinter.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comPriorityKPPrinter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comPriorityKPPrinter.FormattingEnabled = True
        Me.comPriorityKPPrinter.Location = New System.Drawing.Point(107, 505)
        Me.comPriorityKPPrinter.Name = "comPriorityKPPrinter"
        Me.comPriorityKPPrinter.Size = New System.Drawing.Size(292, 22)
        Me.comPriorityKPPrinter.TabIndex = 34
        'Label40
        Me.Label40.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label40.Location = New System.Drawing.Point(6, 504)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(95, 23)
        Me.Label40.TabIndex = 33
        Me.Label40.Text = "Priority KP:"
        Me.Label40.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'KPFlags
        Me.KPFlags.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.KPFlags.Flag = CType(0, Long)
        Me.KPFlags.Location = New System.Drawing.Point(4, 3)
        Me.KPFlags.Name = "KPFlags"
        Me.KPFlags.SingleColMode = False
        Me.KPFlags.Size = New System.Drawing.Size(850, 343)
        Me.KPFlags.TabIndex = 0
        'TabPage3
        Me.TabPage3.Controls.Add(Me.comPrinterControlFlagsFrom)
        Me.TabPage3.Controls.Add(Me.Label24)
        Me.TabPage3.Controls.Add(Me.PrinterControlFlags)
        Me.TabPage3.Location = New System.Drawing.Point(4, 24)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(861, 359)
        Me.TabPage3.TabIndex = 9
        Me.TabPage3.Text = "Printer Control"
        Me.TabPage3.UseVisualStyleBackColor = True
        'comPrinterControlFlagsFrom
        Me.comPrinterControlFlagsFrom.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comPrinterControlFlagsFrom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comPrinterControlFlagsFrom.FormattingEnabled = True
        Me.comPrinterControlFlagsFrom.Location = New System.Drawing.Point(119, 6)
        Me.comPrinterControlFlagsFrom.Name = "comPrinterControlFlagsFrom"
        Me.comPrinterControlFlagsFrom.Size = New System.Drawing.Size(268, 22)
        Me.comPrinterControlFlagsFrom.TabIndex = 26
        'Label24
        Me.Label24.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.Location = New System.Drawing.Point(10, 7)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(103, 20)
        Me.Label24.TabIndex = 25
        Me.Label24.Text = "Use Flag From:"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'PrinterControlFlags
        Me.PrinterControlFlags.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PrinterControlFlags.Flag = CType(0, Long)
        Me.PrinterControlFlags.Location = New System.Drawing.Point(4, 34)
        Me.PrinterControlFlags.Name = "PrinterControlFlags"
        Me.PrinterControlFlags.SingleColMode = False
        Me.PrinterControlFlags.Size = New System.Drawing.Size(850, 302)
        Me.PrinterControlFlags.TabIndex = 2
        'TabPage2
        Me.TabPage2.Controls.Add(Me.Flags1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 24)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(861, 359)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Flags 1"
        Me.TabPage2.UseVisualStyleBackColor = True
        'Flags1
        Me.Flags1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Flags1.Flag = CType(0, Long)
        Me.Flags1.Location = New System.Drawing.Point(4, 3)
        Me.Flags1.Name = "Flags1"
        Me.Flags1.SingleColMode = False
        Me.Flags1.Size = New System.Drawing.Size(850, 343)
        Me.Flags1.TabIndex = 1
        'TabPage4
        Me.TabPage4.Controls.Add(Me.comDRSValue)
        Me.TabPage4.Controls.Add(Me.Label53)
        Me.TabPage4.Controls.Add(Me.txtShelfLife)
        Me.TabPage4.Controls.Add(Me.Label52)
        Me.TabPage4.Controls.Add(Me.chkIsMealDeal)
        Me.TabPage4.Controls.Add(Me.txtModifier1Suffix)
        Me.TabPage4.Controls.Add(Me.Label32)
        Me.TabPage4.Controls.Add(Me.txtModifier1Prefix)
        Me.TabPage4.Controls.Add(Me.lblModifier1Prefix)
        Me.TabPage4.Controls.Add(Me.txtEmployeePointsValue)
        Me.TabPage4.Controls.Add(Me.Label31)
        Me.TabPage4.Controls.Add(Me.txtCoversQtyFactor)
        Me.TabPage4.Controls.Add(Me.Label30)
        Me.TabPage4.Controls.Add(Me.txtCookingTimeMins)
        Me.TabPage4.Controls.Add(Me.Label46)
        Me.TabPage4.Controls.Add(Me.comPlayLinkGroup)
        Me.TabPage4.Controls.Add(Me.Label45)
        Me.TabPage4.Controls.Add(Me.txtChargeTime)
        Me.TabPage4.Controls.Add(Me.Label1)
        Me.TabPage4.Controls.Add(Me.comTaxCode)
        Me.TabPage4.Controls.Add(Me.lblTaxRate)
        Me.TabPage4.Controls.Add(Me.txtBonusPoints)
        Me.TabPage4.Controls.Add(Me.Label44)
        Me.TabPage4.Controls.Add(Me.txtMaxOpenValue)
        Me.TabPage4.Controls.Add(Me.Label42)
        Me.TabPage4.Controls.Add(Me.txtMinOpenValue)
        Me.TabPage4.Controls.Add(Me.Label43)
        Me.TabPage4.Controls.Add(Me.txtReportQtyFactor)
        Me.TabPage4.Controls.Add(Me.Label41)
        Me.TabPage4.Controls.Add(Me.txtNonLoopCondimentAfterXItems)
        Me.TabPage4.Controls.Add(Me.Label39)
        Me.TabPage4.Controls.Add(Me.txtMaxMultiPly)
        Me.TabPage4.Controls.Add(Me.Label38)
        Me.TabPage4.Controls.Add(Me.txtMinMultiPly)
        Me.TabPage4.Controls.Add(Me.Label37)
        Me.TabPage4.Controls.Add(Me.comCreditPluType)
        Me.TabPage4.Controls.Add(Me.Label23)
        Me.TabPage4.Controls.Add(Me.txtTicketsToPrint)
        Me.TabPage4.Controls.Add(Me.Label22)
        Me.TabPage4.Controls.Add(Me.comRoomChargeCode)
        Me.TabPage4.Controls.Add(Me.Label18)
        Me.TabPage4.Controls.Add(Me.txtMaxQtyPerSale)
        Me.TabPage4.Controls.Add(Me.Label17)
        Me.TabPage4.Controls.Add(Me.txtAgeLimit)
        Me.TabPage4.Controls.Add(Me.Label35)
        Me.TabPage4.Location = New System.Drawing.Point(4, 24)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(861, 359)
        Me.TabPage4.TabIndex = 10
        Me.TabPage4.Text = "Flags 2"
        Me.TabPage4.UseVisualStyleBackColor = True
        'comDRSValue
        Me.comDRSValue.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comDRSValue.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comDRSValue.FormattingEnabled = True
        Me.comDRSValue.Location = New System.Drawing.Point(192, 296)
        Me.comDRSValue.Name = "comDRSValue"
        Me.comDRSValue.Size = New System.Drawing.Size(180, 22)
        Me.comDRSValue.TabIndex = 105
        'Label53
        Me.Label53.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label53.Location = New System.Drawing.Point(7, 296)
        Me.Label53.Name = "Label53"
        Me.Label53.Size = New System.Drawing.Size(181, 22)
        Me.Label53.TabIndex = 104
        Me.Label53.Text = "Deposit Return Scheme:"
        Me.Label53.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtShelfLife
        Me.txtShelfLife.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtShelfLife.ClearIsBackSpace = False
        Me.txtShelfLife.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtShelfLife.Location = New System.Drawing.Point(518, 267)
        Me.txtShelfLife.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtShelfLife.Name = "txtShelfLife"
        Me.txtShelfLife.PopUpTitle = ""
        Me.txtShelfLife.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtShelfLife.Size = New System.Drawing.Size(113, 23)
        Me.txtShelfLife.TabIndex = 103
        'Label52
        Me.Label52.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label52.Location = New System.Drawing.Point(378, 267)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(135, 23)
        Me.Label52.TabIndex = 102
        Me.Label52.Text = "Shelf Life (Mins):"
        Me.Label52.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'chkIsMealDeal
        Me.chkIsMealDeal.AutoSize = True
        Me.chkIsMealDeal.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkIsMealDeal.Location = New System.Drawing.Point(107, 271)
        Me.chkIsMealDeal.Name = "chkIsMealDeal"
        Me.chkIsMealDeal.Size = New System.Drawing.Size(98, 19)
        Me.chkIsMealDeal.TabIndex = 101
        Me.chkIsMealDeal.Text = "Is Meal Deal:"
        Me.chkIsMealDeal.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkIsMealDeal.UseVisualStyleBackColor = True
        'txtModifier1Suffix
        Me.txtModifier1Suffix.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModifier1Suffix.ClearIsBackSpace = False
        Me.txtModifier1Suffix.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtModifier1Suffix.Location = New System.Drawing.Point(518, 241)
        Me.txtModifier1Suffix.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtModifier1Suffix.MaxLength = 30
        Me.txtModifier1Suffix.Name = "txtModifier1Suffix"
        Me.txtModifier1Suffix.PopUpTitle = ""
        Me.txtModifier1Suffix.PopupType = CustomControl.InputBox.MaskOptions.msAnyString
        Me.txtModifier1Suffix.Size = New System.Drawing.Size(157, 22)
        Me.txtModifier1Suffix.TabIndex = 100
        'Label32
        Me.Label32.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label32.Location = New System.Drawing.Point(382, 241)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(130, 22)
        Me.Label32.TabIndex = 99
        Me.Label32.Text = "Modifier 1 Suffix:"
        Me.Label32.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtModifier1Prefix
        Me.txtModifier1Prefix.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtModifier1Prefix.ClearIsBackSpace = False
        Me.txtModifier1Prefix.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtModifier1Prefix.Location = New System.Drawing.Point(192, 241)
        Me.txtModifier1Prefix.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtModifier1Prefix.MaxLength = 30
        Me.txtModifier1Prefix.Name = "txtModifier1Prefix"
        Me.txtModifier1Prefix.PopUpTitle = ""
        Me.txtModifier1Prefix.PopupType = CustomControl.InputBox.MaskOptions.msAnyString
        Me.txtModifier1Prefix.Size = New System.Drawing.Size(177, 22)
        Me.txtModifier1Prefix.TabIndex = 98
        'lblModifier1Prefix
        Me.lblModifier1Prefix.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModifier1Prefix.Location = New System.Drawing.Point(20, 241)
        Me.lblModifier1Prefix.Name = "lblModifier1Prefix"
        Me.lblModifier1Prefix.Size = New System.Drawing.Size(166, 22)
        Me.lblModifier1Prefix.TabIndex = 97
        Me.lblModifier1Prefix.Text = "Modifier 1 Prefix:"
        Me.lblModifier1Prefix.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtEmployeePointsValue
        Me.txtEmployeePointsValue.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtEmployeePointsValue.ClearIsBackSpace = False
        Me.txtEmployeePointsValue.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtEmployeePointsValue.Location = New System.Drawing.Point(519, 86)
        Me.txtEmployeePointsValue.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtEmployeePointsValue.Name = "txtEmployeePointsValue"
        Me.txtEmployeePointsValue.PopUpTitle = ""
        Me.txtEmployeePointsValue.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtEmployeePointsValue.Size = New System.Drawing.Size(113, 23)
        Me.txtEmployeePointsValue.TabIndex = 62
        'Label31
        Me.Label31.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label31.Location = New System.Drawing.Point(379, 86)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(135, 23)
        Me.Label31.TabIndex = 61
        Me.Label31.Text = "Employee Points:"
        Me.Label31.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtCoversQtyFactor
        Me.txtCoversQtyFactor.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCoversQtyFactor.ClearIsBackSpace = False
        Me.txtCoversQtyFactor.DecimalPlaces = 2
        Me.txtCoversQtyFactor.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtCoversQtyFactor.Location = New System.Drawing.Point(518, 214)
        Me.txtCoversQtyFactor.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtCoversQtyFactor.Name = "txtCoversQtyFactor"
        Me.txtCoversQtyFactor.PopUpTitle = ""
        Me.txtCoversQtyFactor.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtCoversQtyFactor.Size = New System.Drawing.Size(114, 23)
        Me.txtCoversQtyFactor.TabIndex = 60
        'Label30
        Me.Label30.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label30.Location = New System.Drawing.Point(379, 213)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(135, 23)
        Me.Label30.TabIndex = 59
        Me.Label30.Text = "Covers Qty Factor:"
        Me.Label30.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtCookingTimeMins
        Me.txtCookingTimeMins.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCookingTimeMins.ClearIsBackSpace = False
        Me.txtCookingTimeMins.DecimalPlaces = 2
        Me.txtCookingTimeMins.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtCookingTimeMins.Location = New System.Drawing.Point(519, 60)
        Me.txtCookingTimeMins.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtCookingTimeMins.Name = "txtCookingTimeMins"
        Me.txtCookingTimeMins.PopUpTitle = ""
        Me.txtCookingTimeMins.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtCookingTimeMins.Size = New System.Drawing.Size(113, 22)
        Me.txtCookingTimeMins.TabIndex = 58
        'Label46
        Me.Label46.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label46.Location = New System.Drawing.Point(379, 60)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(135, 20)
        Me.Label46.TabIndex = 57
        Me.Label46.Text = "Cooking Time (Mins):"
        Me.Label46.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comPlayLinkGroup
        Me.comPlayLinkGroup.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comPlayLinkGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comPlayLinkGroup.FormattingEnabled = True
        Me.comPlayLinkGroup.Location = New System.Drawing.Point(519, 34)
        Me.comPlayLinkGroup.Name = "comPlayLinkGroup"
        Me.comPlayLinkGroup.Size = New System.Drawing.Size(176, 22)
        Me.comPlayLinkGroup.TabIndex = 56
        'Label45
        Me.Label45.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label45.Location = New System.Drawing.Point(359, 34)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(155, 22)
        Me.Label45.TabIndex = 55
        Me.Label45.Text = "Play Link Group:"
        Me.Label45.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtChargeTime
        Me.txtChargeTime.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtChargeTime.ClearIsBackSpace = False
        Me.txtChargeTime.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtChargeTime.Location = New System.Drawing.Point(519, 136)
        Me.txtChargeTime.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtChargeTime.Name = "txtChargeTime"
        Me.txtChargeTime.PopUpTitle = ""
        Me.txtChargeTime.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtChargeTime.Size = New System.Drawing.Size(113, 23)
        Me.txtChargeTime.TabIndex = 54
        'Label1
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(379, 136)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(135, 23)
        Me.Label1.TabIndex = 53
        Me.Label1.Text = "Charge By Minutes:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comTaxCode
        Me.comTaxCode.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTaxCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTaxCode.FormattingEnabled = True
        Me.comTaxCode.Location = New System.Drawing.Point(518, 6)
        Me.comTaxCode.Name = "comTaxCode"
        Me.comTaxCode.Size = New System.Drawing.Size(180, 22)
        Me.comTaxCode.TabIndex = 52
        'lblTaxRate
        Me.lblTaxRate.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTaxRate.Location = New System.Drawing.Point(379, 6)
        Me.lblTaxRate.Name = "lblTaxRate"
        Me.lblTaxRate.Size = New System.Drawing.Size(135, 22)
        Me.lblTaxRate.TabIndex = 51
        Me.lblTaxRate.Text = "Tax Rate:"
        Me.lblTaxRate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtBonusPoints
        Me.txtBonusPoints.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtBonusPoints.ClearIsBackSpace = False
        Me.txtBonusPoints.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtBonusPoints.Location = New System.Drawing.Point(519, 161)
        Me.txtBonusPoints.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtBonusPoints.MaxLength = 5
        Me.txtBonusPoints.Name = "txtBonusPoints"
        Me.txtBonusPoints.PopUpTitle = ""
        Me.txtBonusPoints.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtBonusPoints.Size = New System.Drawing.Size(113, 23)
        Me.txtBonusPoints.TabIndex = 50
        'Label44
        Me.Label44.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label44.Location = New System.Drawing.Point(379, 161)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(135, 23)
        Me.Label44.TabIndex = 49
        Me.Label44.Text = "Bonus Points:"
        Me.Label44.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtMaxOpenValue
        Me.txtMaxOpenValue.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMaxOpenValue.ClearIsBackSpace = False
        Me.txtMaxOpenValue.DecimalPlaces = 2
        Me.txtMaxOpenValue.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtMaxOpenValue.Location = New System.Drawing.Point(519, 186)
        Me.txtMaxOpenValue.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtMaxOpenValue.Name = "txtMaxOpenValue"
        Me.txtMaxOpenValue.PopUpTitle = ""
        Me.txtMaxOpenValue.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtMaxOpenValue.Size = New System.Drawing.Size(113, 23)
        Me.txtMaxOpenValue.TabIndex = 48
        'Label42
        Me.Label42.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label42.Location = New System.Drawing.Point(379, 186)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(135, 23)
        Me.Label42.TabIndex = 47
        Me.Label42.Text = "Max Open Price:"
        Me.Label42.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtMinOpenValue
        Me.txtMinOpenValue.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMinOpenValue.ClearIsBackSpace = False
        Me.txtMinOpenValue.DecimalPlaces = 2
        Me.txtMinOpenValue.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtMinOpenValue.Location = New System.Drawing.Point(192, 214)
        Me.txtMinOpenValue.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtMinOpenValue.Name = "txtMinOpenValue"
        Me.txtMinOpenValue.PopUpTitle = ""
        Me.txtMinOpenValue.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtMinOpenValue.Size = New System.Drawing.Size(101, 23)
        Me.txtMinOpenValue.TabIndex = 46
        'Label43
        Me.Label43.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label43.Location = New System.Drawing.Point(4, 214)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(182, 23)
        Me.Label43.TabIndex = 45
        Me.Label43.Text = "Min Open Price:"
        Me.Label43.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtReportQtyFactor
        Me.txtReportQtyFactor.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtReportQtyFactor.ClearIsBackSpace = False
        Me.txtReportQtyFactor.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtReportQtyFactor.Location = New System.Drawing.Point(192, 188)
        Me.txtReportQtyFactor.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtReportQtyFactor.Name = "txtReportQtyFactor"
        Me.txtReportQtyFactor.PopUpTitle = ""
        Me.txtReportQtyFactor.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtReportQtyFactor.Size = New System.Drawing.Size(101, 23)
        Me.txtReportQtyFactor.TabIndex = 44
        'Label41
        Me.Label41.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label41.Location = New System.Drawing.Point(4, 187)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(182, 23)
        Me.Label41.TabIndex = 43
        Me.Label41.Text = "Report Qty Factor:"
        Me.Label41.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtNonLoopCondimentAfterXItems
        Me.txtNonLoopCondimentAfterXItems.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtNonLoopCondimentAfterXItems.ClearIsBackSpace = False
        Me.txtNonLoopCondimentAfterXItems.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtNonLoopCondimentAfterXItems.Location = New System.Drawing.Point(192, 163)
        Me.txtNonLoopCondimentAfterXItems.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtNonLoopCondimentAfterXItems.Name = "txtNonLoopCondimentAfterXItems"
        Me.txtNonLoopCondimentAfterXItems.PopUpTitle = ""
        Me.txtNonLoopCondimentAfterXItems.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtNonLoopCondimentAfterXItems.Size = New System.Drawing.Size(101, 23)
        Me.txtNonLoopCondimentAfterXItems.TabIndex = 42
        'Label39
        Me.Label39.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label39.Location = New System.Drawing.Point(4, 162)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(182, 23)
        Me.Label39.TabIndex = 41
        Me.Label39.Text = "Non Loop Condiment After Qty:"
        Me.Label39.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtMaxMultiPly
        Me.txtMaxMultiPly.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMaxMultiPly.ClearIsBackSpace = False
        Me.txtMaxMultiPly.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtMaxMultiPly.Location = New System.Drawing.Point(519, 112)
        Me.txtMaxMultiPly.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtMaxMultiPly.Name = "txtMaxMultiPly"
        Me.txtMaxMultiPly.PopUpTitle = ""
        Me.txtMaxMultiPly.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtMaxMultiPly.Size = New System.Drawing.Size(113, 23)
        Me.txtMaxMultiPly.TabIndex = 40
        'Label38
        Me.Label38.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label38.Location = New System.Drawing.Point(379, 112)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(135, 23)
        Me.Label38.TabIndex = 39
        Me.Label38.Text = "Max MultiPly:"
        Me.Label38.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtMinMultiPly
        Me.txtMinMultiPly.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMinMultiPly.ClearIsBackSpace = False
        Me.txtMinMultiPly.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtMinMultiPly.Location = New System.Drawing.Point(192, 138)
        Me.txtMinMultiPly.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtMinMultiPly.Name = "txtMinMultiPly"
        Me.txtMinMultiPly.PopUpTitle = ""
        Me.txtMinMultiPly.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtMinMultiPly.Size = New System.Drawing.Size(101, 23)
        Me.txtMinMultiPly.TabIndex = 38
        'Label37
        Me.Label37.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label37.Location = New System.Drawing.Point(4, 138)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(182, 23)
        Me.Label37.TabIndex = 37
        Me.Label37.Text = "Min MultiPly:"
        Me.Label37.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comCreditPluType
        Me.comCreditPluType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCreditPluType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCreditPluType.FormattingEnabled = True
        Me.comCreditPluType.Location = New System.Drawing.Point(192, 114)
        Me.comCreditPluType.Name = "comCreditPluType"
        Me.comCreditPluType.Size = New System.Drawing.Size(161, 22)
        Me.comCreditPluType.TabIndex = 36
        'Label23
        Me.Label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(4, 114)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(182, 22)
        Me.Label23.TabIndex = 35
        Me.Label23.Text = "Credit PLU Type:"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtTicketsToPrint
        Me.txtTicketsToPrint.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtTicketsToPrint.ClearIsBackSpace = False
        Me.txtTicketsToPrint.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtTicketsToPrint.Location = New System.Drawing.Point(192, 88)
        Me.txtTicketsToPrint.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtTicketsToPrint.Name = "txtTicketsToPrint"
        Me.txtTicketsToPrint.PopUpTitle = ""
        Me.txtTicketsToPrint.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtTicketsToPrint.Size = New System.Drawing.Size(118, 22)
        Me.txtTicketsToPrint.TabIndex = 34
        'Label22
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(4, 88)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(182, 22)
        Me.Label22.TabIndex = 33
        Me.Label22.Text = "Tickets To Print:"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comRoomChargeCode
        Me.comRoomChargeCode.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comRoomChargeCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comRoomChargeCode.FormattingEnabled = True
        Me.comRoomChargeCode.Location = New System.Drawing.Point(192, 62)
        Me.comRoomChargeCode.Name = "comRoomChargeCode"
        Me.comRoomChargeCode.Size = New System.Drawing.Size(177, 22)
        Me.comRoomChargeCode.TabIndex = 32
        'Label18
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(4, 61)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(182, 23)
        Me.Label18.TabIndex = 31
        Me.Label18.Text = "Room Charge Code:"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtMaxQtyPerSale
        Me.txtMaxQtyPerSale.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMaxQtyPerSale.ClearIsBackSpace = False
        Me.txtMaxQtyPerSale.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtMaxQtyPerSale.Location = New System.Drawing.Point(192, 34)
        Me.txtMaxQtyPerSale.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtMaxQtyPerSale.Name = "txtMaxQtyPerSale"
        Me.txtMaxQtyPerSale.PopUpTitle = ""
        Me.txtMaxQtyPerSale.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtMaxQtyPerSale.Size = New System.Drawing.Size(101, 23)
        Me.txtMaxQtyPerSale.TabIndex = 30
        'Label17
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(4, 34)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(182, 23)
        Me.Label17.TabIndex = 29
        Me.Label17.Text = "Maximum Qty Per Sale:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtAgeLimit
        Me.txtAgeLimit.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtAgeLimit.ClearIsBackSpace = False
        Me.txtAgeLimit.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtAgeLimit.Location = New System.Drawing.Point(192, 8)
        Me.txtAgeLimit.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtAgeLimit.Name = "txtAgeLimit"
        Me.txtAgeLimit.PopUpTitle = ""
        Me.txtAgeLimit.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtAgeLimit.Size = New System.Drawing.Size(101, 22)
        Me.txtAgeLimit.TabIndex = 26
        'Label35
        Me.Label35.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label35.Location = New System.Drawing.Point(4, 8)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(182, 20)
        Me.Label35.TabIndex = 0
        Me.Label35.Text = "Minimum Age Check:"
        Me.Label35.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'TabPage10
        Me.TabPage10.Controls.Add(Me.Flags2)
        Me.TabPage10.Location = New System.Drawing.Point(4, 24)
        Me.TabPage10.Name = "TabPage10"
        Me.TabPage10.Size = New System.Drawing.Size(861, 359)
        Me.TabPage10.TabIndex = 15
        Me.TabPage10.Text = "Flags 3"
        Me.TabPage10.UseVisualStyleBackColor = True
        'Flags2
        Me.Flags2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Flags2.Flag = CType(0, Long)
        Me.Flags2.Location = New System.Drawing.Point(4, 3)
        Me.Flags2.Name = "Flags2"
        Me.Flags2.SingleColMode = False
        Me.Flags2.Size = New System.Drawing.Size(850, 343)
        Me.Flags2.TabIndex = 2
        'TabPage5
        Me.TabPage5.Controls.Add(Me.FsButton1)
        Me.TabPage5.Controls.Add(Me.NotesInputKeyboard)
        Me.TabPage5.Controls.Add(Me.comImage)
        Me.TabPage5.Controls.Add(Me.Label20)
        Me.TabPage5.Controls.Add(Me.txtNotes)
        Me.TabPage5.Location = New System.Drawing.Point(4, 24)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(861, 359)
        Me.TabPage5.TabIndex = 11
        Me.TabPage5.Text = "Notes"
        Me.TabPage5.UseVisualStyleBackColor = True
        'FsButton1
        Me.FsButton1.BackColor = System.Drawing.Color.Transparent
        Me.FsButton1.DisableClick = False
        Me.FsButton1.Location = New System.Drawing.Point(307, 12)
        Me.FsButton1.Name = "FsButton1"
        Me.FsButton1.Size = New System.Drawing.Size(85, 21)
        Me.FsButton1.TabIndex = 90
        Me.FsButton1.Text = "List Images"
        Me.FsButton1.TextPosition = CustomControl.Theme.TextAlignment.Left
        Me.FsButton1.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(255, Byte), Integer))
        'NotesInputKeyboard
        Me.NotesInputKeyboard.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NotesInputKeyboard.ArrowKeys = False
        Me.NotesInputKeyboard.BackColor = System.Drawing.Color.Transparent
        Me.NotesInputKeyboard.BeepDisabled = False
        Me.NotesInputKeyboard.ButtonColour = System.Drawing.Color.LightGray
        Me.NotesInputKeyboard.ButtonTheme = CustomControl.fsButton.Themes.Outlook
        Me.NotesInputKeyboard.CapsLock = False
        Me.NotesInputKeyboard.DontShiftNumbers = False
        Me.NotesInputKeyboard.FocusControl = Nothing
        Me.NotesInputKeyboard.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NotesInputKeyboard.KeyPadding = 0
        Me.NotesInputKeyboard.Location = New System.Drawing.Point(6, 211)
        Me.NotesInputKeyboard.MainWindowHandle = CType(0, Long)
        Me.NotesInputKeyboard.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.NotesInputKeyboard.MaxChars = CType(0, Long)
        Me.NotesInputKeyboard.MultiLine = False
        Me.NotesInputKeyboard.Name = "NotesInputKeyboard"
        Me.NotesInputKeyboard.ShowCaps = True
        Me.NotesInputKeyboard.Size = New System.Drawing.Size(850, 144)
        Me.NotesInputKeyboard.SuspendPaint = False
        Me.NotesInputKeyboard.TabIndex = 89
        'comImage
        Me.comImage.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comImage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comImage.FormattingEnabled = True
        Me.comImage.Location = New System.Drawing.Point(67, 13)
        Me.comImage.Name = "comImage"
        Me.comImage.Size = New System.Drawing.Size(226, 22)
        Me.comImage.TabIndex = 88
        'Label20
        Me.Label20.Location = New System.Drawing.Point(3, 12)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(58, 22)
        Me.Label20.TabIndex = 87
        Me.Label20.Text = "Image:"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtNotes
        Me.txtNotes.AcceptsReturn = True
        Me.txtNotes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNotes.Location = New System.Drawing.Point(4, 46)
        Me.txtNotes.MaxLength = 4000
        Me.txtNotes.Multiline = True
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtNotes.Size = New System.Drawing.Size(852, 158)
        Me.txtNotes.TabIndex = 3
        'TabPage7
        Me.TabPage7.Controls.Add(Me.comPriorityKVPrinter)
        Me.TabPage7.Controls.Add(Me.Label50)
        Me.TabPage7.Controls.Add(Me.comQSRItemType)
        Me.TabPage7.Controls.Add(Me.Label49)
        Me.TabPage7.Controls.Add(Me.KVFlags)
        Me.TabPage7.Location = New System.Drawing.Point(4, 24)
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.Size = New System.Drawing.Size(861, 359)
        Me.TabPage7.TabIndex = 12
        Me.TabPage7.Text = "Kitchen Video"
        Me.TabPage7.UseVisualStyleBackColor = True
        'comPriorityKVPrinter
        Me.comPriorityKVPrinter.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.comPriorityKVPrinter.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comPriorityKVPrinter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comPriorityKVPrinter.FormattingEnabled = True
        Me.comPriorityKVPrinter.Location = New System.Drawing.Point(116, 279)
        Me.comPriorityKVPrinter.Name = "comPriorityKVPrinter"
        Me.comPriorityKVPrinter.Size = New System.Drawing.Size(292, 22)
        Me.comPriorityKVPrinter.TabIndex = 92
        'Label50
        Me.Label50.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label50.Location = New System.Drawing.Point(9, 278)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(101, 23)
        Me.Label50.TabIndex = 91
        Me.Label50.Text = "Priority KV:"
        Me.Label50.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comQSRItemType
        Me.comQSRItemType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comQSRItemType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comQSRItemType.FormattingEnabled = True
        Me.comQSRItemType.Location = New System.Drawing.Point(116, 251)
        Me.comQSRItemType.Name = "comQSRItemType"
        Me.comQSRItemType.Size = New System.Drawing.Size(226, 22)
        Me.comQSRItemType.TabIndex = 90
        'Label49
        Me.Label49.Location = New System.Drawing.Point(12, 251)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(98, 23)
        Me.Label49.TabIndex = 89
        Me.Label49.Text = "Item Type:"
        Me.Label49.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'KVFlags
        Me.KVFlags.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.KVFlags.Flag = CType(0, Long)
        Me.KVFlags.Location = New System.Drawing.Point(4, 3)
        Me.KVFlags.Name = "KVFlags"
        Me.KVFlags.SingleColMode = False
        Me.KVFlags.Size = New System.Drawing.Size(852, 243)
        Me.KVFlags.TabIndex = 1
        'TabPage8
        Me.TabPage8.Controls.Add(Me.chkDisableWhenZero)
        Me.TabPage8.Controls.Add(Me.chkCountDownEnabled)
        Me.TabPage8.Controls.Add(Me.txtPluCountDownLevel)
        Me.TabPage8.Controls.Add(Me.Label36)
        Me.TabPage8.Location = New System.Drawing.Point(4, 24)
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.Size = New System.Drawing.Size(861, 359)
        Me.TabPage8.TabIndex = 13
        Me.TabPage8.Text = "Plu Stock"
        Me.TabPage8.UseVisualStyleBackColor = True
        'chkDisableWhenZero
        Me.chkDisableWhenZero.AutoSize = True
        Me.chkDisableWhenZero.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkDisableWhenZero.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDisableWhenZero.Location = New System.Drawing.Point(66, 104)
        Me.chkDisableWhenZero.Name = "chkDisableWhenZero"
        Me.chkDisableWhenZero.Size = New System.Drawing.Size(131, 19)
        Me.chkDisableWhenZero.TabIndex = 32
        Me.chkDisableWhenZero.Text = "Disable When Zero"
        Me.chkDisableWhenZero.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkDisableWhenZero.UseVisualStyleBackColor = True
        'chkCountDownEnabled
        Me.chkCountDownEnabled.AutoSize = True
        Me.chkCountDownEnabled.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkCountDownEnabled.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkCountDownEnabled.Location = New System.Drawing.Point(55, 30)
        Me.chkCountDownEnabled.Name = "chkCountDownEnabled"
        Me.chkCountDownEnabled.Size = New System.Drawing.Size(142, 19)
        Me.chkCountDownEnabled.TabIndex = 31
        Me.chkCountDownEnabled.Text = "Count Down Enabled"
        Me.chkCountDownEnabled.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkCountDownEnabled.UseVisualStyleBackColor = True
        'txtPluCountDownLevel
        Me.txtPluCountDownLevel.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtPluCountDownLevel.ClearIsBackSpace = False
        Me.txtPluCountDownLevel.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtPluCountDownLevel.Location = New System.Drawing.Point(185, 64)
        Me.txtPluCountDownLevel.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtPluCountDownLevel.Name = "txtPluCountDownLevel"
        Me.txtPluCountDownLevel.PopUpTitle = ""
        Me.txtPluCountDownLevel.PopupType = CustomControl.InputBox.MaskOptions.msCurrency
        Me.txtPluCountDownLevel.Size = New System.Drawing.Size(118, 23)
        Me.txtPluCountDownLevel.TabIndex = 30
        'Label36
        Me.Label36.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label36.Location = New System.Drawing.Point(14, 64)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(165, 23)
        Me.Label36.TabIndex = 29
        Me.Label36.Text = "Plu Count Down Level:"
        Me.Label36.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'TabPage9
        Me.TabPage9.Controls.Add(Me.lstBaskets)
        Me.TabPage9.Location = New System.Drawing.Point(4, 24)
        Me.TabPage9.Name = "TabPage9"
        Me.TabPage9.Size = New System.Drawing.Size(861, 359)
        Me.TabPage9.TabIndex = 14
        Me.TabPage9.Text = "Baskets"
        Me.TabPage9.UseVisualStyleBackColor = True
        'lstBaskets
        Me.lstBaskets.AllowHilightItem = True
        Me.lstBaskets.AllowSort = True
        Me.lstBaskets.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstBaskets.BackGroundColour = System.Drawing.Color.Black
        Me.lstBaskets.BeepDisabled = False
        Me.lstBaskets.ButtonTheme = CustomControl.fsButton.Themes.Outlook
        Me.lstBaskets.CancelButtonText = "ESC"
        Me.lstBaskets.ClearBufferDelay = 3
        Me.lstBaskets.DefaultFontName = "Microsoft Sans Serif"
        Me.lstBaskets.DefaultFontSize = 9.0!
        Me.lstBaskets.DisableDoubleClick = False
        Me.lstBaskets.EnableKineticScroll = False
        Me.lstBaskets.HeaderHeight = 30
        Me.lstBaskets.HilightBackColour = System.Drawing.Color.White
        Me.lstBaskets.HilightForeColour = System.Drawing.Color.Black
        Me.lstBaskets.ItemPadding = 0
        Me.lstBaskets.Location = New System.Drawing.Point(5, 9)
        Me.lstBaskets.MultiSelectMode = False
        Me.lstBaskets.MultiToggleMode = False
        Me.lstBaskets.Name = "lstBaskets"
        Me.lstBaskets.NoRecordsText = ""
        Me.lstBaskets.OKButtonText = "OK"
        Me.lstBaskets.ResizeColNo = 0
        Me.lstBaskets.SearchCol = 2
        Me.lstBaskets.SelectedIndex = 0
        Me.lstBaskets.ShowFooters = False
        Me.lstBaskets.ShowHeaders = False
        Me.lstBaskets.ShowOkCancelKeys = False
        Me.lstBaskets.ShowScrollKeys = True
        Me.lstBaskets.Size = New System.Drawing.Size(851, 347)
        Me.lstBaskets.TabIndex = 0
        Me.lstBaskets.Text = "RoundedListview1"
        Me.lstBaskets.TopIndex = CType(0, Long)
        Me.lstBaskets.UseFilteredSearch = False
        Me.lstBaskets.WantGraphicToggle = False
        'TabTaxGroups
        Me.TabTaxGroups.Controls.Add(Me.btnaddRule)
        Me.TabTaxGroups.Controls.Add(Me.treeTaxGroupLinks)
        Me.TabTaxGroups.Location = New System.Drawing.Point(4, 24)
        Me.TabTaxGroups.Name = "TabTaxGroups"
        Me.TabTaxGroups.Size = New System.Drawing.Size(861, 359)
        Me.TabTaxGroups.TabIndex = 16
        Me.TabTaxGroups.Text = "Tax Groups"
        Me.TabTaxGroups.UseVisualStyleBackColor = True
        'btnaddRule
        Me.btnaddRule.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnaddRule.BackColor = System.Drawing.Color.Transparent
        Me.btnaddRule.DisableClick = False
        Me.btnaddRule.Location = New System.Drawing.Point(4, 511)
        Me.btnaddRule.Name = "btnaddRule"
        Me.btnaddRule.Size = New System.Drawing.Size(103, 33)
        Me.btnaddRule.TabIndex = 85
        Me.btnaddRule.Text = "Add Rule"
        Me.btnaddRule.TextPosition = CustomControl.Theme.TextAlignment.Left
        Me.btnaddRule.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(255, Byte), Integer))
        'treeTaxGroupLinks
        Me.treeTaxGroupLinks.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.treeTaxGroupLinks.ColStartPosition = 100
        Me.treeTaxGroupLinks.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawText
        Me.treeTaxGroupLinks.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.treeTaxGroupLinks.FullRowSelect = True
        Me.treeTaxGroupLinks.Location = New System.Drawing.Point(5, 3)
        Me.treeTaxGroupLinks.Name = "treeTaxGroupLinks"
        Me.treeTaxGroupLinks.Size = New System.Drawing.Size(849, 353)
        Me.treeTaxGroupLinks.TabIndex = 81
        Me.treeTaxGroupLinks.ToggleChecks = False
        'tabDietReq
        Me.tabDietReq.Controls.Add(Me.lstDietRequirements)
        Me.tabDietReq.Location = New System.Drawing.Point(4, 24)
        Me.tabDietReq.Name = "tabDietReq"
        Me.tabDietReq.Size = New System.Drawing.Size(861, 359)
        Me.tabDietReq.TabIndex = 17
        Me.tabDietReq.Text = "Diet Requirements"
        Me.tabDietReq.UseVisualStyleBackColor = True
        'lstDietRequirements
        Me.lstDietRequirements.AllowHilightItem = True
        Me.lstDietRequirements.AllowSort = True
        Me.lstDietRequirements.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstDietRequirements.BackGroundColour = System.Drawing.Color.Black
        Me.lstDietRequirements.BeepDisabled = False
        Me.lstDietRequirements.ButtonTheme = CustomControl.fsButton.Themes.Outlook
        Me.lstDietRequirements.CancelButtonText = "ESC"
        Me.lstDietRequirements.ClearBufferDelay = 3
        Me.lstDietRequirements.DefaultFontName = "Microsoft Sans Serif"
        Me.lstDietRequirements.DefaultFontSize = 9.0!
        Me.lstDietRequirements.DisableDoubleClick = False
        Me.lstDietRequirements.EnableKineticScroll = False
        Me.lstDietRequirements.HeaderHeight = 30
        Me.lstDietRequirements.HilightBackColour = System.Drawing.Color.White
        Me.lstDietRequirements.HilightForeColour = System.Drawing.Color.Black
        Me.lstDietRequirements.ItemPadding = 0
        Me.lstDietRequirements.Location = New System.Drawing.Point(3, 3)
        Me.lstDietRequirements.MultiSelectMode = False
        Me.lstDietRequirements.MultiToggleMode = False
        Me.lstDietRequirements.Name = "lstDietRequirements"
        Me.lstDietRequirements.NoRecordsText = ""
        Me.lstDietRequirements.OKButtonText = "OK"
        Me.lstDietRequirements.ResizeColNo = 0
        Me.lstDietRequirements.SearchCol = 2
        Me.lstDietRequirements.SelectedIndex = 0
        Me.lstDietRequirements.ShowFooters = False
        Me.lstDietRequirements.ShowHeaders = False
        Me.lstDietRequirements.ShowOkCancelKeys = False
        Me.lstDietRequirements.ShowScrollKeys = True
        Me.lstDietRequirements.Size = New System.Drawing.Size(853, 353)
        Me.lstDietRequirements.TabIndex = 1
        Me.lstDietRequirements.Text = "RoundedListview1"
        Me.lstDietRequirements.TopIndex = CType(0, Long)
        Me.lstDietRequirements.UseFilteredSearch = False
        Me.lstDietRequirements.WantGraphicToggle = False
        'tabPluOptions
        Me.tabPluOptions.Controls.Add(Me.TreeGlobalFlags)
        Me.tabPluOptions.Controls.Add(Me.comPluOptionsList)
        Me.tabPluOptions.Controls.Add(Me.Label48)
        Me.tabPluOptions.Location = New System.Drawing.Point(4, 24)
        Me.tabPluOptions.Name = "tabPluOptions"
        Me.tabPluOptions.Size = New System.Drawing.Size(861, 359)
        Me.tabPluOptions.TabIndex = 18
        Me.tabPluOptions.Text = "PLU Option"
        Me.tabPluOptions.UseVisualStyleBackColor = True
        'TreeGlobalFlags
        Me.TreeGlobalFlags.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TreeGlobalFlags.BackColor = System.Drawing.Color.White
        Me.TreeGlobalFlags.ColStartPosition = 100
        Me.TreeGlobalFlags.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawText
        Me.TreeGlobalFlags.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeGlobalFlags.ForeColor = System.Drawing.Color.Black
        Me.TreeGlobalFlags.FullRowSelect = True
        Me.TreeGlobalFlags.Location = New System.Drawing.Point(3, 47)
        Me.TreeGlobalFlags.Name = "TreeGlobalFlags"
        Me.TreeGlobalFlags.Size = New System.Drawing.Size(853, 309)
        Me.TreeGlobalFlags.TabIndex = 27
        Me.TreeGlobalFlags.ToggleChecks = False
        'comPluOptionsList
        Me.comPluOptionsList.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comPluOptionsList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comPluOptionsList.FormattingEnabled = True
        Me.comPluOptionsList.Location = New System.Drawing.Point(142, 12)
        Me.comPluOptionsList.Name = "comPluOptionsList"
        Me.comPluOptionsList.Size = New System.Drawing.Size(342, 22)
        Me.comPluOptionsList.TabIndex = 26
        'Label48
        Me.Label48.Location = New System.Drawing.Point(9, 13)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(127, 20)
        Me.Label48.TabIndex = 25
        Me.Label48.Text = "Plu Options"
        Me.Label48.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'tabDietarySuitability
        Me.tabDietarySuitability.Controls.Add(Me.lstDietSuitability)
        Me.tabDietarySuitability.Controls.Add(Me.comContainsDeitarySuitability)
        Me.tabDietarySuitability.Controls.Add(Me.Label33)
        Me.tabDietarySuitability.Location = New System.Drawing.Point(4, 24)
        Me.tabDietarySuitability.Name = "tabDietarySuitability"
        Me.tabDietarySuitability.Size = New System.Drawing.Size(861, 359)
        Me.tabDietarySuitability.TabIndex = 19
        Me.tabDietarySuitability.Text = "Dietary Suitability"
        Me.tabDietarySuitability.UseVisualStyleBackColor = True
        'lstDietSuitability
        Me.lstDietSuitability.AllowHilightItem = True
        Me.lstDietSuitability.AllowSort = True
        Me.lstDietSuitability.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstDietSuitability.BackGroundColour = System.Drawing.Color.Black
        Me.lstDietSuitability.BeepDisabled = False
        Me.lstDietSuitability.ButtonTheme = CustomControl.fsButton.Themes.Outlook
        Me.lstDietSuitability.CancelButtonText = "ESC"
        Me.lstDietSuitability.ClearBufferDelay = 3
        Me.lstDietSuitability.DefaultFontName = "Microsoft Sans Serif"
        Me.lstDietSuitability.DefaultFontSize = 9.0!
        Me.lstDietSuitability.DisableDoubleClick = False
        Me.lstDietSuitability.EnableKineticScroll = False
        Me.lstDietSuitability.HeaderHeight = 30
        Me.lstDietSuitability.HilightBackColour = System.Drawing.Color.White
        Me.lstDietSuitability.HilightForeColour = System.Drawing.Color.Black
        Me.lstDietSuitability.ItemPadding = 0
        Me.lstDietSuitability.Location = New System.Drawing.Point(3, 39)
        Me.lstDietSuitability.MultiSelectMode = False
        Me.lstDietSuitability.MultiToggleMode = False
        Me.lstDietSuitability.Name = "lstDietSuitability"
        Me.lstDietSuitability.NoRecordsText = ""
        Me.lstDietSuitability.OKButtonText = "OK"
        Me.lstDietSuitability.ResizeColNo = 0
        Me.lstDietSuitability.SearchCol = 2
        Me.lstDietSuitability.SelectedIndex = 0
        Me.lstDietSuitability.ShowFooters = False
        Me.lstDietSuitability.ShowHeaders = False
        Me.lstDietSuitability.ShowOkCancelKeys = False
        Me.lstDietSuitability.ShowScrollKeys = True
        Me.lstDietSuitability.Size = New System.Drawing.Size(853, 317)
        Me.lstDietSuitability.TabIndex = 29
        Me.lstDietSuitability.Text = "lstDietSuitability"
        Me.lstDietSuitability.TopIndex = CType(0, Long)
        Me.lstDietSuitability.UseFilteredSearch = False
        Me.lstDietSuitability.WantGraphicToggle = False
        'comContainsDeitarySuitability
        Me.comContainsDeitarySuitability.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comContainsDeitarySuitability.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comContainsDeitarySuitability.FormattingEnabled = True
        Me.comContainsDeitarySuitability.Location = New System.Drawing.Point(195, 11)
        Me.comContainsDeitarySuitability.Name = "comContainsDeitarySuitability"
        Me.comContainsDeitarySuitability.Size = New System.Drawing.Size(141, 22)
        Me.comContainsDeitarySuitability.TabIndex = 28
        'Label33
        Me.Label33.Location = New System.Drawing.Point(6, 11)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(183, 22)
        Me.Label33.TabIndex = 27
        Me.Label33.Text = "Contains Dietary Suitability ?"
        Me.Label33.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'tabAllergens
        Me.tabAllergens.AutoScroll = True
        Me.tabAllergens.Controls.Add(Me.ComboBoxEx1)
        Me.tabAllergens.Controls.Add(Me.Label34)
        Me.tabAllergens.Location = New System.Drawing.Point(4, 24)
        Me.tabAllergens.Name = "tabAllergens"
        Me.tabAllergens.Size = New System.Drawing.Size(861, 359)
        Me.tabAllergens.TabIndex = 20
        Me.tabAllergens.Text = "Allergens"
        Me.tabAllergens.UseVisualStyleBackColor = True
        'ComboBoxEx1
        Me.ComboBoxEx1.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ComboBoxEx1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxEx1.FormattingEnabled = True
        Me.ComboBoxEx1.Location = New System.Drawing.Point(143, 12)
        Me.ComboBoxEx1.Name = "ComboBoxEx1"
        Me.ComboBoxEx1.Size = New System.Drawing.Size(141, 22)
        Me.ComboBoxEx1.TabIndex = 30
        'Label34
        Me.Label34.Location = New System.Drawing.Point(9, 12)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(128, 22)
        Me.Label34.TabIndex = 29
        Me.Label34.Text = "ContainsAllergens ?"
        Me.Label34.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'tabVariants
        Me.tabVariants.Controls.Add(Me.btnDeleteVariants)
        Me.tabVariants.Controls.Add(Me.btnAddNewVariants)
        Me.tabVariants.Controls.Add(Me.lstVariants)
        Me.tabVariants.Location = New System.Drawing.Point(4, 24)
        Me.tabVariants.Name = "tabVariants"
        Me.tabVariants.Size = New System.Drawing.Size(861, 359)
        Me.tabVariants.TabIndex = 21
        Me.tabVariants.Text = "Variants"
        Me.tabVariants.UseVisualStyleBackColor = True
        'btnDeleteVariants
        Me.btnDeleteVariants.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteVariants.BackColor = System.Drawing.Color.Transparent
        Me.btnDeleteVariants.ButtonTheme = CustomControl.fsButton.Themes.Outlook
        Me.btnDeleteVariants.DisableClick = False
        Me.btnDeleteVariants.Location = New System.Drawing.Point(768, 322)
        Me.btnDeleteVariants.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnDeleteVariants.Name = "btnDeleteVariants"
        Me.btnDeleteVariants.Size = New System.Drawing.Size(88, 30)
        Me.btnDeleteVariants.TabIndex = 91
        Me.btnDeleteVariants.Text = "Delete"
        Me.btnDeleteVariants.TextPosition = CustomControl.Theme.TextAlignment.Left
        Me.btnDeleteVariants.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        'btnAddNewVariants
        Me.btnAddNewVariants.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNewVariants.BackColor = System.Drawing.Color.Transparent
        Me.btnAddNewVariants.ButtonTheme = CustomControl.fsButton.Themes.Outlook
        Me.btnAddNewVariants.DisableClick = False
        Me.btnAddNewVariants.Location = New System.Drawing.Point(676, 322)
        Me.btnAddNewVariants.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnAddNewVariants.Name = "btnAddNewVariants"
        Me.btnAddNewVariants.Size = New System.Drawing.Size(86, 30)
        Me.btnAddNewVariants.TabIndex = 90
        Me.btnAddNewVariants.Text = "Add New"
        Me.btnAddNewVariants.TextPosition = CustomControl.Theme.TextAlignment.Left
        Me.btnAddNewVariants.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        'lstVariants
        Me.lstVariants.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstVariants.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstVariants.FullRowSelect = True
        Me.lstVariants.HideSelection = False
        Me.lstVariants.Location = New System.Drawing.Point(4, 3)
        Me.lstVariants.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lstVariants.MultiSelect = False
        Me.lstVariants.Name = "lstVariants"
        Me.lstVariants.Size = New System.Drawing.Size(852, 315)
        Me.lstVariants.TabIndex = 89
        Me.lstVariants.UseCompatibleStateImageBehavior = False
        Me.lstVariants.View = System.Windows.Forms.View.Details
        'comKeyboardGroup
        Me.comKeyboardGroup.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKeyboardGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKeyboardGroup.FormattingEnabled = True
        Me.comKeyboardGroup.Location = New System.Drawing.Point(499, 157)
        Me.comKeyboardGroup.Name = "comKeyboardGroup"
        Me.comKeyboardGroup.Size = New System.Drawing.Size(190, 22)
        Me.comKeyboardGroup.TabIndex = 86
        'Label19
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(380, 157)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(111, 22)
        Me.Label19.TabIndex = 85
        Me.Label19.Text = "Keyboard Group:"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'comPromptGroup
        Me.comPromptGroup.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comPromptGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comPromptGroup.FormattingEnabled = True
        Me.comPromptGroup.Location = New System.Drawing.Point(499, 181)
        Me.comPromptGroup.Name = "comPromptGroup"
        Me.comPromptGroup.Size = New System.Drawing.Size(190, 22)
        Me.comPromptGroup.TabIndex = 88
        'Label21
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(380, 181)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(111, 23)
        Me.Label21.TabIndex = 87
        Me.Label21.Text = "Prompt Group:"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtKPDescription
        Me.txtKPDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtKPDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtKPDescription.ClearIsBackSpace = False
        Me.txtKPDescription.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtKPDescription.Location = New System.Drawing.Point(182, 82)
        Me.txtKPDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtKPDescription.Name = "txtKPDescription"
        Me.txtKPDescription.PopUpTitle = ""
        Me.txtKPDescription.PopupType = CustomControl.InputBox.MaskOptions.msAnyString
        Me.txtKPDescription.Size = New System.Drawing.Size(424, 22)
        Me.txtKPDescription.TabIndex = 90
        'Label25
        Me.Label25.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.Location = New System.Drawing.Point(10, 82)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(166, 22)
        Me.Label25.TabIndex = 89
        Me.Label25.Text = "KP Description:"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'Button1
        Me.Button1.Location = New System.Drawing.Point(408, 27)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(39, 27)
        Me.Button1.TabIndex = 91
        Me.Button1.Text = ">"
        Me.Button1.UseVisualStyleBackColor = True
        'Button2
        Me.Button2.Location = New System.Drawing.Point(369, 27)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(39, 27)
        Me.Button2.TabIndex = 92
        Me.Button2.Text = "<"
        Me.Button2.UseVisualStyleBackColor = True
        'txtReceiptDescription
        Me.txtReceiptDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtReceiptDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtReceiptDescription.ClearIsBackSpace = False
        Me.txtReceiptDescription.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtReceiptDescription.Location = New System.Drawing.Point(182, 107)
        Me.txtReceiptDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtReceiptDescription.Name = "txtReceiptDescription"
        Me.txtReceiptDescription.PopUpTitle = ""
        Me.txtReceiptDescription.PopupType = CustomControl.InputBox.MaskOptions.msAnyString
        Me.txtReceiptDescription.Size = New System.Drawing.Size(424, 22)
        Me.txtReceiptDescription.TabIndex = 94
        'Label47
        Me.Label47.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label47.Location = New System.Drawing.Point(10, 107)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(166, 22)
        Me.Label47.TabIndex = 93
        Me.Label47.Text = "Receipt Description:"
        Me.Label47.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'txtSecondaryDescription
        Me.txtSecondaryDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSecondaryDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtSecondaryDescription.ClearIsBackSpace = False
        Me.txtSecondaryDescription.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtSecondaryDescription.Location = New System.Drawing.Point(182, 132)
        Me.txtSecondaryDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.lfInputBox
        Me.txtSecondaryDescription.MaxLength = 80
        Me.txtSecondaryDescription.Name = "txtSecondaryDescription"
        Me.txtSecondaryDescription.PopUpTitle = ""
        Me.txtSecondaryDescription.PopupType = CustomControl.InputBox.MaskOptions.msAnyString
        Me.txtSecondaryDescription.Size = New System.Drawing.Size(424, 22)
        Me.txtSecondaryDescription.TabIndex = 96
        'Label29
        Me.Label29.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label29.Location = New System.Drawing.Point(10, 132)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(166, 22)
        Me.Label29.TabIndex = 95
        Me.Label29.Text = "Secondary Description:"
        Me.Label29.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        'frmPlus
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(881, 648)
        Me.Controls.Add(Me.txtSecondaryDescription)
        Me.Controls.Add(Me.Label29)
        Me.Controls.Add(Me.txtReceiptDescription)
        Me.Controls.Add(Me.Label47)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.txtKPDescription)
        Me.Controls.Add(Me.Label25)
        Me.Controls.Add(Me.comPromptGroup)
        Me.Controls.Add(Me.Label21)
        Me.Controls.Add(Me.comKeyboardGroup)
        Me.Controls.Add(Me.Label19)
        Me.Controls.Add(Me.chkDisabled)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.comPrintGroup)
        Me.Controls.Add(Me.comSalesGroup)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmPlus"
        Me.OKButtonVisible = True
        Me.ShowInTaskbar = False
        Me.Title = "Plus"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.comSalesGroup, 0)
        Me.Controls.SetChildIndex(Me.comPrintGroup, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.chkDisabled, 0)
        Me.Controls.SetChildIndex(Me.Label19, 0)
        Me.Controls.SetChildIndex(Me.comKeyboardGroup, 0)
        Me.Controls.SetChildIndex(Me.Label21, 0)
        Me.Controls.SetChildIndex(Me.comPromptGroup, 0)
        Me.Controls.SetChildIndex(Me.Label25, 0)
        Me.Controls.SetChildIndex(Me.txtKPDescription, 0)
        Me.Controls.SetChildIndex(Me.Button1, 0)
        Me.Controls.SetChildIndex(Me.Button2, 0)
        Me.Controls.SetChildIndex(Me.Label47, 0)
        Me.Controls.SetChildIndex(Me.txtReceiptDescription, 0)
        Me.Controls.SetChildIndex(Me.Label29, 0)
        Me.Controls.SetChildIndex(Me.txtSecondaryDescription, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPageCondLists.ResumeLayout(False)
        Me.TabPageBarcodes.ResumeLayout(False)
        Me.TabPage6.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.TabPage10.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        Me.TabPage7.ResumeLayout(False)
        Me.TabPage8.ResumeLayout(False)
        Me.TabPage8.PerformLayout()
        Me.TabPage9.ResumeLayout(False)
        Me.TabTaxGroups.ResumeLayout(False)
        Me.tabDietReq.ResumeLayout(False)
        Me.tabPluOptions.ResumeLayout(False)
        Me.tabDietarySuitability.ResumeLayout(False)
        Me.tabAllergens.ResumeLayout(False)
        Me.tabVariants.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
