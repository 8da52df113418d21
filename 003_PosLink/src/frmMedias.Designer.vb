<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMedias
    Inherits PosLink.frmProgramBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtOffset = New System.Windows.Forms.TextBox
        Me.ComCIDTotal = New CustomControl.ComboBoxEx2
        Me.Label4 = New System.Windows.Forms.Label
        Me.comOpensDrawer = New CustomControl.ComboBoxEx2
        Me.Label5 = New System.Windows.Forms.Label
        Me.comMediaType = New CustomControl.ComboBoxEx2
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtDescription = New CustomControl.InputBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtCurrencySymbol = New CustomControl.InputBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.comChangeMedia = New CustomControl.ComboBoxEx2
        Me.Label11 = New System.Windows.Forms.Label
        Me.txtDrawerLiftValue = New CustomControl.InputBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.comMandatoryAdjustment = New CustomControl.ComboBoxEx2
        Me.Label23 = New System.Windows.Forms.Label
        Me.comOverTenderingType = New CustomControl.ComboBoxEx2
        Me.Label22 = New System.Windows.Forms.Label
        Me.comConfirmTrackType = New CustomControl.ComboBoxEx2
        Me.Label21 = New System.Windows.Forms.Label
        Me.comMediaPromptGroup = New CustomControl.ComboBoxEx2
        Me.Label20 = New System.Windows.Forms.Label
        Me.comSaleType = New CustomControl.ComboBoxEx2
        Me.Label19 = New System.Windows.Forms.Label
        Me.txtMediaQtyFactor = New CustomControl.InputBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.comLiveStoreMediaMapping = New CustomControl.ComboBoxEx2
        Me.Label16 = New System.Windows.Forms.Label
        Me.comMediaRounding = New CustomControl.ComboBoxEx2
        Me.Label15 = New System.Windows.Forms.Label
        Me.comRoomChargeCode = New CustomControl.ComboBoxEx
        Me.Label18 = New System.Windows.Forms.Label
        Me.txtMaxTenderValue = New CustomControl.InputBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.txtMinTenderValue = New CustomControl.InputBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.txtReceiptCopies = New CustomControl.InputBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.chkCompulsoryReceipt = New System.Windows.Forms.CheckBox
        Me.chkPrePayMedia = New System.Windows.Forms.CheckBox
        Me.chkEnforceCashDec = New System.Windows.Forms.CheckBox
        Me.chkAllowZeroBalanceSale = New System.Windows.Forms.CheckBox
        Me.comNoChangeGiven = New System.Windows.Forms.CheckBox
        Me.comDontShowInCashDec = New System.Windows.Forms.CheckBox
        Me.chkPrintExtraWithSig = New System.Windows.Forms.CheckBox
        Me.chkEnforceTendering = New System.Windows.Forms.CheckBox
        Me.chkInhibitPartialTender = New System.Windows.Forms.CheckBox
        Me.chkInhibitOverTender = New System.Windows.Forms.CheckBox
        Me.TabPage4 = New System.Windows.Forms.TabPage
        Me.Flags2 = New CustomControl.FlagsControl
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.chkPrintOnBills = New System.Windows.Forms.CheckBox
        Me.txtLastTradeDate = New CustomControl.InputBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.btnGetRate = New CustomControl.fsButton
        Me.txtExchRate = New CustomControl.InputBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.chkOtherCurrency = New System.Windows.Forms.CheckBox
        Me.comOtherCurrency = New CustomControl.ComboBoxEx2
        Me.Label8 = New System.Windows.Forms.Label
        Me.TabPage5 = New System.Windows.Forms.TabPage
        Me.btnDeleteRestriction = New CustomControl.fsButton
        Me.btnAddNewRestriction = New CustomControl.fsButton
        Me.lstRestrictions = New System.Windows.Forms.ListView
        Me.TabPage6 = New System.Windows.Forms.TabPage
        Me.lstSeatingAreas = New CustomControl.RoundedListview
        Me.TabControl1.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(94, 33)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(85, 21)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Media No:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(185, 33)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(83, 21)
        Me.txtOffset.TabIndex = 76
        '
        'ComCIDTotal
        '
        Me.ComCIDTotal.BackgroundColour = System.Drawing.Color.White
        Me.ComCIDTotal.BeepDisabled = False
        Me.ComCIDTotal.ButtonColour = System.Drawing.Color.Empty
        Me.ComCIDTotal.ButtonTextColour = System.Drawing.Color.Empty
        Me.ComCIDTotal.ButtonTheme = CustomControl.fsButton.Themes.DefaultColor
        Me.ComCIDTotal.Location = New System.Drawing.Point(185, 62)
        Me.ComCIDTotal.MaxDropItems = 10
        Me.ComCIDTotal.Name = "ComCIDTotal"
        Me.ComCIDTotal.SelectedIndex = 0
        Me.ComCIDTotal.SelectedItem = Nothing
        Me.ComCIDTotal.SingleClickSelection = True
        Me.ComCIDTotal.Size = New System.Drawing.Size(185, 22)
        Me.ComCIDTotal.TabIndex = 90
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(9, 62)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(173, 22)
        Me.Label4.TabIndex = 89
        Me.Label4.Text = "CID Total:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comOpensDrawer
        '
        Me.comOpensDrawer.BackgroundColour = System.Drawing.Color.White
        Me.comOpensDrawer.BeepDisabled = False
        Me.comOpensDrawer.ButtonColour = System.Drawing.Color.Empty
        Me.comOpensDrawer.ButtonTextColour = System.Drawing.Color.Empty
        Me.comOpensDrawer.ButtonTheme = CustomControl.fsButton.Themes.DefaultColor
        Me.comOpensDrawer.Location = New System.Drawing.Point(185, 35)
        Me.comOpensDrawer.MaxDropItems = 10
        Me.comOpensDrawer.Name = "comOpensDrawer"
        Me.comOpensDrawer.SelectedIndex = 0
        Me.comOpensDrawer.SelectedItem = Nothing
        Me.comOpensDrawer.SingleClickSelection = True
        Me.comOpensDrawer.Size = New System.Drawing.Size(185, 22)
        Me.comOpensDrawer.TabIndex = 84
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(9, 35)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(173, 22)
        Me.Label5.TabIndex = 83
        Me.Label5.Text = "Opens Drawer:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comMediaType
        '
        Me.comMediaType.BackgroundColour = System.Drawing.Color.White
        Me.comMediaType.BeepDisabled = False
        Me.comMediaType.ButtonColour = System.Drawing.Color.Empty
        Me.comMediaType.ButtonTextColour = System.Drawing.Color.Empty
        Me.comMediaType.ButtonTheme = CustomControl.fsButton.Themes.DefaultColor
        Me.comMediaType.Location = New System.Drawing.Point(185, 8)
        Me.comMediaType.MaxDropItems = 10
        Me.comMediaType.Name = "comMediaType"
        Me.comMediaType.SelectedIndex = 0
        Me.comMediaType.SelectedItem = Nothing
        Me.comMediaType.SingleClickSelection = True
        Me.comMediaType.Size = New System.Drawing.Size(185, 22)
        Me.comMediaType.TabIndex = 80
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(9, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(173, 22)
        Me.Label2.TabIndex = 79
        Me.Label2.Text = "Media Type:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDescription
        '
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.ClearIsBackSpace = False
        Me.txtDescription.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDescription.Location = New System.Drawing.Point(185, 59)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.DefaultColor
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumericPlusDefault
        Me.txtDescription.Size = New System.Drawing.Size(329, 22)
        Me.txtDescription.TabIndex = 78
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(94, 59)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(85, 23)
        Me.Label7.TabIndex = 77
        Me.Label7.Text = "Description"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCurrencySymbol
        '
        Me.txtCurrencySymbol.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCurrencySymbol.ClearIsBackSpace = False
        Me.txtCurrencySymbol.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtCurrencySymbol.Location = New System.Drawing.Point(513, 172)
        Me.txtCurrencySymbol.LookFeel = CustomControl.InputBox.enumLookAndFeel.DefaultColor
        Me.txtCurrencySymbol.Name = "txtCurrencySymbol"
        Me.txtCurrencySymbol.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumericPlusDefault
        Me.txtCurrencySymbol.Size = New System.Drawing.Size(96, 22)
        Me.txtCurrencySymbol.TabIndex = 93
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(357, 174)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(150, 20)
        Me.Label3.TabIndex = 92
        Me.Label3.Text = "Currency Symbol:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comChangeMedia
        '
        Me.comChangeMedia.BackgroundColour = System.Drawing.Color.White
        Me.comChangeMedia.BeepDisabled = False
        Me.comChangeMedia.ButtonColour = System.Drawing.Color.Empty
        Me.comChangeMedia.ButtonTextColour = System.Drawing.Color.Empty
        Me.comChangeMedia.ButtonTheme = CustomControl.fsButton.Themes.DefaultColor
        Me.comChangeMedia.Location = New System.Drawing.Point(185, 88)
        Me.comChangeMedia.MaxDropItems = 10
        Me.comChangeMedia.Name = "comChangeMedia"
        Me.comChangeMedia.SelectedIndex = 0
        Me.comChangeMedia.SelectedItem = Nothing
        Me.comChangeMedia.SingleClickSelection = True
        Me.comChangeMedia.Size = New System.Drawing.Size(185, 22)
        Me.comChangeMedia.TabIndex = 96
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(9, 88)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(173, 22)
        Me.Label11.TabIndex = 95
        Me.Label11.Text = "Change Given From Media:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDrawerLiftValue
        '
        Me.txtDrawerLiftValue.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDrawerLiftValue.ClearIsBackSpace = False
        Me.txtDrawerLiftValue.DecimalPlaces = 2
        Me.txtDrawerLiftValue.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDrawerLiftValue.Location = New System.Drawing.Point(185, 116)
        Me.txtDrawerLiftValue.LookFeel = CustomControl.InputBox.enumLookAndFeel.DefaultColor
        Me.txtDrawerLiftValue.Name = "txtDrawerLiftValue"
        Me.txtDrawerLiftValue.PopupType = CustomControl.InputBox.MaskOptions.AlphaNull
        Me.txtDrawerLiftValue.Size = New System.Drawing.Size(97, 22)
        Me.txtDrawerLiftValue.TabIndex = 98
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(9, 116)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(173, 22)
        Me.Label12.TabIndex = 97
        Me.Label12.Text = "Drawer Lift Warning:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Controls.Add(Me.TabPage6)
        Me.TabControl1.Location = New System.Drawing.Point(12, 85)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(626, 419)
        Me.TabControl1.TabIndex = 99
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.comMandatoryAdjustment)
        Me.TabPage3.Controls.Add(Me.Label23)
        Me.TabPage3.Controls.Add(Me.comOverTenderingType)
        Me.TabPage3.Controls.Add(Me.Label22)
        Me.TabPage3.Controls.Add(Me.comConfirmTrackType)
        Me.TabPage3.Controls.Add(Me.Label21)
        Me.TabPage3.Controls.Add(Me.comMediaPromptGroup)
        Me.TabPage3.Controls.Add(Me.Label20)
        Me.TabPage3.Controls.Add(Me.comSaleType)
        Me.TabPage3.Controls.Add(Me.Label19)
        Me.TabPage3.Controls.Add(Me.txtMediaQtyFactor)
        Me.TabPage3.Controls.Add(Me.Label17)
        Me.TabPage3.Controls.Add(Me.comLiveStoreMediaMapping)
        Me.TabPage3.Controls.Add(Me.Label16)
        Me.TabPage3.Controls.Add(Me.comMediaRounding)
        Me.TabPage3.Controls.Add(Me.Label15)
        Me.TabPage3.Controls.Add(Me.comRoomChargeCode)
        Me.TabPage3.Controls.Add(Me.Label18)
        Me.TabPage3.Controls.Add(Me.txtMaxTenderValue)
        Me.TabPage3.Controls.Add(Me.Label14)
        Me.TabPage3.Controls.Add(Me.txtMinTenderValue)
        Me.TabPage3.Controls.Add(Me.Label13)
        Me.TabPage3.Controls.Add(Me.txtReceiptCopies)
        Me.TabPage3.Controls.Add(Me.comMediaType)
        Me.TabPage3.Controls.Add(Me.Label2)
        Me.TabPage3.Controls.Add(Me.comOpensDrawer)
        Me.TabPage3.Controls.Add(Me.Label5)
        Me.TabPage3.Controls.Add(Me.ComCIDTotal)
        Me.TabPage3.Controls.Add(Me.Label4)
        Me.TabPage3.Controls.Add(Me.txtCurrencySymbol)
        Me.TabPage3.Controls.Add(Me.Label3)
        Me.TabPage3.Controls.Add(Me.comChangeMedia)
        Me.TabPage3.Controls.Add(Me.Label11)
        Me.TabPage3.Controls.Add(Me.Label1)
        Me.TabPage3.Controls.Add(Me.Label12)
        Me.TabPage3.Controls.Add(Me.txtDrawerLiftValue)
        Me.TabPage3.Location = New System.Drawing.Point(4, 24)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(618, 391)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Details"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'comMandatoryAdjustment
        '
        Me.comMandatoryAdjustment.BackgroundColour = System.Drawing.Color.White
        Me.comMandatoryAdjustment.BeepDisabled = False
        Me.comMandatoryAdjustment.ButtonColour = System.Drawing.Color.Empty
        Me.comMandatoryAdjustment.ButtonTextColour = System.Drawing.Color.Empty
        Me.comMandatoryAdjustment.ButtonTheme = CustomControl.fsButton.Themes.DefaultColor
        Me.comMandatoryAdjustment.Location = New System.Drawing.Point(185, 361)
        Me.comMandatoryAdjustment.MaxDropItems = 10
        Me.comMandatoryAdjustment.Name = "comMandatoryAdjustment"
        Me.comMandatoryAdjustment.SelectedIndex = 0
        Me.comMandatoryAdjustment.SelectedItem = Nothing
        Me.comMandatoryAdjustment.SingleClickSelection = True
        Me.comMandatoryAdjustment.Size = New System.Drawing.Size(211, 22)
        Me.comMandatoryAdjustment.TabIndex = 123
        '
        'Label23
        '
        Me.Label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(9, 361)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(173, 22)
        Me.Label23.TabIndex = 122
        Me.Label23.Text = "Mandatory Adjustment:"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comOverTenderingType
        '
        Me.comOverTenderingType.BackgroundColour = System.Drawing.Color.White
        Me.comOverTenderingType.BeepDisabled = False
        Me.comOverTenderingType.ButtonColour = System.Drawing.Color.Empty
        Me.comOverTenderingType.ButtonTextColour = System.Drawing.Color.Empty
        Me.comOverTenderingType.ButtonTheme = CustomControl.fsButton.Themes.DefaultColor
        Me.comOverTenderingType.Location = New System.Drawing.Point(185, 333)
        Me.comOverTenderingType.MaxDropItems = 10
        Me.comOverTenderingType.Name = "comOverTenderingType"
        Me.comOverTenderingType.SelectedIndex = 0
        Me.comOverTenderingType.SelectedItem = Nothing
        Me.comOverTenderingType.SingleClickSelection = True
        Me.comOverTenderingType.Size = New System.Drawing.Size(211, 22)
        Me.comOverTenderingType.TabIndex = 121
        '
        'Label22
        '
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(9, 333)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(173, 22)
        Me.Label22.TabIndex = 120
        Me.Label22.Text = "Overtendering Type:"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comConfirmTrackType
        '
        Me.comConfirmTrackType.BackgroundColour = System.Drawing.Color.White
        Me.comConfirmTrackType.BeepDisabled = False
        Me.comConfirmTrackType.ButtonColour = System.Drawing.Color.Empty
        Me.comConfirmTrackType.ButtonTextColour = System.Drawing.Color.Empty
        Me.comConfirmTrackType.ButtonTheme = CustomControl.fsButton.Themes.DefaultColor
        Me.comConfirmTrackType.Location = New System.Drawing.Point(185, 308)
        Me.comConfirmTrackType.MaxDropItems = 10
        Me.comConfirmTrackType.Name = "comConfirmTrackType"
        Me.comConfirmTrackType.SelectedIndex = 0
        Me.comConfirmTrackType.SelectedItem = Nothing
        Me.comConfirmTrackType.SingleClickSelection = True
        Me.comConfirmTrackType.Size = New System.Drawing.Size(211, 22)
        Me.comConfirmTrackType.TabIndex = 119
        '
        'Label21
        '
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(9, 308)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(173, 22)
        Me.Label21.TabIndex = 118
        Me.Label21.Text = "Confirm On TrackType:"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comMediaPromptGroup
        '
        Me.comMediaPromptGroup.BackgroundColour = System.Drawing.Color.White
        Me.comMediaPromptGroup.BeepDisabled = False
        Me.comMediaPromptGroup.ButtonColour = System.Drawing.Color.Empty
        Me.comMediaPromptGroup.ButtonTextColour = System.Drawing.Color.Empty
        Me.comMediaPromptGroup.ButtonTheme = CustomControl.fsButton.Themes.DefaultColor
        Me.comMediaPromptGroup.Location = New System.Drawing.Point(185, 282)
        Me.comMediaPromptGroup.MaxDropItems = 10
        Me.comMediaPromptGroup.Name = "comMediaPromptGroup"
        Me.comMediaPromptGroup.SelectedIndex = 0
        Me.comMediaPromptGroup.SelectedItem = Nothing
        Me.comMediaPromptGroup.SingleClickSelection = True
        Me.comMediaPromptGroup.Size = New System.Drawing.Size(211, 22)
        Me.comMediaPromptGroup.TabIndex = 117
        '
        'Label20
        '
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(9, 282)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(173, 22)
        Me.Label20.TabIndex = 116
        Me.Label20.Text = "Prompt Group:"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comSaleType
        '
        Me.comSaleType.BackgroundColour = System.Drawing.Color.White
        Me.comSaleType.BeepDisabled = False
        Me.comSaleType.ButtonColour = System.Drawing.Color.Empty
        Me.comSaleType.ButtonTextColour = System.Drawing.Color.Empty
        Me.comSaleType.ButtonTheme = CustomControl.fsButton.Themes.DefaultColor
        Me.comSaleType.Location = New System.Drawing.Point(481, 255)
        Me.comSaleType.MaxDropItems = 10
        Me.comSaleType.Name = "comSaleType"
        Me.comSaleType.SelectedIndex = 0
        Me.comSaleType.SelectedItem = Nothing
        Me.comSaleType.SingleClickSelection = True
        Me.comSaleType.Size = New System.Drawing.Size(128, 22)
        Me.comSaleType.TabIndex = 115
        '
        'Label19
        '
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(407, 255)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(71, 22)
        Me.Label19.TabIndex = 114
        Me.Label19.Text = "Sale Type:"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMediaQtyFactor
        '
        Me.txtMediaQtyFactor.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMediaQtyFactor.ClearIsBackSpace = False
        Me.txtMediaQtyFactor.DecimalPlaces = 2
        Me.txtMediaQtyFactor.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtMediaQtyFactor.Location = New System.Drawing.Point(185, 172)
        Me.txtMediaQtyFactor.LookFeel = CustomControl.InputBox.enumLookAndFeel.DefaultColor
        Me.txtMediaQtyFactor.MaxLength = 10
        Me.txtMediaQtyFactor.Name = "txtMediaQtyFactor"
        Me.txtMediaQtyFactor.PopupType = CustomControl.InputBox.MaskOptions.AlphaNull
        Me.txtMediaQtyFactor.Size = New System.Drawing.Size(97, 22)
        Me.txtMediaQtyFactor.TabIndex = 113
        '
        'Label17
        '
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(9, 172)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(173, 22)
        Me.Label17.TabIndex = 112
        Me.Label17.Text = "Prompt Qty Factor:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comLiveStoreMediaMapping
        '
        Me.comLiveStoreMediaMapping.BackgroundColour = System.Drawing.Color.White
        Me.comLiveStoreMediaMapping.BeepDisabled = False
        Me.comLiveStoreMediaMapping.ButtonColour = System.Drawing.Color.Empty
        Me.comLiveStoreMediaMapping.ButtonTextColour = System.Drawing.Color.Empty
        Me.comLiveStoreMediaMapping.ButtonTheme = CustomControl.fsButton.Themes.DefaultColor
        Me.comLiveStoreMediaMapping.Location = New System.Drawing.Point(185, 255)
        Me.comLiveStoreMediaMapping.MaxDropItems = 10
        Me.comLiveStoreMediaMapping.Name = "comLiveStoreMediaMapping"
        Me.comLiveStoreMediaMapping.SelectedIndex = 0
        Me.comLiveStoreMediaMapping.SelectedItem = Nothing
        Me.comLiveStoreMediaMapping.SingleClickSelection = True
        Me.comLiveStoreMediaMapping.Size = New System.Drawing.Size(211, 22)
        Me.comLiveStoreMediaMapping.TabIndex = 111
        '
        'Label16
        '
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(9, 255)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(173, 22)
        Me.Label16.TabIndex = 110
        Me.Label16.Text = "LiveStore Media Type:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comMediaRounding
        '
        Me.comMediaRounding.BackgroundColour = System.Drawing.Color.White
        Me.comMediaRounding.BeepDisabled = False
        Me.comMediaRounding.ButtonColour = System.Drawing.Color.Empty
        Me.comMediaRounding.ButtonTextColour = System.Drawing.Color.Empty
        Me.comMediaRounding.ButtonTheme = CustomControl.fsButton.Themes.DefaultColor
        Me.comMediaRounding.Location = New System.Drawing.Point(185, 227)
        Me.comMediaRounding.MaxDropItems = 10
        Me.comMediaRounding.Name = "comMediaRounding"
        Me.comMediaRounding.SelectedIndex = 0
        Me.comMediaRounding.SelectedItem = Nothing
        Me.comMediaRounding.SingleClickSelection = True
        Me.comMediaRounding.Size = New System.Drawing.Size(211, 22)
        Me.comMediaRounding.TabIndex = 109
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(9, 227)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(173, 22)
        Me.Label15.TabIndex = 108
        Me.Label15.Text = "Media Rounding:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comRoomChargeCode
        '
        Me.comRoomChargeCode.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comRoomChargeCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comRoomChargeCode.FormattingEnabled = True
        Me.comRoomChargeCode.Location = New System.Drawing.Point(185, 200)
        Me.comRoomChargeCode.Name = "comRoomChargeCode"
        Me.comRoomChargeCode.Size = New System.Drawing.Size(206, 22)
        Me.comRoomChargeCode.TabIndex = 107
        '
        'Label18
        '
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(9, 199)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(173, 23)
        Me.Label18.TabIndex = 106
        Me.Label18.Text = "Room Charge Code:"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMaxTenderValue
        '
        Me.txtMaxTenderValue.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMaxTenderValue.ClearIsBackSpace = False
        Me.txtMaxTenderValue.DecimalPlaces = 2
        Me.txtMaxTenderValue.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtMaxTenderValue.Location = New System.Drawing.Point(512, 144)
        Me.txtMaxTenderValue.LookFeel = CustomControl.InputBox.enumLookAndFeel.DefaultColor
        Me.txtMaxTenderValue.MaxLength = 10
        Me.txtMaxTenderValue.Name = "txtMaxTenderValue"
        Me.txtMaxTenderValue.PopupType = CustomControl.InputBox.MaskOptions.AlphaNull
        Me.txtMaxTenderValue.Size = New System.Drawing.Size(97, 22)
        Me.txtMaxTenderValue.TabIndex = 105
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(357, 144)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(150, 22)
        Me.Label14.TabIndex = 104
        Me.Label14.Text = "Maximum Tender Value:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMinTenderValue
        '
        Me.txtMinTenderValue.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMinTenderValue.ClearIsBackSpace = False
        Me.txtMinTenderValue.DecimalPlaces = 2
        Me.txtMinTenderValue.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtMinTenderValue.Location = New System.Drawing.Point(185, 144)
        Me.txtMinTenderValue.LookFeel = CustomControl.InputBox.enumLookAndFeel.DefaultColor
        Me.txtMinTenderValue.MaxLength = 10
        Me.txtMinTenderValue.Name = "txtMinTenderValue"
        Me.txtMinTenderValue.PopupType = CustomControl.InputBox.MaskOptions.AlphaNull
        Me.txtMinTenderValue.Size = New System.Drawing.Size(97, 22)
        Me.txtMinTenderValue.TabIndex = 103
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(9, 144)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(173, 22)
        Me.Label13.TabIndex = 102
        Me.Label13.Text = "Minimum Tender Value:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtReceiptCopies
        '
        Me.txtReceiptCopies.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtReceiptCopies.ClearIsBackSpace = False
        Me.txtReceiptCopies.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtReceiptCopies.Location = New System.Drawing.Point(513, 116)
        Me.txtReceiptCopies.LookFeel = CustomControl.InputBox.enumLookAndFeel.DefaultColor
        Me.txtReceiptCopies.MaxLength = 3
        Me.txtReceiptCopies.Name = "txtReceiptCopies"
        Me.txtReceiptCopies.PopupType = CustomControl.InputBox.MaskOptions.AlphaNull
        Me.txtReceiptCopies.Size = New System.Drawing.Size(96, 22)
        Me.txtReceiptCopies.TabIndex = 101
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(357, 116)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(150, 22)
        Me.Label1.TabIndex = 100
        Me.Label1.Text = "Receipt Copies:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.chkCompulsoryReceipt)
        Me.TabPage1.Controls.Add(Me.chkPrePayMedia)
        Me.TabPage1.Controls.Add(Me.chkEnforceCashDec)
        Me.TabPage1.Controls.Add(Me.chkAllowZeroBalanceSale)
        Me.TabPage1.Controls.Add(Me.comNoChangeGiven)
        Me.TabPage1.Controls.Add(Me.comDontShowInCashDec)
        Me.TabPage1.Controls.Add(Me.chkPrintExtraWithSig)
        Me.TabPage1.Controls.Add(Me.chkEnforceTendering)
        Me.TabPage1.Controls.Add(Me.chkInhibitPartialTender)
        Me.TabPage1.Controls.Add(Me.chkInhibitOverTender)
        Me.TabPage1.Location = New System.Drawing.Point(4, 24)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(618, 391)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Flags 1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'chkCompulsoryReceipt
        '
        Me.chkCompulsoryReceipt.AutoSize = True
        Me.chkCompulsoryReceipt.Location = New System.Drawing.Point(8, 106)
        Me.chkCompulsoryReceipt.Name = "chkCompulsoryReceipt"
        Me.chkCompulsoryReceipt.Size = New System.Drawing.Size(136, 19)
        Me.chkCompulsoryReceipt.TabIndex = 104
        Me.chkCompulsoryReceipt.Text = "Compulsory Receipt"
        Me.chkCompulsoryReceipt.UseVisualStyleBackColor = True
        '
        'chkPrePayMedia
        '
        Me.chkPrePayMedia.AutoSize = True
        Me.chkPrePayMedia.Location = New System.Drawing.Point(8, 86)
        Me.chkPrePayMedia.Name = "chkPrePayMedia"
        Me.chkPrePayMedia.Size = New System.Drawing.Size(106, 19)
        Me.chkPrePayMedia.TabIndex = 102
        Me.chkPrePayMedia.Text = "Pre Pay Media"
        Me.chkPrePayMedia.UseVisualStyleBackColor = True
        '
        'chkEnforceCashDec
        '
        Me.chkEnforceCashDec.AutoSize = True
        Me.chkEnforceCashDec.Location = New System.Drawing.Point(302, 66)
        Me.chkEnforceCashDec.Name = "chkEnforceCashDec"
        Me.chkEnforceCashDec.Size = New System.Drawing.Size(124, 19)
        Me.chkEnforceCashDec.TabIndex = 101
        Me.chkEnforceCashDec.Text = "Enforce Cash Dec"
        Me.chkEnforceCashDec.UseVisualStyleBackColor = True
        '
        'chkAllowZeroBalanceSale
        '
        Me.chkAllowZeroBalanceSale.AutoSize = True
        Me.chkAllowZeroBalanceSale.Location = New System.Drawing.Point(302, 6)
        Me.chkAllowZeroBalanceSale.Name = "chkAllowZeroBalanceSale"
        Me.chkAllowZeroBalanceSale.Size = New System.Drawing.Size(198, 19)
        Me.chkAllowZeroBalanceSale.TabIndex = 100
        Me.chkAllowZeroBalanceSale.Text = "Allow Zero Balance Transaction"
        Me.chkAllowZeroBalanceSale.UseVisualStyleBackColor = True
        '
        'comNoChangeGiven
        '
        Me.comNoChangeGiven.AutoSize = True
        Me.comNoChangeGiven.Location = New System.Drawing.Point(302, 46)
        Me.comNoChangeGiven.Name = "comNoChangeGiven"
        Me.comNoChangeGiven.Size = New System.Drawing.Size(122, 19)
        Me.comNoChangeGiven.TabIndex = 99
        Me.comNoChangeGiven.Text = "No Change Given"
        Me.comNoChangeGiven.UseVisualStyleBackColor = True
        '
        'comDontShowInCashDec
        '
        Me.comDontShowInCashDec.AutoSize = True
        Me.comDontShowInCashDec.Location = New System.Drawing.Point(302, 26)
        Me.comDontShowInCashDec.Name = "comDontShowInCashDec"
        Me.comDontShowInCashDec.Size = New System.Drawing.Size(155, 19)
        Me.comDontShowInCashDec.TabIndex = 98
        Me.comDontShowInCashDec.Text = "Dont Show In Cash Dec"
        Me.comDontShowInCashDec.UseVisualStyleBackColor = True
        '
        'chkPrintExtraWithSig
        '
        Me.chkPrintExtraWithSig.AutoSize = True
        Me.chkPrintExtraWithSig.Location = New System.Drawing.Point(8, 66)
        Me.chkPrintExtraWithSig.Name = "chkPrintExtraWithSig"
        Me.chkPrintExtraWithSig.Size = New System.Drawing.Size(210, 19)
        Me.chkPrintExtraWithSig.TabIndex = 97
        Me.chkPrintExtraWithSig.Text = "Print Extra Receipt With Signature"
        Me.chkPrintExtraWithSig.UseVisualStyleBackColor = True
        '
        'chkEnforceTendering
        '
        Me.chkEnforceTendering.AutoSize = True
        Me.chkEnforceTendering.Location = New System.Drawing.Point(8, 6)
        Me.chkEnforceTendering.Name = "chkEnforceTendering"
        Me.chkEnforceTendering.Size = New System.Drawing.Size(172, 19)
        Me.chkEnforceTendering.TabIndex = 94
        Me.chkEnforceTendering.Text = "Enforce Amount Tendering"
        Me.chkEnforceTendering.UseVisualStyleBackColor = True
        '
        'chkInhibitPartialTender
        '
        Me.chkInhibitPartialTender.AutoSize = True
        Me.chkInhibitPartialTender.Location = New System.Drawing.Point(8, 26)
        Me.chkInhibitPartialTender.Name = "chkInhibitPartialTender"
        Me.chkInhibitPartialTender.Size = New System.Drawing.Size(156, 19)
        Me.chkInhibitPartialTender.TabIndex = 95
        Me.chkInhibitPartialTender.Text = "Inhibit Partial Tendering"
        Me.chkInhibitPartialTender.UseVisualStyleBackColor = True
        '
        'chkInhibitOverTender
        '
        Me.chkInhibitOverTender.AutoSize = True
        Me.chkInhibitOverTender.Location = New System.Drawing.Point(8, 46)
        Me.chkInhibitOverTender.Name = "chkInhibitOverTender"
        Me.chkInhibitOverTender.Size = New System.Drawing.Size(146, 19)
        Me.chkInhibitOverTender.TabIndex = 96
        Me.chkInhibitOverTender.Text = "Inhibit Over Tendering"
        Me.chkInhibitOverTender.UseVisualStyleBackColor = True
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.Flags2)
        Me.TabPage4.Location = New System.Drawing.Point(4, 24)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(618, 391)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Flags 2"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'Flags2
        '
        Me.Flags2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Flags2.Flag = CType(0, Long)
        Me.Flags2.Location = New System.Drawing.Point(8, 15)
        Me.Flags2.Name = "Flags2"
        Me.Flags2.SingleColMode = False
        Me.Flags2.Size = New System.Drawing.Size(575, 328)
        Me.Flags2.TabIndex = 94
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.chkPrintOnBills)
        Me.TabPage2.Controls.Add(Me.txtLastTradeDate)
        Me.TabPage2.Controls.Add(Me.Label10)
        Me.TabPage2.Controls.Add(Me.btnGetRate)
        Me.TabPage2.Controls.Add(Me.txtExchRate)
        Me.TabPage2.Controls.Add(Me.Label9)
        Me.TabPage2.Controls.Add(Me.chkOtherCurrency)
        Me.TabPage2.Controls.Add(Me.comOtherCurrency)
        Me.TabPage2.Controls.Add(Me.Label8)
        Me.TabPage2.Location = New System.Drawing.Point(4, 24)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(618, 391)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Other Currency"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'chkPrintOnBills
        '
        Me.chkPrintOnBills.AutoSize = True
        Me.chkPrintOnBills.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkPrintOnBills.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkPrintOnBills.Location = New System.Drawing.Point(19, 32)
        Me.chkPrintOnBills.Name = "chkPrintOnBills"
        Me.chkPrintOnBills.Size = New System.Drawing.Size(138, 19)
        Me.chkPrintOnBills.TabIndex = 108
        Me.chkPrintOnBills.Text = "Print On Bill Subtotal"
        Me.chkPrintOnBills.UseVisualStyleBackColor = True
        '
        'txtLastTradeDate
        '
        Me.txtLastTradeDate.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtLastTradeDate.ClearIsBackSpace = False
        Me.txtLastTradeDate.DecimalPlaces = 2
        Me.txtLastTradeDate.Enabled = False
        Me.txtLastTradeDate.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtLastTradeDate.Location = New System.Drawing.Point(135, 112)
        Me.txtLastTradeDate.LookFeel = CustomControl.InputBox.enumLookAndFeel.DefaultColor
        Me.txtLastTradeDate.Name = "txtLastTradeDate"
        Me.txtLastTradeDate.Size = New System.Drawing.Size(227, 22)
        Me.txtLastTradeDate.TabIndex = 107
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(30, 112)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(99, 22)
        Me.Label10.TabIndex = 106
        Me.Label10.Text = "Last Trade Date:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnGetRate
        '
        Me.btnGetRate.BackColor = System.Drawing.Color.Transparent
        Me.btnGetRate.ButtonTheme = CustomControl.fsButton.Themes.Info
        Me.btnGetRate.Location = New System.Drawing.Point(289, 85)
        Me.btnGetRate.Name = "btnGetRate"
        Me.btnGetRate.Size = New System.Drawing.Size(73, 20)
        Me.btnGetRate.TabIndex = 105
        Me.btnGetRate.Text = "Get Rate"
        Me.btnGetRate.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'txtExchRate
        '
        Me.txtExchRate.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtExchRate.ClearIsBackSpace = False
        Me.txtExchRate.DecimalPlaces = 2
        Me.txtExchRate.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtExchRate.Location = New System.Drawing.Point(135, 85)
        Me.txtExchRate.LookFeel = CustomControl.InputBox.enumLookAndFeel.DefaultColor
        Me.txtExchRate.MaxLength = 10
        Me.txtExchRate.Name = "txtExchRate"
        Me.txtExchRate.PopupType = CustomControl.InputBox.MaskOptions.AlphaNull
        Me.txtExchRate.Size = New System.Drawing.Size(138, 22)
        Me.txtExchRate.TabIndex = 104
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(44, 85)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(85, 22)
        Me.Label9.TabIndex = 103
        Me.Label9.Text = "Exch Rate:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkOtherCurrency
        '
        Me.chkOtherCurrency.AutoSize = True
        Me.chkOtherCurrency.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkOtherCurrency.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkOtherCurrency.Location = New System.Drawing.Point(46, 7)
        Me.chkOtherCurrency.Name = "chkOtherCurrency"
        Me.chkOtherCurrency.Size = New System.Drawing.Size(107, 19)
        Me.chkOtherCurrency.TabIndex = 102
        Me.chkOtherCurrency.Text = "Other Currency"
        Me.chkOtherCurrency.UseVisualStyleBackColor = True
        '
        'comOtherCurrency
        '
        Me.comOtherCurrency.BackgroundColour = System.Drawing.Color.White
        Me.comOtherCurrency.BeepDisabled = False
        Me.comOtherCurrency.ButtonColour = System.Drawing.Color.Empty
        Me.comOtherCurrency.ButtonTextColour = System.Drawing.Color.Empty
        Me.comOtherCurrency.ButtonTheme = CustomControl.fsButton.Themes.DefaultColor
        Me.comOtherCurrency.Location = New System.Drawing.Point(135, 58)
        Me.comOtherCurrency.MaxDropItems = 10
        Me.comOtherCurrency.Name = "comOtherCurrency"
        Me.comOtherCurrency.SelectedIndex = 0
        Me.comOtherCurrency.SelectedItem = Nothing
        Me.comOtherCurrency.SingleClickSelection = True
        Me.comOtherCurrency.Size = New System.Drawing.Size(227, 22)
        Me.comOtherCurrency.TabIndex = 101
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(44, 58)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(85, 22)
        Me.Label8.TabIndex = 100
        Me.Label8.Text = "Currency"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.btnDeleteRestriction)
        Me.TabPage5.Controls.Add(Me.btnAddNewRestriction)
        Me.TabPage5.Controls.Add(Me.lstRestrictions)
        Me.TabPage5.Location = New System.Drawing.Point(4, 24)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(618, 391)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Time Restrictions"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'btnDeleteRestriction
        '
        Me.btnDeleteRestriction.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteRestriction.BackColor = System.Drawing.Color.Transparent
        Me.btnDeleteRestriction.ButtonTheme = CustomControl.fsButton.Themes.Info
        Me.btnDeleteRestriction.Location = New System.Drawing.Point(520, 321)
        Me.btnDeleteRestriction.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnDeleteRestriction.Name = "btnDeleteRestriction"
        Me.btnDeleteRestriction.Size = New System.Drawing.Size(88, 31)
        Me.btnDeleteRestriction.TabIndex = 92
        Me.btnDeleteRestriction.Text = "Delete"
        Me.btnDeleteRestriction.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnAddNewRestriction
        '
        Me.btnAddNewRestriction.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNewRestriction.BackColor = System.Drawing.Color.Transparent
        Me.btnAddNewRestriction.ButtonTheme = CustomControl.fsButton.Themes.Info
        Me.btnAddNewRestriction.Location = New System.Drawing.Point(428, 321)
        Me.btnAddNewRestriction.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnAddNewRestriction.Name = "btnAddNewRestriction"
        Me.btnAddNewRestriction.Size = New System.Drawing.Size(86, 31)
        Me.btnAddNewRestriction.TabIndex = 91
        Me.btnAddNewRestriction.Text = "Add New"
        Me.btnAddNewRestriction.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'lstRestrictions
        '
        Me.lstRestrictions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstRestrictions.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstRestrictions.FullRowSelect = True
        Me.lstRestrictions.HideSelection = False
        Me.lstRestrictions.Location = New System.Drawing.Point(4, 6)
        Me.lstRestrictions.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lstRestrictions.MultiSelect = False
        Me.lstRestrictions.Name = "lstRestrictions"
        Me.lstRestrictions.Size = New System.Drawing.Size(611, 302)
        Me.lstRestrictions.TabIndex = 90
        Me.lstRestrictions.UseCompatibleStateImageBehavior = False
        Me.lstRestrictions.View = System.Windows.Forms.View.Details
        '
        'TabPage6
        '
        Me.TabPage6.Controls.Add(Me.lstSeatingAreas)
        Me.TabPage6.Location = New System.Drawing.Point(4, 24)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Size = New System.Drawing.Size(618, 391)
        Me.TabPage6.TabIndex = 5
        Me.TabPage6.Text = "Seating Areas"
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'lstSeatingAreas
        '
        Me.lstSeatingAreas.AllowHilightItem = True
        Me.lstSeatingAreas.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstSeatingAreas.BackColor = System.Drawing.Color.Transparent
        Me.lstSeatingAreas.BackGroundColour = System.Drawing.Color.Black
        Me.lstSeatingAreas.BeepDisabled = False
        Me.lstSeatingAreas.ButtonTheme = CustomControl.fsButton.Themes.Info
        Me.lstSeatingAreas.CancelButtonText = "ESC"
        Me.lstSeatingAreas.ClearBufferDelay = 3
        Me.lstSeatingAreas.DefaultFontName = "Microsoft Sans Serif"
        Me.lstSeatingAreas.DefaultFontSize = 12.0!
        Me.lstSeatingAreas.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstSeatingAreas.ForeColor = System.Drawing.Color.White
        Me.lstSeatingAreas.HeaderHeight = 30
        Me.lstSeatingAreas.HilightBackColour = System.Drawing.Color.White
        Me.lstSeatingAreas.HilightForeColour = System.Drawing.Color.Black
        Me.lstSeatingAreas.ItemPadding = 0
        Me.lstSeatingAreas.Location = New System.Drawing.Point(8, 8)
        Me.lstSeatingAreas.MultiSelectMode = False
        Me.lstSeatingAreas.MultiToggleMode = False
        Me.lstSeatingAreas.Name = "lstSeatingAreas"
        Me.lstSeatingAreas.NoRecordsText = ""
        Me.lstSeatingAreas.OKButtonText = "OK"
        Me.lstSeatingAreas.ResizeColNo = 0
        Me.lstSeatingAreas.SearchCol = 2
        Me.lstSeatingAreas.SelectedIndex = 0
        Me.lstSeatingAreas.ShowOkCancelKeys = False
        Me.lstSeatingAreas.ShowScrollKeys = True
        Me.lstSeatingAreas.Size = New System.Drawing.Size(607, 345)
        Me.lstSeatingAreas.TabIndex = 94
        Me.lstSeatingAreas.Text = "RoundedListview1"
        Me.lstSeatingAreas.TopIndex = CType(0, Long)
        Me.lstSeatingAreas.UseFilteredSearch = False
        Me.lstSeatingAreas.WantGraphicToggle = False
        '
        'frmMedias
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(651, 554)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmMedias"
        Me.OKButtonVisible = True
        Me.Title = "Medias"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label7, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage6.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents ComCIDTotal As CustomControl.ComboBoxEx2
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents comOpensDrawer As CustomControl.ComboBoxEx2
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents comMediaType As CustomControl.ComboBoxEx2
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtCurrencySymbol As CustomControl.InputBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents comChangeMedia As CustomControl.ComboBoxEx2
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtDrawerLiftValue As CustomControl.InputBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents chkPrePayMedia As System.Windows.Forms.CheckBox
    Friend WithEvents chkEnforceCashDec As System.Windows.Forms.CheckBox
    Friend WithEvents chkAllowZeroBalanceSale As System.Windows.Forms.CheckBox
    Friend WithEvents comNoChangeGiven As System.Windows.Forms.CheckBox
    Friend WithEvents comDontShowInCashDec As System.Windows.Forms.CheckBox
    Friend WithEvents chkPrintExtraWithSig As System.Windows.Forms.CheckBox
    Friend WithEvents chkEnforceTendering As System.Windows.Forms.CheckBox
    Friend WithEvents chkInhibitPartialTender As System.Windows.Forms.CheckBox
    Friend WithEvents chkInhibitOverTender As System.Windows.Forms.CheckBox
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents chkPrintOnBills As System.Windows.Forms.CheckBox
    Friend WithEvents txtLastTradeDate As CustomControl.InputBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents btnGetRate As CustomControl.fsButton
    Friend WithEvents txtExchRate As CustomControl.InputBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents chkOtherCurrency As System.Windows.Forms.CheckBox
    Friend WithEvents comOtherCurrency As CustomControl.ComboBoxEx2
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents chkCompulsoryReceipt As System.Windows.Forms.CheckBox
    Friend WithEvents txtReceiptCopies As CustomControl.InputBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents txtMinTenderValue As CustomControl.InputBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents Flags2 As CustomControl.FlagsControl
    Friend WithEvents txtMaxTenderValue As CustomControl.InputBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents btnDeleteRestriction As CustomControl.fsButton
    Friend WithEvents btnAddNewRestriction As CustomControl.fsButton
    Friend WithEvents lstRestrictions As System.Windows.Forms.ListView
    Friend WithEvents comRoomChargeCode As CustomControl.ComboBoxEx
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents comMediaRounding As CustomControl.ComboBoxEx2
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents comLiveStoreMediaMapping As CustomControl.ComboBoxEx2
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtMediaQtyFactor As CustomControl.InputBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents comSaleType As CustomControl.ComboBoxEx2
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents comMediaPromptGroup As CustomControl.ComboBoxEx2
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    Friend WithEvents lstSeatingAreas As CustomControl.RoundedListview
    Friend WithEvents comConfirmTrackType As CustomControl.ComboBoxEx2
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents comOverTenderingType As CustomControl.ComboBoxEx2
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents comMandatoryAdjustment As CustomControl.ComboBoxEx2
    Friend WithEvents Label23 As System.Windows.Forms.Label
End Class
