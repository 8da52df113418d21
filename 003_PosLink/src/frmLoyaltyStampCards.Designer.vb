<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLoyaltyStampCards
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
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.txtMaxRewardPerVisit = New CustomControl.InputBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtMaxRewardsPerQty = New CustomControl.InputBox()
        Me.txtRewardValidDays = New CustomControl.InputBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtRewardActiveTo = New CustomControl.InputBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtRewardActiveFrom = New CustomControl.InputBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtMinSpendForReward = New CustomControl.InputBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtStampName = New CustomControl.InputBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtTotalStamps = New CustomControl.InputBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.btnDeleteQualifyItem = New CustomControl.fsButton()
        Me.btnAddNewQualifyItem = New CustomControl.fsButton()
        Me.lstQualifyItems = New System.Windows.Forms.ListView()
        Me.comQualifyMethod = New CustomControl.ComboBoxEx()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.btnDeleteReward = New CustomControl.fsButton()
        Me.btnAddReward = New CustomControl.fsButton()
        Me.lstRewards = New System.Windows.Forms.ListView()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.comMaxRewardPeriod = New CustomControl.ComboBoxEx()
        Me.TabControl1.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(38, 31)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(111, 19)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Offset:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(154, 31)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(83, 21)
        Me.txtOffset.TabIndex = 76
        '
        'txtDescription
        '
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.Location = New System.Drawing.Point(154, 57)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.TorterelGrey
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.text
        Me.txtDescription.Size = New System.Drawing.Size(329, 22)
        Me.txtDescription.TabIndex = 78
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(38, 57)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(110, 20)
        Me.Label2.TabIndex = 77
        Me.Label2.Text = "Description"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(16, 85)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(604, 345)
        Me.TabControl1.TabIndex = 84
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.comMaxRewardPeriod)
        Me.TabPage3.Controls.Add(Me.Label8)
        Me.TabPage3.Controls.Add(Me.txtMaxRewardPerVisit)
        Me.TabPage3.Controls.Add(Me.Label13)
        Me.TabPage3.Controls.Add(Me.txtMaxRewardsPerQty)
        Me.TabPage3.Controls.Add(Me.txtRewardValidDays)
        Me.TabPage3.Controls.Add(Me.Label10)
        Me.TabPage3.Controls.Add(Me.txtRewardActiveTo)
        Me.TabPage3.Controls.Add(Me.Label7)
        Me.TabPage3.Controls.Add(Me.txtRewardActiveFrom)
        Me.TabPage3.Controls.Add(Me.Label5)
        Me.TabPage3.Controls.Add(Me.txtMinSpendForReward)
        Me.TabPage3.Controls.Add(Me.Label4)
        Me.TabPage3.Controls.Add(Me.txtStampName)
        Me.TabPage3.Controls.Add(Me.Label3)
        Me.TabPage3.Controls.Add(Me.txtTotalStamps)
        Me.TabPage3.Controls.Add(Me.Label1)
        Me.TabPage3.Location = New System.Drawing.Point(4, 24)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(596, 317)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Details"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'txtMaxRewardPerVisit
        '
        Me.txtMaxRewardPerVisit.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMaxRewardPerVisit.Location = New System.Drawing.Point(168, 173)
        Me.txtMaxRewardPerVisit.LookFeel = CustomControl.InputBox.enumLookAndFeel.TorterelGrey
        Me.txtMaxRewardPerVisit.Name = "txtMaxRewardPerVisit"
        Me.txtMaxRewardPerVisit.PopupType = CustomControl.InputBox.MaskOptions.integer
        Me.txtMaxRewardPerVisit.Size = New System.Drawing.Size(135, 22)
        Me.txtMaxRewardPerVisit.TabIndex = 98
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(7, 173)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(155, 20)
        Me.Label13.TabIndex = 97
        Me.Label13.Text = "Max Reward Per Visit:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMaxRewardsPerQty
        '
        Me.txtMaxRewardsPerQty.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMaxRewardsPerQty.Location = New System.Drawing.Point(168, 145)
        Me.txtMaxRewardsPerQty.LookFeel = CustomControl.InputBox.enumLookAndFeel.TorterelGrey
        Me.txtMaxRewardsPerQty.Name = "txtMaxRewardsPerQty"
        Me.txtMaxRewardsPerQty.PopupType = CustomControl.InputBox.MaskOptions.integer
        Me.txtMaxRewardsPerQty.Size = New System.Drawing.Size(97, 22)
        Me.txtMaxRewardsPerQty.TabIndex = 96
        '
        'txtRewardValidDays
        '
        Me.txtRewardValidDays.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtRewardValidDays.Location = New System.Drawing.Point(167, 117)
        Me.txtRewardValidDays.LookFeel = CustomControl.InputBox.enumLookAndFeel.TorterelGrey
        Me.txtRewardValidDays.Name = "txtRewardValidDays"
        Me.txtRewardValidDays.PopupType = CustomControl.InputBox.MaskOptions.integer
        Me.txtRewardValidDays.Size = New System.Drawing.Size(135, 22)
        Me.txtRewardValidDays.TabIndex = 94
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(6, 117)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(155, 20)
        Me.Label10.TabIndex = 93
        Me.Label10.Text = "Rewards Valid For Days:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtRewardActiveTo
        '
        Me.txtRewardActiveTo.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtRewardActiveTo.DecimalPlaces = 2
        Me.txtRewardActiveTo.ISReadonly = True
        Me.txtRewardActiveTo.Location = New System.Drawing.Point(443, 90)
        Me.txtRewardActiveTo.LookFeel = CustomControl.InputBox.enumLookAndFeel.TorterelGrey
        Me.txtRewardActiveTo.Name = "txtRewardActiveTo"
        Me.txtRewardActiveTo.PopupType = CustomControl.InputBox.MaskOptions.DateTime
        Me.txtRewardActiveTo.Size = New System.Drawing.Size(135, 22)
        Me.txtRewardActiveTo.TabIndex = 88
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(321, 90)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(116, 20)
        Me.Label7.TabIndex = 87
        Me.Label7.Text = "Reward Active To:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtRewardActiveFrom
        '
        Me.txtRewardActiveFrom.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtRewardActiveFrom.DecimalPlaces = 2
        Me.txtRewardActiveFrom.ISReadonly = True
        Me.txtRewardActiveFrom.Location = New System.Drawing.Point(167, 90)
        Me.txtRewardActiveFrom.LookFeel = CustomControl.InputBox.enumLookAndFeel.TorterelGrey
        Me.txtRewardActiveFrom.Name = "txtRewardActiveFrom"
        Me.txtRewardActiveFrom.PopupType = CustomControl.InputBox.MaskOptions.DateTime
        Me.txtRewardActiveFrom.Size = New System.Drawing.Size(135, 22)
        Me.txtRewardActiveFrom.TabIndex = 86
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(6, 90)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(155, 20)
        Me.Label5.TabIndex = 85
        Me.Label5.Text = "Reward Active From:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMinSpendForReward
        '
        Me.txtMinSpendForReward.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMinSpendForReward.DecimalPlaces = 2
        Me.txtMinSpendForReward.Location = New System.Drawing.Point(167, 62)
        Me.txtMinSpendForReward.LookFeel = CustomControl.InputBox.enumLookAndFeel.TorterelGrey
        Me.txtMinSpendForReward.Name = "txtMinSpendForReward"
        Me.txtMinSpendForReward.PopupType = CustomControl.InputBox.MaskOptions.integer
        Me.txtMinSpendForReward.Size = New System.Drawing.Size(135, 22)
        Me.txtMinSpendForReward.TabIndex = 84
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(6, 62)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(155, 20)
        Me.Label4.TabIndex = 83
        Me.Label4.Text = "Min Spend For Reward:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStampName
        '
        Me.txtStampName.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtStampName.Location = New System.Drawing.Point(167, 34)
        Me.txtStampName.LookFeel = CustomControl.InputBox.enumLookAndFeel.TorterelGrey
        Me.txtStampName.Name = "txtStampName"
        Me.txtStampName.PopupType = CustomControl.InputBox.MaskOptions.text
        Me.txtStampName.Size = New System.Drawing.Size(206, 22)
        Me.txtStampName.TabIndex = 82
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(6, 34)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(155, 20)
        Me.Label3.TabIndex = 81
        Me.Label3.Text = "Stamp Name:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtTotalStamps
        '
        Me.txtTotalStamps.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtTotalStamps.Location = New System.Drawing.Point(167, 6)
        Me.txtTotalStamps.LookFeel = CustomControl.InputBox.enumLookAndFeel.TorterelGrey
        Me.txtTotalStamps.Name = "txtTotalStamps"
        Me.txtTotalStamps.PopupType = CustomControl.InputBox.MaskOptions.integer
        Me.txtTotalStamps.Size = New System.Drawing.Size(135, 22)
        Me.txtTotalStamps.TabIndex = 80
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(6, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(155, 20)
        Me.Label1.TabIndex = 79
        Me.Label1.Text = "Total Stamps:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.btnDeleteQualifyItem)
        Me.TabPage1.Controls.Add(Me.btnAddNewQualifyItem)
        Me.TabPage1.Controls.Add(Me.lstQualifyItems)
        Me.TabPage1.Controls.Add(Me.comQualifyMethod)
        Me.TabPage1.Controls.Add(Me.Label11)
        Me.TabPage1.Location = New System.Drawing.Point(4, 24)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(596, 317)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Qualify Items"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'btnDeleteQualifyItem
        '
        Me.btnDeleteQualifyItem.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteQualifyItem.ButtonTheme = CustomControl.fsButton.Themes.Red
        Me.btnDeleteQualifyItem.Location = New System.Drawing.Point(516, 279)
        Me.btnDeleteQualifyItem.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnDeleteQualifyItem.Name = "btnDeleteQualifyItem"
        Me.btnDeleteQualifyItem.Size = New System.Drawing.Size(73, 33)
        Me.btnDeleteQualifyItem.TabIndex = 101
        Me.btnDeleteQualifyItem.Text = "Delete"
        Me.btnDeleteQualifyItem.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnAddNewQualifyItem
        '
        Me.btnAddNewQualifyItem.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNewQualifyItem.ButtonTheme = CustomControl.fsButton.Themes.Red
        Me.btnAddNewQualifyItem.Location = New System.Drawing.Point(439, 279)
        Me.btnAddNewQualifyItem.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnAddNewQualifyItem.Name = "btnAddNewQualifyItem"
        Me.btnAddNewQualifyItem.Size = New System.Drawing.Size(71, 33)
        Me.btnAddNewQualifyItem.TabIndex = 100
        Me.btnAddNewQualifyItem.Text = "Add New"
        Me.btnAddNewQualifyItem.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'lstQualifyItems
        '
        Me.lstQualifyItems.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstQualifyItems.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstQualifyItems.FullRowSelect = True
        Me.lstQualifyItems.Location = New System.Drawing.Point(7, 31)
        Me.lstQualifyItems.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lstQualifyItems.MultiSelect = False
        Me.lstQualifyItems.Name = "lstQualifyItems"
        Me.lstQualifyItems.Size = New System.Drawing.Size(582, 244)
        Me.lstQualifyItems.TabIndex = 99
        Me.lstQualifyItems.UseCompatibleStateImageBehavior = False
        Me.lstQualifyItems.View = System.Windows.Forms.View.Details
        '
        'comQualifyMethod
        '
        Me.comQualifyMethod.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comQualifyMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comQualifyMethod.FormattingEnabled = True
        Me.comQualifyMethod.Location = New System.Drawing.Point(109, 5)
        Me.comQualifyMethod.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comQualifyMethod.Name = "comQualifyMethod"
        Me.comQualifyMethod.Size = New System.Drawing.Size(215, 22)
        Me.comQualifyMethod.TabIndex = 98
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(4, 6)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(98, 19)
        Me.Label11.TabIndex = 97
        Me.Label11.Text = "Qualify Method:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.btnDeleteReward)
        Me.TabPage2.Controls.Add(Me.btnAddReward)
        Me.TabPage2.Controls.Add(Me.lstRewards)
        Me.TabPage2.Location = New System.Drawing.Point(4, 24)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(596, 317)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Rewards"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'btnDeleteReward
        '
        Me.btnDeleteReward.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteReward.ButtonTheme = CustomControl.fsButton.Themes.Red
        Me.btnDeleteReward.Location = New System.Drawing.Point(516, 279)
        Me.btnDeleteReward.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnDeleteReward.Name = "btnDeleteReward"
        Me.btnDeleteReward.Size = New System.Drawing.Size(73, 33)
        Me.btnDeleteReward.TabIndex = 104
        Me.btnDeleteReward.Text = "Delete"
        Me.btnDeleteReward.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnAddReward
        '
        Me.btnAddReward.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddReward.ButtonTheme = CustomControl.fsButton.Themes.Red
        Me.btnAddReward.Location = New System.Drawing.Point(439, 279)
        Me.btnAddReward.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnAddReward.Name = "btnAddReward"
        Me.btnAddReward.Size = New System.Drawing.Size(71, 33)
        Me.btnAddReward.TabIndex = 103
        Me.btnAddReward.Text = "Add New"
        Me.btnAddReward.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'lstRewards
        '
        Me.lstRewards.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstRewards.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstRewards.FullRowSelect = True
        Me.lstRewards.Location = New System.Drawing.Point(6, 5)
        Me.lstRewards.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lstRewards.MultiSelect = False
        Me.lstRewards.Name = "lstRewards"
        Me.lstRewards.Size = New System.Drawing.Size(582, 270)
        Me.lstRewards.TabIndex = 102
        Me.lstRewards.UseCompatibleStateImageBehavior = False
        Me.lstRewards.View = System.Windows.Forms.View.Details
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(7, 145)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(155, 20)
        Me.Label8.TabIndex = 99
        Me.Label8.Text = "Max Reward:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comMaxRewardPeriod
        '
        Me.comMaxRewardPeriod.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comMaxRewardPeriod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comMaxRewardPeriod.FormattingEnabled = True
        Me.comMaxRewardPeriod.Location = New System.Drawing.Point(271, 145)
        Me.comMaxRewardPeriod.Name = "comMaxRewardPeriod"
        Me.comMaxRewardPeriod.Size = New System.Drawing.Size(135, 22)
        Me.comMaxRewardPeriod.TabIndex = 100
        '
        'frmLoyaltyStampCards
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(635, 485)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmLoyaltyStampCards"
        Me.OKButtonVisible = True
        Me.Title = "Sales Groups"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents txtRewardActiveTo As CustomControl.InputBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtRewardActiveFrom As CustomControl.InputBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtMinSpendForReward As CustomControl.InputBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtStampName As CustomControl.InputBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtTotalStamps As CustomControl.InputBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtRewardValidDays As CustomControl.InputBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents comQualifyMethod As CustomControl.ComboBoxEx
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents btnDeleteQualifyItem As CustomControl.fsButton
    Friend WithEvents btnAddNewQualifyItem As CustomControl.fsButton
    Friend WithEvents lstQualifyItems As System.Windows.Forms.ListView
    Friend WithEvents btnDeleteReward As CustomControl.fsButton
    Friend WithEvents btnAddReward As CustomControl.fsButton
    Friend WithEvents lstRewards As System.Windows.Forms.ListView
    Friend WithEvents txtMaxRewardsPerQty As CustomControl.InputBox
    Friend WithEvents txtMaxRewardPerVisit As CustomControl.InputBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents comMaxRewardPeriod As CustomControl.ComboBoxEx
End Class
