<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVoucherDesign
    Inherits frmProgramBase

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
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtDescription = New CustomControl.InputBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.comTimesAllowedRule = New CustomControl.ComboBoxEx()
        Me.txtRedemptionTimes = New CustomControl.InputBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtOffsetValue = New CustomControl.InputBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.comVoucherType = New CustomControl.ComboBoxEx()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.comOffsetNo = New CustomControl.ComboBoxEx()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.comExpireType = New CustomControl.ComboBoxEx()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtDays = New CustomControl.InputBox()
        Me.dtDate = New System.Windows.Forms.DateTimePicker()
        Me.lblDateDays = New System.Windows.Forms.Label()
        Me.comVoucherMethod = New CustomControl.ComboBoxEx()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.chkEnabled = New System.Windows.Forms.CheckBox()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.comVoucherCodeType = New CustomControl.ComboBoxEx()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.txtVoucherCode = New CustomControl.InputBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.comIssueType = New CustomControl.ComboBoxEx()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtIssueMaxSpend = New CustomControl.InputBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtMaxVouchersPerLocation = New CustomControl.InputBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtIssueOnTransactionCount = New CustomControl.InputBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtIssueQtyPerBasketUsed = New CustomControl.InputBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.comBasketGroup = New CustomControl.ComboBoxEx()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtSubTotalMin = New CustomControl.InputBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.dtPrintTo = New System.Windows.Forms.DateTimePicker()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.dtPrintFrom = New System.Windows.Forms.DateTimePicker()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.btnDeleteRestriction = New CustomControl.fsButton()
        Me.btnAddNewRestriction = New CustomControl.fsButton()
        Me.lstRestrictions = New System.Windows.Forms.ListView()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.btnEdit = New CustomControl.fsButton()
        Me.btnMoveUp = New CustomControl.fsButton()
        Me.btnMoveDown = New CustomControl.fsButton()
        Me.btnDeleteDetail = New CustomControl.fsButton()
        Me.btnAdd = New CustomControl.fsButton()
        Me.lstLines = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.txtOffset = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.TabControl1.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(14, 96)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(131, 23)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Description:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDescription
        '
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.Location = New System.Drawing.Point(153, 96)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.Ubuntu
        Me.txtDescription.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.NonNumeric
        Me.txtDescription.Size = New System.Drawing.Size(337, 26)
        Me.txtDescription.TabIndex = 10
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Location = New System.Drawing.Point(13, 130)
        Me.TabControl1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(772, 513)
        Me.TabControl1.TabIndex = 90
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.comTimesAllowedRule)
        Me.TabPage3.Controls.Add(Me.txtRedemptionTimes)
        Me.TabPage3.Controls.Add(Me.Label17)
        Me.TabPage3.Controls.Add(Me.txtOffsetValue)
        Me.TabPage3.Controls.Add(Me.Label14)
        Me.TabPage3.Controls.Add(Me.comVoucherType)
        Me.TabPage3.Controls.Add(Me.Label13)
        Me.TabPage3.Controls.Add(Me.comOffsetNo)
        Me.TabPage3.Controls.Add(Me.Label5)
        Me.TabPage3.Controls.Add(Me.comExpireType)
        Me.TabPage3.Controls.Add(Me.Label12)
        Me.TabPage3.Controls.Add(Me.txtDays)
        Me.TabPage3.Controls.Add(Me.dtDate)
        Me.TabPage3.Controls.Add(Me.lblDateDays)
        Me.TabPage3.Controls.Add(Me.comVoucherMethod)
        Me.TabPage3.Controls.Add(Me.Label11)
        Me.TabPage3.Controls.Add(Me.chkEnabled)
        Me.TabPage3.Location = New System.Drawing.Point(4, 27)
        Me.TabPage3.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(764, 482)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Details"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'comTimesAllowedRule
        '
        Me.comTimesAllowedRule.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTimesAllowedRule.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTimesAllowedRule.FormattingEnabled = True
        Me.comTimesAllowedRule.Location = New System.Drawing.Point(338, 204)
        Me.comTimesAllowedRule.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.comTimesAllowedRule.Name = "comTimesAllowedRule"
        Me.comTimesAllowedRule.Size = New System.Drawing.Size(264, 25)
        Me.comTimesAllowedRule.TabIndex = 136
        '
        'txtRedemptionTimes
        '
        Me.txtRedemptionTimes.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtRedemptionTimes.Location = New System.Drawing.Point(190, 204)
        Me.txtRedemptionTimes.LookFeel = CustomControl.InputBox.enumLookAndFeel.Ubuntu
        Me.txtRedemptionTimes.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtRedemptionTimes.Name = "txtRedemptionTimes"
        Me.txtRedemptionTimes.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtRedemptionTimes.Size = New System.Drawing.Size(140, 25)
        Me.txtRedemptionTimes.TabIndex = 134
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(14, 204)
        Me.Label17.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(168, 25)
        Me.Label17.TabIndex = 133
        Me.Label17.Text = "Redemption Times:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffsetValue
        '
        Me.txtOffsetValue.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtOffsetValue.DecimalPlaces = 2
        Me.txtOffsetValue.Location = New System.Drawing.Point(190, 94)
        Me.txtOffsetValue.LookFeel = CustomControl.InputBox.enumLookAndFeel.Ubuntu
        Me.txtOffsetValue.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtOffsetValue.Name = "txtOffsetValue"
        Me.txtOffsetValue.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtOffsetValue.Size = New System.Drawing.Size(140, 25)
        Me.txtOffsetValue.TabIndex = 132
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(14, 94)
        Me.Label14.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(168, 25)
        Me.Label14.TabIndex = 131
        Me.Label14.Text = "Offset Value:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comVoucherType
        '
        Me.comVoucherType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comVoucherType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comVoucherType.FormattingEnabled = True
        Me.comVoucherType.Location = New System.Drawing.Point(190, 28)
        Me.comVoucherType.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.comVoucherType.Name = "comVoucherType"
        Me.comVoucherType.Size = New System.Drawing.Size(338, 25)
        Me.comVoucherType.TabIndex = 130
        '
        'Label13
        '
        Me.Label13.BackColor = System.Drawing.Color.Transparent
        Me.Label13.Location = New System.Drawing.Point(14, 28)
        Me.Label13.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(168, 25)
        Me.Label13.TabIndex = 129
        Me.Label13.Text = "Voucher Type:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comOffsetNo
        '
        Me.comOffsetNo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comOffsetNo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comOffsetNo.FormattingEnabled = True
        Me.comOffsetNo.Location = New System.Drawing.Point(190, 60)
        Me.comOffsetNo.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.comOffsetNo.Name = "comOffsetNo"
        Me.comOffsetNo.Size = New System.Drawing.Size(341, 25)
        Me.comOffsetNo.TabIndex = 128
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(14, 60)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(168, 25)
        Me.Label5.TabIndex = 127
        Me.Label5.Text = "Offset No:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comExpireType
        '
        Me.comExpireType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comExpireType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comExpireType.FormattingEnabled = True
        Me.comExpireType.Location = New System.Drawing.Point(192, 170)
        Me.comExpireType.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.comExpireType.Name = "comExpireType"
        Me.comExpireType.Size = New System.Drawing.Size(264, 25)
        Me.comExpireType.TabIndex = 126
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Location = New System.Drawing.Point(15, 170)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(168, 25)
        Me.Label12.TabIndex = 125
        Me.Label12.Text = "Exipre Type:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDays
        '
        Me.txtDays.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDays.Location = New System.Drawing.Point(539, 172)
        Me.txtDays.LookFeel = CustomControl.InputBox.enumLookAndFeel.Ubuntu
        Me.txtDays.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtDays.Name = "txtDays"
        Me.txtDays.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtDays.Size = New System.Drawing.Size(140, 25)
        Me.txtDays.TabIndex = 124
        '
        'dtDate
        '
        Me.dtDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtDate.Location = New System.Drawing.Point(539, 172)
        Me.dtDate.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.dtDate.Name = "dtDate"
        Me.dtDate.Size = New System.Drawing.Size(180, 24)
        Me.dtDate.TabIndex = 123
        '
        'lblDateDays
        '
        Me.lblDateDays.Location = New System.Drawing.Point(399, 172)
        Me.lblDateDays.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblDateDays.Name = "lblDateDays"
        Me.lblDateDays.Size = New System.Drawing.Size(132, 25)
        Me.lblDateDays.TabIndex = 122
        Me.lblDateDays.Text = "Label5"
        Me.lblDateDays.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comVoucherMethod
        '
        Me.comVoucherMethod.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comVoucherMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comVoucherMethod.FormattingEnabled = True
        Me.comVoucherMethod.Location = New System.Drawing.Point(190, 137)
        Me.comVoucherMethod.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.comVoucherMethod.Name = "comVoucherMethod"
        Me.comVoucherMethod.Size = New System.Drawing.Size(338, 25)
        Me.comVoucherMethod.TabIndex = 121
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.Color.Transparent
        Me.Label11.Location = New System.Drawing.Point(14, 137)
        Me.Label11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(168, 25)
        Me.Label11.TabIndex = 120
        Me.Label11.Text = "Voucher Method:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkEnabled
        '
        Me.chkEnabled.AutoSize = True
        Me.chkEnabled.Location = New System.Drawing.Point(584, 31)
        Me.chkEnabled.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chkEnabled.Name = "chkEnabled"
        Me.chkEnabled.Size = New System.Drawing.Size(83, 22)
        Me.chkEnabled.TabIndex = 108
        Me.chkEnabled.Text = "Enabled"
        Me.chkEnabled.UseVisualStyleBackColor = True
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.comVoucherCodeType)
        Me.TabPage4.Controls.Add(Me.Label19)
        Me.TabPage4.Controls.Add(Me.txtVoucherCode)
        Me.TabPage4.Controls.Add(Me.Label18)
        Me.TabPage4.Controls.Add(Me.comIssueType)
        Me.TabPage4.Controls.Add(Me.Label16)
        Me.TabPage4.Controls.Add(Me.txtIssueMaxSpend)
        Me.TabPage4.Controls.Add(Me.Label10)
        Me.TabPage4.Controls.Add(Me.txtMaxVouchersPerLocation)
        Me.TabPage4.Controls.Add(Me.Label4)
        Me.TabPage4.Controls.Add(Me.txtIssueOnTransactionCount)
        Me.TabPage4.Controls.Add(Me.Label3)
        Me.TabPage4.Controls.Add(Me.txtIssueQtyPerBasketUsed)
        Me.TabPage4.Controls.Add(Me.Label1)
        Me.TabPage4.Controls.Add(Me.comBasketGroup)
        Me.TabPage4.Controls.Add(Me.Label9)
        Me.TabPage4.Controls.Add(Me.txtSubTotalMin)
        Me.TabPage4.Controls.Add(Me.Label8)
        Me.TabPage4.Controls.Add(Me.dtPrintTo)
        Me.TabPage4.Controls.Add(Me.Label7)
        Me.TabPage4.Controls.Add(Me.dtPrintFrom)
        Me.TabPage4.Controls.Add(Me.Label6)
        Me.TabPage4.Location = New System.Drawing.Point(4, 27)
        Me.TabPage4.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(960, 384)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Issue"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'comVoucherCodeType
        '
        Me.comVoucherCodeType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comVoucherCodeType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comVoucherCodeType.FormattingEnabled = True
        Me.comVoucherCodeType.Location = New System.Drawing.Point(271, 277)
        Me.comVoucherCodeType.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.comVoucherCodeType.Name = "comVoucherCodeType"
        Me.comVoucherCodeType.Size = New System.Drawing.Size(435, 25)
        Me.comVoucherCodeType.TabIndex = 141
        '
        'Label19
        '
        Me.Label19.BackColor = System.Drawing.Color.Transparent
        Me.Label19.Location = New System.Drawing.Point(0, 278)
        Me.Label19.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(264, 25)
        Me.Label19.TabIndex = 140
        Me.Label19.Text = "Voucher Code Type:"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtVoucherCode
        '
        Me.txtVoucherCode.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtVoucherCode.Location = New System.Drawing.Point(271, 312)
        Me.txtVoucherCode.LookFeel = CustomControl.InputBox.enumLookAndFeel.Ubuntu
        Me.txtVoucherCode.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtVoucherCode.Name = "txtVoucherCode"
        Me.txtVoucherCode.PopupType = CustomControl.InputBox.MaskOptions.NonNumeric
        Me.txtVoucherCode.Size = New System.Drawing.Size(337, 26)
        Me.txtVoucherCode.TabIndex = 139
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(132, 312)
        Me.Label18.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(131, 23)
        Me.Label18.TabIndex = 138
        Me.Label18.Text = "Voucher Code:"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comIssueType
        '
        Me.comIssueType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comIssueType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comIssueType.FormattingEnabled = True
        Me.comIssueType.Location = New System.Drawing.Point(275, 16)
        Me.comIssueType.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.comIssueType.Name = "comIssueType"
        Me.comIssueType.Size = New System.Drawing.Size(435, 25)
        Me.comIssueType.TabIndex = 137
        '
        'Label16
        '
        Me.Label16.BackColor = System.Drawing.Color.Transparent
        Me.Label16.Location = New System.Drawing.Point(4, 17)
        Me.Label16.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(264, 25)
        Me.Label16.TabIndex = 136
        Me.Label16.Text = "Issue Type:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtIssueMaxSpend
        '
        Me.txtIssueMaxSpend.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtIssueMaxSpend.DecimalPlaces = 2
        Me.txtIssueMaxSpend.Location = New System.Drawing.Point(275, 245)
        Me.txtIssueMaxSpend.LookFeel = CustomControl.InputBox.enumLookAndFeel.Ubuntu
        Me.txtIssueMaxSpend.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtIssueMaxSpend.Name = "txtIssueMaxSpend"
        Me.txtIssueMaxSpend.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtIssueMaxSpend.Size = New System.Drawing.Size(153, 25)
        Me.txtIssueMaxSpend.TabIndex = 135
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Location = New System.Drawing.Point(4, 246)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(264, 25)
        Me.Label10.TabIndex = 134
        Me.Label10.Text = "Issue Max Spend:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMaxVouchersPerLocation
        '
        Me.txtMaxVouchersPerLocation.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMaxVouchersPerLocation.Location = New System.Drawing.Point(275, 148)
        Me.txtMaxVouchersPerLocation.LookFeel = CustomControl.InputBox.enumLookAndFeel.Ubuntu
        Me.txtMaxVouchersPerLocation.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtMaxVouchersPerLocation.Name = "txtMaxVouchersPerLocation"
        Me.txtMaxVouchersPerLocation.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtMaxVouchersPerLocation.Size = New System.Drawing.Size(153, 25)
        Me.txtMaxVouchersPerLocation.TabIndex = 133
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(4, 149)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(264, 25)
        Me.Label4.TabIndex = 132
        Me.Label4.Text = "Max Vouchers Per Location:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtIssueOnTransactionCount
        '
        Me.txtIssueOnTransactionCount.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtIssueOnTransactionCount.Location = New System.Drawing.Point(275, 115)
        Me.txtIssueOnTransactionCount.LookFeel = CustomControl.InputBox.enumLookAndFeel.Ubuntu
        Me.txtIssueOnTransactionCount.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtIssueOnTransactionCount.Name = "txtIssueOnTransactionCount"
        Me.txtIssueOnTransactionCount.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtIssueOnTransactionCount.Size = New System.Drawing.Size(153, 25)
        Me.txtIssueOnTransactionCount.TabIndex = 131
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(4, 116)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(264, 25)
        Me.Label3.TabIndex = 130
        Me.Label3.Text = "Issue On Transaction Count:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtIssueQtyPerBasketUsed
        '
        Me.txtIssueQtyPerBasketUsed.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtIssueQtyPerBasketUsed.Location = New System.Drawing.Point(275, 83)
        Me.txtIssueQtyPerBasketUsed.LookFeel = CustomControl.InputBox.enumLookAndFeel.Ubuntu
        Me.txtIssueQtyPerBasketUsed.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtIssueQtyPerBasketUsed.Name = "txtIssueQtyPerBasketUsed"
        Me.txtIssueQtyPerBasketUsed.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtIssueQtyPerBasketUsed.Size = New System.Drawing.Size(153, 25)
        Me.txtIssueQtyPerBasketUsed.TabIndex = 129
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(4, 84)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(264, 25)
        Me.Label1.TabIndex = 128
        Me.Label1.Text = "Issue Qty Per Basket Used:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comBasketGroup
        '
        Me.comBasketGroup.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comBasketGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comBasketGroup.FormattingEnabled = True
        Me.comBasketGroup.Location = New System.Drawing.Point(275, 49)
        Me.comBasketGroup.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.comBasketGroup.Name = "comBasketGroup"
        Me.comBasketGroup.Size = New System.Drawing.Size(435, 25)
        Me.comBasketGroup.TabIndex = 127
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Location = New System.Drawing.Point(4, 50)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(264, 25)
        Me.Label9.TabIndex = 126
        Me.Label9.Text = "Issue On Basket:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSubTotalMin
        '
        Me.txtSubTotalMin.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtSubTotalMin.DecimalPlaces = 2
        Me.txtSubTotalMin.Location = New System.Drawing.Point(275, 212)
        Me.txtSubTotalMin.LookFeel = CustomControl.InputBox.enumLookAndFeel.Ubuntu
        Me.txtSubTotalMin.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtSubTotalMin.Name = "txtSubTotalMin"
        Me.txtSubTotalMin.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtSubTotalMin.Size = New System.Drawing.Size(153, 25)
        Me.txtSubTotalMin.TabIndex = 125
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Location = New System.Drawing.Point(4, 214)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(264, 25)
        Me.Label8.TabIndex = 124
        Me.Label8.Text = "Issue Min Spend:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'dtPrintTo
        '
        Me.dtPrintTo.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtPrintTo.Location = New System.Drawing.Point(476, 180)
        Me.dtPrintTo.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.dtPrintTo.Name = "dtPrintTo"
        Me.dtPrintTo.Size = New System.Drawing.Size(131, 24)
        Me.dtPrintTo.TabIndex = 123
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(417, 180)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(51, 25)
        Me.Label7.TabIndex = 122
        Me.Label7.Text = "To:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'dtPrintFrom
        '
        Me.dtPrintFrom.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtPrintFrom.Location = New System.Drawing.Point(275, 180)
        Me.dtPrintFrom.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.dtPrintFrom.Name = "dtPrintFrom"
        Me.dtPrintFrom.Size = New System.Drawing.Size(131, 24)
        Me.dtPrintFrom.TabIndex = 121
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(4, 181)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(264, 25)
        Me.Label6.TabIndex = 120
        Me.Label6.Text = "Issue Active From:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.btnDeleteRestriction)
        Me.TabPage5.Controls.Add(Me.btnAddNewRestriction)
        Me.TabPage5.Controls.Add(Me.lstRestrictions)
        Me.TabPage5.Location = New System.Drawing.Point(4, 27)
        Me.TabPage5.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(960, 384)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Issue Times"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'btnDeleteRestriction
        '
        Me.btnDeleteRestriction.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteRestriction.ButtonTheme = CustomControl.fsButton.Themes.CSSOrange
        Me.btnDeleteRestriction.Location = New System.Drawing.Point(829, 336)
        Me.btnDeleteRestriction.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnDeleteRestriction.Name = "btnDeleteRestriction"
        Me.btnDeleteRestriction.Size = New System.Drawing.Size(113, 37)
        Me.btnDeleteRestriction.TabIndex = 95
        Me.btnDeleteRestriction.Text = "Delete"
        Me.btnDeleteRestriction.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnAddNewRestriction
        '
        Me.btnAddNewRestriction.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNewRestriction.ButtonTheme = CustomControl.fsButton.Themes.CSSOrange
        Me.btnAddNewRestriction.Location = New System.Drawing.Point(711, 336)
        Me.btnAddNewRestriction.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnAddNewRestriction.Name = "btnAddNewRestriction"
        Me.btnAddNewRestriction.Size = New System.Drawing.Size(111, 37)
        Me.btnAddNewRestriction.TabIndex = 94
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
        Me.lstRestrictions.Location = New System.Drawing.Point(12, 10)
        Me.lstRestrictions.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.lstRestrictions.MultiSelect = False
        Me.lstRestrictions.Name = "lstRestrictions"
        Me.lstRestrictions.Size = New System.Drawing.Size(930, 321)
        Me.lstRestrictions.TabIndex = 93
        Me.lstRestrictions.UseCompatibleStateImageBehavior = False
        Me.lstRestrictions.View = System.Windows.Forms.View.Details
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.btnEdit)
        Me.TabPage1.Controls.Add(Me.btnMoveUp)
        Me.TabPage1.Controls.Add(Me.btnMoveDown)
        Me.TabPage1.Controls.Add(Me.btnDeleteDetail)
        Me.TabPage1.Controls.Add(Me.btnAdd)
        Me.TabPage1.Controls.Add(Me.lstLines)
        Me.TabPage1.Location = New System.Drawing.Point(4, 27)
        Me.TabPage1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabPage1.Size = New System.Drawing.Size(960, 384)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Design"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'btnEdit
        '
        Me.btnEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEdit.ButtonTheme = CustomControl.fsButton.Themes.CSSOrange
        Me.btnEdit.Location = New System.Drawing.Point(840, 338)
        Me.btnEdit.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.Size = New System.Drawing.Size(111, 37)
        Me.btnEdit.TabIndex = 172
        Me.btnEdit.Text = "Edit"
        Me.btnEdit.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnMoveUp
        '
        Me.btnMoveUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnMoveUp.ButtonTheme = CustomControl.fsButton.Themes.CSSOrange
        Me.btnMoveUp.Location = New System.Drawing.Point(6, 338)
        Me.btnMoveUp.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnMoveUp.Name = "btnMoveUp"
        Me.btnMoveUp.Size = New System.Drawing.Size(109, 37)
        Me.btnMoveUp.TabIndex = 171
        Me.btnMoveUp.Text = "Move Up"
        Me.btnMoveUp.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnMoveDown
        '
        Me.btnMoveDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnMoveDown.ButtonTheme = CustomControl.fsButton.Themes.CSSOrange
        Me.btnMoveDown.Location = New System.Drawing.Point(123, 337)
        Me.btnMoveDown.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnMoveDown.Name = "btnMoveDown"
        Me.btnMoveDown.Size = New System.Drawing.Size(109, 37)
        Me.btnMoveDown.TabIndex = 169
        Me.btnMoveDown.Text = "Move Down"
        Me.btnMoveDown.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnDeleteDetail
        '
        Me.btnDeleteDetail.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteDetail.ButtonTheme = CustomControl.fsButton.Themes.CSSOrange
        Me.btnDeleteDetail.Location = New System.Drawing.Point(602, 337)
        Me.btnDeleteDetail.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnDeleteDetail.Name = "btnDeleteDetail"
        Me.btnDeleteDetail.Size = New System.Drawing.Size(113, 37)
        Me.btnDeleteDetail.TabIndex = 170
        Me.btnDeleteDetail.Text = "Delete"
        Me.btnDeleteDetail.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnAdd
        '
        Me.btnAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAdd.ButtonTheme = CustomControl.fsButton.Themes.CSSOrange
        Me.btnAdd.Location = New System.Drawing.Point(721, 337)
        Me.btnAdd.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(111, 37)
        Me.btnAdd.TabIndex = 168
        Me.btnAdd.Text = "Add New"
        Me.btnAdd.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'lstLines
        '
        Me.lstLines.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstLines.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4, Me.ColumnHeader5, Me.ColumnHeader6})
        Me.lstLines.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstLines.FullRowSelect = True
        Me.lstLines.Location = New System.Drawing.Point(8, 6)
        Me.lstLines.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.lstLines.MultiSelect = False
        Me.lstLines.Name = "lstLines"
        Me.lstLines.Size = New System.Drawing.Size(941, 326)
        Me.lstLines.TabIndex = 163
        Me.lstLines.UseCompatibleStateImageBehavior = False
        Me.lstLines.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Text"
        Me.ColumnHeader1.Width = 300
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Alignment"
        Me.ColumnHeader2.Width = 100
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "DblWidth"
        Me.ColumnHeader3.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ColumnHeader3.Width = 100
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "DblHeight"
        Me.ColumnHeader4.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ColumnHeader4.Width = 100
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "Bold"
        Me.ColumnHeader5.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ColumnHeader5.Width = 100
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "UnderLine"
        Me.ColumnHeader6.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ColumnHeader6.Width = 100
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(153, 65)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(106, 24)
        Me.txtOffset.TabIndex = 92
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.Color.Transparent
        Me.Label15.Location = New System.Drawing.Point(37, 65)
        Me.Label15.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(109, 23)
        Me.Label15.TabIndex = 91
        Me.Label15.Text = "Voucher No:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmVoucherDesign
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(800, 700)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label2)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "frmVoucherDesign"
        Me.OKButtonVisible = True
        Me.Title = "Voucher Design"
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.Controls.SetChildIndex(Me.Label15, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents chkEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents lstLines As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnEdit As CustomControl.fsButton
    Friend WithEvents btnMoveUp As CustomControl.fsButton
    Friend WithEvents btnMoveDown As CustomControl.fsButton
    Friend WithEvents btnDeleteDetail As CustomControl.fsButton
    Friend WithEvents btnAdd As CustomControl.fsButton
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents btnDeleteRestriction As CustomControl.fsButton
    Friend WithEvents btnAddNewRestriction As CustomControl.fsButton
    Friend WithEvents lstRestrictions As System.Windows.Forms.ListView
    Friend WithEvents comVoucherMethod As CustomControl.ComboBoxEx
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents comExpireType As CustomControl.ComboBoxEx
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtDays As CustomControl.InputBox
    Friend WithEvents dtDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblDateDays As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtIssueMaxSpend As CustomControl.InputBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtMaxVouchersPerLocation As CustomControl.InputBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtIssueOnTransactionCount As CustomControl.InputBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtIssueQtyPerBasketUsed As CustomControl.InputBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents comBasketGroup As CustomControl.ComboBoxEx
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtSubTotalMin As CustomControl.InputBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents dtPrintTo As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents dtPrintFrom As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents comVoucherType As CustomControl.ComboBoxEx
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtOffsetValue As CustomControl.InputBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents comOffsetNo As CustomControl.ComboBoxEx
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents comIssueType As CustomControl.ComboBoxEx
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents comTimesAllowedRule As CustomControl.ComboBoxEx
    Friend WithEvents txtRedemptionTimes As CustomControl.InputBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents txtVoucherCode As CustomControl.InputBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents comVoucherCodeType As CustomControl.ComboBoxEx
    Friend WithEvents Label19 As System.Windows.Forms.Label
End Class
