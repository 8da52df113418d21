<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLoyaltyBonusOffers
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
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtDescription = New CustomControl.InputBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.comFilterType = New CustomControl.ComboBoxEx()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.dtDateFrom = New System.Windows.Forms.DateTimePicker()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.dtDateTo = New System.Windows.Forms.DateTimePicker()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtMaxSpend = New CustomControl.InputBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtMinSpend = New CustomControl.InputBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtRewardFactor = New CustomControl.InputBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.comApplyToScheme = New CustomControl.ComboBoxEx()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.comBonusType = New CustomControl.ComboBoxEx()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.comAdjustmentGroup = New CustomControl.ComboBoxEx()
        Me.lblFilterData = New System.Windows.Forms.Label()
        Me.chkEnabled = New System.Windows.Forms.CheckBox()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.btnDeleteRestriction = New CustomControl.fsButton()
        Me.btnAddNewRestriction = New CustomControl.fsButton()
        Me.lstApplyTimes = New System.Windows.Forms.ListView()
        Me.txtOffset = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.TabControl1.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(11, 80)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(102, 19)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Description:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDescription
        '
        Me.txtDescription.Location = New System.Drawing.Point(119, 80)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.FullDataEntry
        Me.txtDescription.Size = New System.Drawing.Size(262, 22)
        Me.txtDescription.TabIndex = 10
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Location = New System.Drawing.Point(10, 108)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(753, 346)
        Me.TabControl1.TabIndex = 90
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.comFilterType)
        Me.TabPage3.Controls.Add(Me.Label4)
        Me.TabPage3.Controls.Add(Me.dtDateFrom)
        Me.TabPage3.Controls.Add(Me.Label9)
        Me.TabPage3.Controls.Add(Me.dtDateTo)
        Me.TabPage3.Controls.Add(Me.Label10)
        Me.TabPage3.Controls.Add(Me.txtMaxSpend)
        Me.TabPage3.Controls.Add(Me.Label3)
        Me.TabPage3.Controls.Add(Me.txtMinSpend)
        Me.TabPage3.Controls.Add(Me.Label1)
        Me.TabPage3.Controls.Add(Me.txtRewardFactor)
        Me.TabPage3.Controls.Add(Me.Label17)
        Me.TabPage3.Controls.Add(Me.comApplyToScheme)
        Me.TabPage3.Controls.Add(Me.Label13)
        Me.TabPage3.Controls.Add(Me.comBonusType)
        Me.TabPage3.Controls.Add(Me.Label5)
        Me.TabPage3.Controls.Add(Me.comAdjustmentGroup)
        Me.TabPage3.Controls.Add(Me.lblFilterData)
        Me.TabPage3.Controls.Add(Me.chkEnabled)
        Me.TabPage3.Location = New System.Drawing.Point(4, 24)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(745, 318)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Details"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'comFilterType
        '
        Me.comFilterType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comFilterType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comFilterType.FormattingEnabled = True
        Me.comFilterType.Location = New System.Drawing.Point(148, 85)
        Me.comFilterType.Name = "comFilterType"
        Me.comFilterType.Size = New System.Drawing.Size(339, 22)
        Me.comFilterType.TabIndex = 144
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(11, 85)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(131, 21)
        Me.Label4.TabIndex = 143
        Me.Label4.Text = "Filter Type:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'dtDateFrom
        '
        Me.dtDateFrom.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtDateFrom.Location = New System.Drawing.Point(89, 232)
        Me.dtDateFrom.Name = "dtDateFrom"
        Me.dtDateFrom.Size = New System.Drawing.Size(156, 21)
        Me.dtDateFrom.TabIndex = 139
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Location = New System.Drawing.Point(8, 232)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(75, 20)
        Me.Label9.TabIndex = 140
        Me.Label9.Text = "Date From:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'dtDateTo
        '
        Me.dtDateTo.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtDateTo.Location = New System.Drawing.Point(351, 232)
        Me.dtDateTo.Name = "dtDateTo"
        Me.dtDateTo.Size = New System.Drawing.Size(156, 21)
        Me.dtDateTo.TabIndex = 141
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Location = New System.Drawing.Point(267, 232)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(78, 20)
        Me.Label10.TabIndex = 142
        Me.Label10.Text = "Date To:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMaxSpend
        '
        Me.txtMaxSpend.DecimalPlaces = 2
        Me.txtMaxSpend.Location = New System.Drawing.Point(148, 195)
        Me.txtMaxSpend.Name = "txtMaxSpend"
        Me.txtMaxSpend.PopupType = CustomControl.InputBox.MaskOptions.Price
        Me.txtMaxSpend.Size = New System.Drawing.Size(109, 21)
        Me.txtMaxSpend.TabIndex = 138
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(11, 195)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(131, 21)
        Me.Label3.TabIndex = 137
        Me.Label3.Text = "Max Spend:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMinSpend
        '
        Me.txtMinSpend.DecimalPlaces = 2
        Me.txtMinSpend.Location = New System.Drawing.Point(148, 168)
        Me.txtMinSpend.Name = "txtMinSpend"
        Me.txtMinSpend.PopupType = CustomControl.InputBox.MaskOptions.Price
        Me.txtMinSpend.Size = New System.Drawing.Size(109, 21)
        Me.txtMinSpend.TabIndex = 136
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(11, 168)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(131, 21)
        Me.Label1.TabIndex = 135
        Me.Label1.Text = "Min Spend:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtRewardFactor
        '
        Me.txtRewardFactor.DecimalPlaces = 2
        Me.txtRewardFactor.Location = New System.Drawing.Point(148, 141)
        Me.txtRewardFactor.Name = "txtRewardFactor"
        Me.txtRewardFactor.PopupType = CustomControl.InputBox.MaskOptions.Price
        Me.txtRewardFactor.Size = New System.Drawing.Size(109, 21)
        Me.txtRewardFactor.TabIndex = 134
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(11, 141)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(131, 21)
        Me.Label17.TabIndex = 133
        Me.Label17.Text = "Reward Factor:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comApplyToScheme
        '
        Me.comApplyToScheme.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comApplyToScheme.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comApplyToScheme.FormattingEnabled = True
        Me.comApplyToScheme.Location = New System.Drawing.Point(148, 23)
        Me.comApplyToScheme.Name = "comApplyToScheme"
        Me.comApplyToScheme.Size = New System.Drawing.Size(339, 22)
        Me.comApplyToScheme.TabIndex = 130
        '
        'Label13
        '
        Me.Label13.BackColor = System.Drawing.Color.Transparent
        Me.Label13.Location = New System.Drawing.Point(11, 23)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(131, 21)
        Me.Label13.TabIndex = 129
        Me.Label13.Text = "Apply To Scheme:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comBonusType
        '
        Me.comBonusType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comBonusType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comBonusType.FormattingEnabled = True
        Me.comBonusType.Location = New System.Drawing.Point(148, 50)
        Me.comBonusType.Name = "comBonusType"
        Me.comBonusType.Size = New System.Drawing.Size(339, 22)
        Me.comBonusType.TabIndex = 128
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(11, 50)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(131, 21)
        Me.Label5.TabIndex = 127
        Me.Label5.Text = "Bonus Type:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comAdjustmentGroup
        '
        Me.comAdjustmentGroup.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comAdjustmentGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comAdjustmentGroup.FormattingEnabled = True
        Me.comAdjustmentGroup.Location = New System.Drawing.Point(148, 113)
        Me.comAdjustmentGroup.Name = "comAdjustmentGroup"
        Me.comAdjustmentGroup.Size = New System.Drawing.Size(339, 22)
        Me.comAdjustmentGroup.TabIndex = 121
        '
        'lblFilterData
        '
        Me.lblFilterData.BackColor = System.Drawing.Color.Transparent
        Me.lblFilterData.Location = New System.Drawing.Point(11, 113)
        Me.lblFilterData.Name = "lblFilterData"
        Me.lblFilterData.Size = New System.Drawing.Size(131, 21)
        Me.lblFilterData.TabIndex = 120
        Me.lblFilterData.Text = "Adjustment Group:"
        Me.lblFilterData.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkEnabled
        '
        Me.chkEnabled.AutoSize = True
        Me.chkEnabled.Location = New System.Drawing.Point(525, 23)
        Me.chkEnabled.Name = "chkEnabled"
        Me.chkEnabled.Size = New System.Drawing.Size(72, 19)
        Me.chkEnabled.TabIndex = 108
        Me.chkEnabled.Text = "Enabled"
        Me.chkEnabled.UseVisualStyleBackColor = True
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.btnDeleteRestriction)
        Me.TabPage5.Controls.Add(Me.btnAddNewRestriction)
        Me.TabPage5.Controls.Add(Me.lstApplyTimes)
        Me.TabPage5.Location = New System.Drawing.Point(4, 24)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(745, 318)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Issue Times"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'btnDeleteRestriction
        '
        Me.btnDeleteRestriction.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteRestriction.ButtonTheme = CustomControl.fsButton.Themes.LightBlue_Glass
        Me.btnDeleteRestriction.Location = New System.Drawing.Point(645, 280)
        Me.btnDeleteRestriction.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnDeleteRestriction.Name = "btnDeleteRestriction"
        Me.btnDeleteRestriction.Size = New System.Drawing.Size(88, 31)
        Me.btnDeleteRestriction.TabIndex = 95
        Me.btnDeleteRestriction.Text = "Delete"
        Me.btnDeleteRestriction.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnAddNewRestriction
        '
        Me.btnAddNewRestriction.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNewRestriction.ButtonTheme = CustomControl.fsButton.Themes.LightBlue_Glass
        Me.btnAddNewRestriction.Location = New System.Drawing.Point(553, 280)
        Me.btnAddNewRestriction.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnAddNewRestriction.Name = "btnAddNewRestriction"
        Me.btnAddNewRestriction.Size = New System.Drawing.Size(86, 31)
        Me.btnAddNewRestriction.TabIndex = 94
        Me.btnAddNewRestriction.Text = "Add New"
        Me.btnAddNewRestriction.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'lstApplyTimes
        '
        Me.lstApplyTimes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstApplyTimes.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstApplyTimes.FullRowSelect = True
        Me.lstApplyTimes.Location = New System.Drawing.Point(9, 8)
        Me.lstApplyTimes.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lstApplyTimes.MultiSelect = False
        Me.lstApplyTimes.Name = "lstApplyTimes"
        Me.lstApplyTimes.Size = New System.Drawing.Size(724, 268)
        Me.lstApplyTimes.TabIndex = 93
        Me.lstApplyTimes.UseCompatibleStateImageBehavior = False
        Me.lstApplyTimes.View = System.Windows.Forms.View.Details
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(119, 54)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(83, 21)
        Me.txtOffset.TabIndex = 92
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.Color.Transparent
        Me.Label15.Location = New System.Drawing.Point(29, 54)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(85, 19)
        Me.Label15.TabIndex = 91
        Me.Label15.Text = "Offer No:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmLoyaltyBonusOffers
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(775, 502)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label2)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmLoyaltyBonusOffers"
        Me.OKButtonVisible = True
        Me.Title = "Loyalty Bonus Offers"
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.Controls.SetChildIndex(Me.Label15, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents chkEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents btnDeleteRestriction As CustomControl.fsButton
    Friend WithEvents btnAddNewRestriction As CustomControl.fsButton
    Friend WithEvents lstApplyTimes As System.Windows.Forms.ListView
    Friend WithEvents comAdjustmentGroup As CustomControl.ComboBoxEx
    Friend WithEvents lblFilterData As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents comApplyToScheme As CustomControl.ComboBoxEx
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents comBonusType As CustomControl.ComboBoxEx
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents txtRewardFactor As CustomControl.InputBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents txtMaxSpend As CustomControl.InputBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtMinSpend As CustomControl.InputBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents dtDateFrom As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents dtDateTo As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents comFilterType As CustomControl.ComboBoxEx
    Friend WithEvents Label4 As System.Windows.Forms.Label
End Class
