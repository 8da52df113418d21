<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLoyaltySchemes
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
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtOffset = New System.Windows.Forms.TextBox()
        Me.txtDescription = New CustomControl.InputBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtForEvery = New CustomControl.InputBox()
        Me.txtAward = New CustomControl.InputBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtMinSpend = New CustomControl.InputBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtMaxPoints = New CustomControl.InputBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtRedeemValue = New CustomControl.InputBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.comPriceLevel = New CustomControl.ComboBoxEx()
        Me.comAdjustment = New CustomControl.ComboBoxEx()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.txtMaxRedeemPerTrans = New CustomControl.InputBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.txtMaxPointsPerTrans = New CustomControl.InputBox()
        Me.ComRedeemBasket = New CustomControl.ComboBoxEx()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.comSchemeType = New CustomControl.ComboBoxEx()
        Me.lblSchemeType = New System.Windows.Forms.Label()
        Me.chkAddPointsOnRedeemedValues = New System.Windows.Forms.CheckBox()
        Me.chkEmailMustBeValidated = New System.Windows.Forms.CheckBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.btnDeleteRestriction = New CustomControl.fsButton()
        Me.btnAddNewRestriction = New CustomControl.fsButton()
        Me.lstCardRanges = New System.Windows.Forms.ListView()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Flags1 = New CustomControl.FlagsControl()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.txtMessage5 = New CustomControl.InputBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtMessage4 = New CustomControl.InputBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtMessage3 = New CustomControl.InputBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtMessage2 = New CustomControl.InputBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtMessage1 = New CustomControl.InputBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.txtNotUsedMessage5 = New CustomControl.InputBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtNotUsedMessage4 = New CustomControl.InputBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.txtNotUsedMessage3 = New CustomControl.InputBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.txtNotUsedMessage2 = New CustomControl.InputBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.txtNotUsedMessage1 = New CustomControl.InputBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.btnRemoveStampCard = New CustomControl.fsButton()
        Me.btnAddStampCard = New CustomControl.fsButton()
        Me.lstStampCards = New System.Windows.Forms.ListView()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(64, 38)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(85, 19)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Scheme No:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(154, 38)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(83, 21)
        Me.txtOffset.TabIndex = 76
        '
        'txtDescription
        '
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.Location = New System.Drawing.Point(154, 63)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.Windows7
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtDescription.Size = New System.Drawing.Size(329, 20)
        Me.txtDescription.TabIndex = 78
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(12, 63)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(136, 20)
        Me.Label2.TabIndex = 77
        Me.Label2.Text = "Description:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 47)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(124, 20)
        Me.Label3.TabIndex = 79
        Me.Label3.Text = "For Every £:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtForEvery
        '
        Me.txtForEvery.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtForEvery.DecimalPlaces = 2
        Me.txtForEvery.Location = New System.Drawing.Point(139, 44)
        Me.txtForEvery.LookFeel = CustomControl.InputBox.enumLookAndFeel.Windows7
        Me.txtForEvery.MaxLength = 10
        Me.txtForEvery.Name = "txtForEvery"
        Me.txtForEvery.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtForEvery.Size = New System.Drawing.Size(107, 23)
        Me.txtForEvery.TabIndex = 80
        '
        'txtAward
        '
        Me.txtAward.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtAward.Location = New System.Drawing.Point(309, 44)
        Me.txtAward.LookFeel = CustomControl.InputBox.enumLookAndFeel.Windows7
        Me.txtAward.MaxLength = 10
        Me.txtAward.Name = "txtAward"
        Me.txtAward.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtAward.Size = New System.Drawing.Size(107, 23)
        Me.txtAward.TabIndex = 82
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(250, 47)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(58, 20)
        Me.Label4.TabIndex = 81
        Me.Label4.Text = "Award:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(422, 45)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(58, 20)
        Me.Label5.TabIndex = 83
        Me.Label5.Text = "Points"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtMinSpend
        '
        Me.txtMinSpend.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMinSpend.DecimalPlaces = 2
        Me.txtMinSpend.Location = New System.Drawing.Point(139, 72)
        Me.txtMinSpend.LookFeel = CustomControl.InputBox.enumLookAndFeel.Windows7
        Me.txtMinSpend.MaxLength = 10
        Me.txtMinSpend.Name = "txtMinSpend"
        Me.txtMinSpend.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtMinSpend.Size = New System.Drawing.Size(107, 23)
        Me.txtMinSpend.TabIndex = 85
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(8, 72)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(124, 20)
        Me.Label7.TabIndex = 84
        Me.Label7.Text = "Min Spend:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMaxPoints
        '
        Me.txtMaxPoints.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMaxPoints.Location = New System.Drawing.Point(139, 130)
        Me.txtMaxPoints.LookFeel = CustomControl.InputBox.enumLookAndFeel.Windows7
        Me.txtMaxPoints.MaxLength = 10
        Me.txtMaxPoints.Name = "txtMaxPoints"
        Me.txtMaxPoints.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtMaxPoints.Size = New System.Drawing.Size(107, 23)
        Me.txtMaxPoints.TabIndex = 89
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(8, 130)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(124, 20)
        Me.Label8.TabIndex = 88
        Me.Label8.Text = "Max Points:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtRedeemValue
        '
        Me.txtRedeemValue.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtRedeemValue.DecimalPlaces = 2
        Me.txtRedeemValue.Location = New System.Drawing.Point(139, 101)
        Me.txtRedeemValue.LookFeel = CustomControl.InputBox.enumLookAndFeel.Windows7
        Me.txtRedeemValue.MaxLength = 10
        Me.txtRedeemValue.Name = "txtRedeemValue"
        Me.txtRedeemValue.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtRedeemValue.Size = New System.Drawing.Size(107, 23)
        Me.txtRedeemValue.TabIndex = 87
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(8, 101)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(124, 20)
        Me.Label9.TabIndex = 86
        Me.Label9.Text = "Redeem 1 Point = £"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(8, 159)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(124, 20)
        Me.Label15.TabIndex = 101
        Me.Label15.Text = "Price Level:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comPriceLevel
        '
        Me.comPriceLevel.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comPriceLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comPriceLevel.FormattingEnabled = True
        Me.comPriceLevel.Location = New System.Drawing.Point(139, 159)
        Me.comPriceLevel.Name = "comPriceLevel"
        Me.comPriceLevel.Size = New System.Drawing.Size(219, 22)
        Me.comPriceLevel.TabIndex = 102
        '
        'comAdjustment
        '
        Me.comAdjustment.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comAdjustment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comAdjustment.FormattingEnabled = True
        Me.comAdjustment.Location = New System.Drawing.Point(139, 187)
        Me.comAdjustment.Name = "comAdjustment"
        Me.comAdjustment.Size = New System.Drawing.Size(219, 22)
        Me.comAdjustment.TabIndex = 104
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(8, 187)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(124, 20)
        Me.Label16.TabIndex = 103
        Me.Label16.Text = "Adjustment:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Controls.Add(Me.TabPage6)
        Me.TabControl1.Location = New System.Drawing.Point(12, 100)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(684, 420)
        Me.TabControl1.TabIndex = 105
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Label23)
        Me.TabPage1.Controls.Add(Me.txtMaxRedeemPerTrans)
        Me.TabPage1.Controls.Add(Me.Label22)
        Me.TabPage1.Controls.Add(Me.txtMaxPointsPerTrans)
        Me.TabPage1.Controls.Add(Me.ComRedeemBasket)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.comSchemeType)
        Me.TabPage1.Controls.Add(Me.lblSchemeType)
        Me.TabPage1.Controls.Add(Me.chkAddPointsOnRedeemedValues)
        Me.TabPage1.Controls.Add(Me.chkEmailMustBeValidated)
        Me.TabPage1.Controls.Add(Me.comAdjustment)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.Label16)
        Me.TabPage1.Controls.Add(Me.txtForEvery)
        Me.TabPage1.Controls.Add(Me.comPriceLevel)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.Label15)
        Me.TabPage1.Controls.Add(Me.txtAward)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.Label7)
        Me.TabPage1.Controls.Add(Me.txtMinSpend)
        Me.TabPage1.Controls.Add(Me.Label9)
        Me.TabPage1.Controls.Add(Me.txtRedeemValue)
        Me.TabPage1.Controls.Add(Me.Label8)
        Me.TabPage1.Controls.Add(Me.txtMaxPoints)
        Me.TabPage1.Location = New System.Drawing.Point(4, 24)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(676, 392)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Options"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(253, 130)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(202, 20)
        Me.Label23.TabIndex = 113
        Me.Label23.Text = "MaxRedeem Per Trans:"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMaxRedeemPerTrans
        '
        Me.txtMaxRedeemPerTrans.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMaxRedeemPerTrans.DecimalPlaces = 2
        Me.txtMaxRedeemPerTrans.Location = New System.Drawing.Point(462, 127)
        Me.txtMaxRedeemPerTrans.LookFeel = CustomControl.InputBox.enumLookAndFeel.Windows7
        Me.txtMaxRedeemPerTrans.MaxLength = 10
        Me.txtMaxRedeemPerTrans.Name = "txtMaxRedeemPerTrans"
        Me.txtMaxRedeemPerTrans.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtMaxRedeemPerTrans.Size = New System.Drawing.Size(107, 23)
        Me.txtMaxRedeemPerTrans.TabIndex = 114
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(256, 101)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(199, 20)
        Me.Label22.TabIndex = 111
        Me.Label22.Text = "MaxPoints Per Trans:"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMaxPointsPerTrans
        '
        Me.txtMaxPointsPerTrans.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMaxPointsPerTrans.DecimalPlaces = 2
        Me.txtMaxPointsPerTrans.Location = New System.Drawing.Point(462, 98)
        Me.txtMaxPointsPerTrans.LookFeel = CustomControl.InputBox.enumLookAndFeel.Windows7
        Me.txtMaxPointsPerTrans.MaxLength = 10
        Me.txtMaxPointsPerTrans.Name = "txtMaxPointsPerTrans"
        Me.txtMaxPointsPerTrans.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtMaxPointsPerTrans.Size = New System.Drawing.Size(107, 23)
        Me.txtMaxPointsPerTrans.TabIndex = 112
        '
        'ComRedeemBasket
        '
        Me.ComRedeemBasket.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ComRedeemBasket.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComRedeemBasket.FormattingEnabled = True
        Me.ComRedeemBasket.Location = New System.Drawing.Point(139, 215)
        Me.ComRedeemBasket.Name = "ComRedeemBasket"
        Me.ComRedeemBasket.Size = New System.Drawing.Size(219, 22)
        Me.ComRedeemBasket.TabIndex = 110
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 215)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(124, 20)
        Me.Label1.TabIndex = 109
        Me.Label1.Text = "Redeem Basket:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comSchemeType
        '
        Me.comSchemeType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comSchemeType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comSchemeType.FormattingEnabled = True
        Me.comSchemeType.Location = New System.Drawing.Point(139, 12)
        Me.comSchemeType.Name = "comSchemeType"
        Me.comSchemeType.Size = New System.Drawing.Size(501, 22)
        Me.comSchemeType.TabIndex = 108
        '
        'lblSchemeType
        '
        Me.lblSchemeType.Location = New System.Drawing.Point(8, 12)
        Me.lblSchemeType.Name = "lblSchemeType"
        Me.lblSchemeType.Size = New System.Drawing.Size(124, 20)
        Me.lblSchemeType.TabIndex = 107
        Me.lblSchemeType.Text = "Scheme Type:"
        Me.lblSchemeType.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkAddPointsOnRedeemedValues
        '
        Me.chkAddPointsOnRedeemedValues.AutoSize = True
        Me.chkAddPointsOnRedeemedValues.Location = New System.Drawing.Point(237, 267)
        Me.chkAddPointsOnRedeemedValues.Name = "chkAddPointsOnRedeemedValues"
        Me.chkAddPointsOnRedeemedValues.Size = New System.Drawing.Size(208, 19)
        Me.chkAddPointsOnRedeemedValues.TabIndex = 106
        Me.chkAddPointsOnRedeemedValues.Text = "Add Points On Redeemed Values"
        Me.chkAddPointsOnRedeemedValues.UseVisualStyleBackColor = True
        '
        'chkEmailMustBeValidated
        '
        Me.chkEmailMustBeValidated.AutoSize = True
        Me.chkEmailMustBeValidated.Location = New System.Drawing.Point(52, 267)
        Me.chkEmailMustBeValidated.Name = "chkEmailMustBeValidated"
        Me.chkEmailMustBeValidated.Size = New System.Drawing.Size(160, 19)
        Me.chkEmailMustBeValidated.TabIndex = 105
        Me.chkEmailMustBeValidated.Text = "Email Must Be Validated"
        Me.chkEmailMustBeValidated.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.btnDeleteRestriction)
        Me.TabPage2.Controls.Add(Me.btnAddNewRestriction)
        Me.TabPage2.Controls.Add(Me.lstCardRanges)
        Me.TabPage2.Location = New System.Drawing.Point(4, 24)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(676, 392)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Card Ranges"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'btnDeleteRestriction
        '
        Me.btnDeleteRestriction.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteRestriction.ButtonTheme = CustomControl.fsButton.Themes.Georgia
        Me.btnDeleteRestriction.Location = New System.Drawing.Point(585, 354)
        Me.btnDeleteRestriction.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnDeleteRestriction.Name = "btnDeleteRestriction"
        Me.btnDeleteRestriction.Size = New System.Drawing.Size(88, 33)
        Me.btnDeleteRestriction.TabIndex = 89
        Me.btnDeleteRestriction.Text = "Delete"
        Me.btnDeleteRestriction.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnAddNewRestriction
        '
        Me.btnAddNewRestriction.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNewRestriction.ButtonTheme = CustomControl.fsButton.Themes.Georgia
        Me.btnAddNewRestriction.Location = New System.Drawing.Point(493, 354)
        Me.btnAddNewRestriction.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnAddNewRestriction.Name = "btnAddNewRestriction"
        Me.btnAddNewRestriction.Size = New System.Drawing.Size(86, 33)
        Me.btnAddNewRestriction.TabIndex = 88
        Me.btnAddNewRestriction.Text = "Add New"
        Me.btnAddNewRestriction.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'lstCardRanges
        '
        Me.lstCardRanges.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstCardRanges.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstCardRanges.FullRowSelect = True
        Me.lstCardRanges.Location = New System.Drawing.Point(6, 5)
        Me.lstCardRanges.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lstCardRanges.MultiSelect = False
        Me.lstCardRanges.Name = "lstCardRanges"
        Me.lstCardRanges.Size = New System.Drawing.Size(664, 345)
        Me.lstCardRanges.TabIndex = 87
        Me.lstCardRanges.UseCompatibleStateImageBehavior = False
        Me.lstCardRanges.View = System.Windows.Forms.View.Details
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.Flags1)
        Me.TabPage3.Location = New System.Drawing.Point(4, 24)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(676, 392)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Flags"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'Flags1
        '
        Me.Flags1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Flags1.Flag = CType(0, Long)
        Me.Flags1.Location = New System.Drawing.Point(14, 12)
        Me.Flags1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Flags1.Name = "Flags1"
        Me.Flags1.SingleColMode = False
        Me.Flags1.Size = New System.Drawing.Size(647, 366)
        Me.Flags1.TabIndex = 1
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.txtMessage5)
        Me.TabPage4.Controls.Add(Me.Label14)
        Me.TabPage4.Controls.Add(Me.txtMessage4)
        Me.TabPage4.Controls.Add(Me.Label13)
        Me.TabPage4.Controls.Add(Me.txtMessage3)
        Me.TabPage4.Controls.Add(Me.Label12)
        Me.TabPage4.Controls.Add(Me.txtMessage2)
        Me.TabPage4.Controls.Add(Me.Label11)
        Me.TabPage4.Controls.Add(Me.txtMessage1)
        Me.TabPage4.Controls.Add(Me.Label10)
        Me.TabPage4.Location = New System.Drawing.Point(4, 24)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(676, 392)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Advert Text"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'txtMessage5
        '
        Me.txtMessage5.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMessage5.Location = New System.Drawing.Point(85, 133)
        Me.txtMessage5.LookFeel = CustomControl.InputBox.enumLookAndFeel.Windows7
        Me.txtMessage5.Name = "txtMessage5"
        Me.txtMessage5.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtMessage5.Size = New System.Drawing.Size(230, 23)
        Me.txtMessage5.TabIndex = 110
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(13, 132)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(69, 23)
        Me.Label14.TabIndex = 109
        Me.Label14.Text = "Message5:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMessage4
        '
        Me.txtMessage4.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMessage4.Location = New System.Drawing.Point(85, 104)
        Me.txtMessage4.LookFeel = CustomControl.InputBox.enumLookAndFeel.Windows7
        Me.txtMessage4.Name = "txtMessage4"
        Me.txtMessage4.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtMessage4.Size = New System.Drawing.Size(230, 23)
        Me.txtMessage4.TabIndex = 108
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(13, 103)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(69, 23)
        Me.Label13.TabIndex = 107
        Me.Label13.Text = "Message4:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMessage3
        '
        Me.txtMessage3.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMessage3.Location = New System.Drawing.Point(85, 77)
        Me.txtMessage3.LookFeel = CustomControl.InputBox.enumLookAndFeel.Windows7
        Me.txtMessage3.Name = "txtMessage3"
        Me.txtMessage3.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtMessage3.Size = New System.Drawing.Size(230, 23)
        Me.txtMessage3.TabIndex = 106
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(13, 76)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(69, 23)
        Me.Label12.TabIndex = 105
        Me.Label12.Text = "Message3:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMessage2
        '
        Me.txtMessage2.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMessage2.Location = New System.Drawing.Point(85, 50)
        Me.txtMessage2.LookFeel = CustomControl.InputBox.enumLookAndFeel.Windows7
        Me.txtMessage2.Name = "txtMessage2"
        Me.txtMessage2.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtMessage2.Size = New System.Drawing.Size(230, 23)
        Me.txtMessage2.TabIndex = 104
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(13, 49)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(69, 23)
        Me.Label11.TabIndex = 103
        Me.Label11.Text = "Message2:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMessage1
        '
        Me.txtMessage1.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMessage1.Location = New System.Drawing.Point(85, 23)
        Me.txtMessage1.LookFeel = CustomControl.InputBox.enumLookAndFeel.Windows7
        Me.txtMessage1.Name = "txtMessage1"
        Me.txtMessage1.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtMessage1.Size = New System.Drawing.Size(230, 23)
        Me.txtMessage1.TabIndex = 102
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(13, 22)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(69, 23)
        Me.Label10.TabIndex = 101
        Me.Label10.Text = "Message1:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.txtNotUsedMessage5)
        Me.TabPage5.Controls.Add(Me.Label17)
        Me.TabPage5.Controls.Add(Me.txtNotUsedMessage4)
        Me.TabPage5.Controls.Add(Me.Label18)
        Me.TabPage5.Controls.Add(Me.txtNotUsedMessage3)
        Me.TabPage5.Controls.Add(Me.Label19)
        Me.TabPage5.Controls.Add(Me.txtNotUsedMessage2)
        Me.TabPage5.Controls.Add(Me.Label20)
        Me.TabPage5.Controls.Add(Me.txtNotUsedMessage1)
        Me.TabPage5.Controls.Add(Me.Label21)
        Me.TabPage5.Location = New System.Drawing.Point(4, 24)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(676, 392)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Not Used Message"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'txtNotUsedMessage5
        '
        Me.txtNotUsedMessage5.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtNotUsedMessage5.Location = New System.Drawing.Point(85, 133)
        Me.txtNotUsedMessage5.LookFeel = CustomControl.InputBox.enumLookAndFeel.Windows7
        Me.txtNotUsedMessage5.Name = "txtNotUsedMessage5"
        Me.txtNotUsedMessage5.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtNotUsedMessage5.Size = New System.Drawing.Size(230, 23)
        Me.txtNotUsedMessage5.TabIndex = 110
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(13, 132)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(69, 23)
        Me.Label17.TabIndex = 109
        Me.Label17.Text = "Message5:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtNotUsedMessage4
        '
        Me.txtNotUsedMessage4.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtNotUsedMessage4.Location = New System.Drawing.Point(85, 104)
        Me.txtNotUsedMessage4.LookFeel = CustomControl.InputBox.enumLookAndFeel.Windows7
        Me.txtNotUsedMessage4.Name = "txtNotUsedMessage4"
        Me.txtNotUsedMessage4.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtNotUsedMessage4.Size = New System.Drawing.Size(230, 23)
        Me.txtNotUsedMessage4.TabIndex = 108
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(13, 103)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(69, 23)
        Me.Label18.TabIndex = 107
        Me.Label18.Text = "Message4:"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtNotUsedMessage3
        '
        Me.txtNotUsedMessage3.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtNotUsedMessage3.Location = New System.Drawing.Point(85, 77)
        Me.txtNotUsedMessage3.LookFeel = CustomControl.InputBox.enumLookAndFeel.Windows7
        Me.txtNotUsedMessage3.Name = "txtNotUsedMessage3"
        Me.txtNotUsedMessage3.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtNotUsedMessage3.Size = New System.Drawing.Size(230, 23)
        Me.txtNotUsedMessage3.TabIndex = 106
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(13, 76)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(69, 23)
        Me.Label19.TabIndex = 105
        Me.Label19.Text = "Message3:"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtNotUsedMessage2
        '
        Me.txtNotUsedMessage2.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtNotUsedMessage2.Location = New System.Drawing.Point(85, 50)
        Me.txtNotUsedMessage2.LookFeel = CustomControl.InputBox.enumLookAndFeel.Windows7
        Me.txtNotUsedMessage2.Name = "txtNotUsedMessage2"
        Me.txtNotUsedMessage2.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtNotUsedMessage2.Size = New System.Drawing.Size(230, 23)
        Me.txtNotUsedMessage2.TabIndex = 104
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(13, 49)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(69, 23)
        Me.Label20.TabIndex = 103
        Me.Label20.Text = "Message2:"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtNotUsedMessage1
        '
        Me.txtNotUsedMessage1.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtNotUsedMessage1.Location = New System.Drawing.Point(85, 23)
        Me.txtNotUsedMessage1.LookFeel = CustomControl.InputBox.enumLookAndFeel.Windows7
        Me.txtNotUsedMessage1.Name = "txtNotUsedMessage1"
        Me.txtNotUsedMessage1.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtNotUsedMessage1.Size = New System.Drawing.Size(230, 23)
        Me.txtNotUsedMessage1.TabIndex = 102
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(13, 22)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(69, 23)
        Me.Label21.TabIndex = 101
        Me.Label21.Text = "Message1:"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage6
        '
        Me.TabPage6.Controls.Add(Me.btnRemoveStampCard)
        Me.TabPage6.Controls.Add(Me.btnAddStampCard)
        Me.TabPage6.Controls.Add(Me.lstStampCards)
        Me.TabPage6.Location = New System.Drawing.Point(4, 24)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Size = New System.Drawing.Size(676, 392)
        Me.TabPage6.TabIndex = 5
        Me.TabPage6.Text = "Stamp Cards"
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'btnRemoveStampCard
        '
        Me.btnRemoveStampCard.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRemoveStampCard.ButtonTheme = CustomControl.fsButton.Themes.Georgia
        Me.btnRemoveStampCard.Location = New System.Drawing.Point(584, 354)
        Me.btnRemoveStampCard.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnRemoveStampCard.Name = "btnRemoveStampCard"
        Me.btnRemoveStampCard.Size = New System.Drawing.Size(88, 33)
        Me.btnRemoveStampCard.TabIndex = 92
        Me.btnRemoveStampCard.Text = "Delete"
        Me.btnRemoveStampCard.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnAddStampCard
        '
        Me.btnAddStampCard.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddStampCard.ButtonTheme = CustomControl.fsButton.Themes.Georgia
        Me.btnAddStampCard.Location = New System.Drawing.Point(492, 354)
        Me.btnAddStampCard.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnAddStampCard.Name = "btnAddStampCard"
        Me.btnAddStampCard.Size = New System.Drawing.Size(86, 33)
        Me.btnAddStampCard.TabIndex = 91
        Me.btnAddStampCard.Text = "Add New"
        Me.btnAddStampCard.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'lstStampCards
        '
        Me.lstStampCards.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstStampCards.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstStampCards.FullRowSelect = True
        Me.lstStampCards.Location = New System.Drawing.Point(5, 5)
        Me.lstStampCards.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lstStampCards.MultiSelect = False
        Me.lstStampCards.Name = "lstStampCards"
        Me.lstStampCards.Size = New System.Drawing.Size(664, 345)
        Me.lstStampCards.TabIndex = 90
        Me.lstStampCards.UseCompatibleStateImageBehavior = False
        Me.lstStampCards.View = System.Windows.Forms.View.Details
        '
        'frmLoyaltySchemes
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(711, 575)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmLoyaltySchemes"
        Me.OKButtonVisible = True
        Me.Title = "Loyalty Schemes"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage6.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtForEvery As CustomControl.InputBox
    Friend WithEvents txtAward As CustomControl.InputBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtMinSpend As CustomControl.InputBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtMaxPoints As CustomControl.InputBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtRedeemValue As CustomControl.InputBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents comPriceLevel As CustomControl.ComboBoxEx
    Friend WithEvents comAdjustment As CustomControl.ComboBoxEx
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents btnDeleteRestriction As CustomControl.fsButton
    Friend WithEvents btnAddNewRestriction As CustomControl.fsButton
    Friend WithEvents lstCardRanges As System.Windows.Forms.ListView
    Friend WithEvents chkAddPointsOnRedeemedValues As System.Windows.Forms.CheckBox
    Friend WithEvents chkEmailMustBeValidated As System.Windows.Forms.CheckBox
    Friend WithEvents comSchemeType As CustomControl.ComboBoxEx
    Friend WithEvents lblSchemeType As System.Windows.Forms.Label
    Friend WithEvents ComRedeemBasket As CustomControl.ComboBoxEx
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents Flags1 As CustomControl.FlagsControl
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents txtMessage5 As CustomControl.InputBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtMessage4 As CustomControl.InputBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtMessage3 As CustomControl.InputBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtMessage2 As CustomControl.InputBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtMessage1 As CustomControl.InputBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents txtNotUsedMessage5 As CustomControl.InputBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents txtNotUsedMessage4 As CustomControl.InputBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents txtNotUsedMessage3 As CustomControl.InputBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents txtNotUsedMessage2 As CustomControl.InputBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents txtNotUsedMessage1 As CustomControl.InputBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents txtMaxRedeemPerTrans As CustomControl.InputBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents txtMaxPointsPerTrans As CustomControl.InputBox
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    Friend WithEvents btnRemoveStampCard As CustomControl.fsButton
    Friend WithEvents btnAddStampCard As CustomControl.fsButton
    Friend WithEvents lstStampCards As System.Windows.Forms.ListView

End Class
