<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAdjustments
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
        Me.Label2 = New System.Windows.Forms.Label
        Me.comApplyMethod = New CustomControl.ComboBoxEx
        Me.Label8 = New System.Windows.Forms.Label
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage4 = New System.Windows.Forms.TabPage
        Me.txtMaxSubTotal = New CustomControl.InputBox
        Me.txtMinSubTotal = New CustomControl.InputBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.txtRewardMaxValue = New CustomControl.InputBox
        Me.txtRewardMinValue = New CustomControl.InputBox
        Me.txtRewardValue = New CustomControl.InputBox
        Me.lblRewardMinVal = New System.Windows.Forms.Label
        Me.lblRewardMaxVal = New System.Windows.Forms.Label
        Me.lblRewardValue = New System.Windows.Forms.Label
        Me.comRewardMethod = New CustomControl.ComboBoxEx
        Me.lblRewardMethod = New System.Windows.Forms.Label
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.btnEdit = New CustomControl.fsButton
        Me.btnMoveUp = New CustomControl.fsButton
        Me.btnMoveDown = New CustomControl.fsButton
        Me.btnDeleteDetail = New CustomControl.fsButton
        Me.btnAdd = New CustomControl.fsButton
        Me.lstWatches = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.btnDeleteTimeRestriction = New CustomControl.fsButton
        Me.btnAddNewTimeRestriction = New CustomControl.fsButton
        Me.lstTimeRestrictions = New System.Windows.Forms.ListView
        Me.TabPage9 = New System.Windows.Forms.TabPage
        Me.btnDeleteDateRestriction = New CustomControl.fsButton
        Me.btnAddNewDateRestriction = New CustomControl.fsButton
        Me.lstDateRestrictions = New System.Windows.Forms.ListView
        Me.TabPage5 = New System.Windows.Forms.TabPage
        Me.flgPrinterFlags = New CustomControl.FlagsControl
        Me.TabPage6 = New System.Windows.Forms.TabPage
        Me.dtDateFrom = New System.Windows.Forms.DateTimePicker
        Me.chkUseDates = New System.Windows.Forms.CheckBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.dtDateTo = New System.Windows.Forms.DateTimePicker
        Me.Label10 = New System.Windows.Forms.Label
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.flgAdjustments = New CustomControl.FlagsControl
        Me.TabPage7 = New System.Windows.Forms.TabPage
        Me.txtMaxAdjustmentQty = New CustomControl.InputBox
        Me.Label20 = New System.Windows.Forms.Label
        Me.comRoundMethod = New CustomControl.ComboBoxEx
        Me.Label19 = New System.Windows.Forms.Label
        Me.txtMaxCovers = New CustomControl.InputBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtReceiptDescription = New CustomControl.InputBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.txtValidationCode = New CustomControl.InputBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.comAdjustmentReason = New CustomControl.ComboBoxEx
        Me.Label14 = New System.Windows.Forms.Label
        Me.comApplysToTrack = New CustomControl.ComboBoxEx
        Me.Label12 = New System.Windows.Forms.Label
        Me.txtMinCovers = New CustomControl.InputBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.comLoyaltyScheme = New CustomControl.ComboBoxEx
        Me.Label7 = New System.Windows.Forms.Label
        Me.TabPage8 = New System.Windows.Forms.TabPage
        Me.flgAdjustments3 = New CustomControl.FlagsControl
        Me.TabPage10 = New System.Windows.Forms.TabPage
        Me.lstSeatingAreas = New CustomControl.RoundedListview
        Me.comRoomChargeCode = New CustomControl.ComboBoxEx
        Me.txtDescription = New CustomControl.InputBox
        Me.comDiscountUsing = New CustomControl.ComboBoxEx
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.comPriority = New CustomControl.ComboBoxEx
        Me.Label3 = New System.Windows.Forms.Label
        Me.comLinkedAdjustment = New CustomControl.ComboBoxEx
        Me.Label11 = New System.Windows.Forms.Label
        Me.chkDisabled = New System.Windows.Forms.CheckBox
        Me.TabControl1.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage9.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage7.SuspendLayout()
        Me.TabPage8.SuspendLayout()
        Me.TabPage10.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(13, 46)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(225, 23)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Adjustment No:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(244, 46)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(106, 24)
        Me.txtOffset.TabIndex = 76
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(13, 82)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(225, 26)
        Me.Label2.TabIndex = 82
        Me.Label2.Text = "Description:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comApplyMethod
        '
        Me.comApplyMethod.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comApplyMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comApplyMethod.FormattingEnabled = True
        Me.comApplyMethod.Location = New System.Drawing.Point(244, 110)
        Me.comApplyMethod.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.comApplyMethod.Name = "comApplyMethod"
        Me.comApplyMethod.Size = New System.Drawing.Size(305, 25)
        Me.comApplyMethod.TabIndex = 93
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(13, 109)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(225, 26)
        Me.Label8.TabIndex = 92
        Me.Label8.Text = "Apply Method:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage9)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Controls.Add(Me.TabPage6)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage7)
        Me.TabControl1.Controls.Add(Me.TabPage8)
        Me.TabControl1.Controls.Add(Me.TabPage10)
        Me.TabControl1.Location = New System.Drawing.Point(8, 253)
        Me.TabControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(783, 389)
        Me.TabControl1.TabIndex = 94
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.txtMaxSubTotal)
        Me.TabPage4.Controls.Add(Me.txtMinSubTotal)
        Me.TabPage4.Controls.Add(Me.Label17)
        Me.TabPage4.Controls.Add(Me.Label18)
        Me.TabPage4.Controls.Add(Me.txtRewardMaxValue)
        Me.TabPage4.Controls.Add(Me.txtRewardMinValue)
        Me.TabPage4.Controls.Add(Me.txtRewardValue)
        Me.TabPage4.Controls.Add(Me.lblRewardMinVal)
        Me.TabPage4.Controls.Add(Me.lblRewardMaxVal)
        Me.TabPage4.Controls.Add(Me.lblRewardValue)
        Me.TabPage4.Controls.Add(Me.comRewardMethod)
        Me.TabPage4.Controls.Add(Me.lblRewardMethod)
        Me.TabPage4.Location = New System.Drawing.Point(4, 27)
        Me.TabPage4.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(4)
        Me.TabPage4.Size = New System.Drawing.Size(775, 358)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Adjustment Reward"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'txtMaxSubTotal
        '
        Me.txtMaxSubTotal.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMaxSubTotal.DecimalPlaces = 2
        Me.txtMaxSubTotal.Location = New System.Drawing.Point(219, 167)
        Me.txtMaxSubTotal.LookFeel = CustomControl.InputBox.enumLookAndFeel.Numeric
        Me.txtMaxSubTotal.Margin = New System.Windows.Forms.Padding(4)
        Me.txtMaxSubTotal.Name = "txtMaxSubTotal"
        Me.txtMaxSubTotal.PopupType = CustomControl.InputBox.MaskOptions.decimal_maskonly
        Me.txtMaxSubTotal.Size = New System.Drawing.Size(153, 26)
        Me.txtMaxSubTotal.TabIndex = 131
        '
        'txtMinSubTotal
        '
        Me.txtMinSubTotal.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMinSubTotal.DecimalPlaces = 2
        Me.txtMinSubTotal.Location = New System.Drawing.Point(219, 140)
        Me.txtMinSubTotal.LookFeel = CustomControl.InputBox.enumLookAndFeel.Numeric
        Me.txtMinSubTotal.Margin = New System.Windows.Forms.Padding(4)
        Me.txtMinSubTotal.Name = "txtMinSubTotal"
        Me.txtMinSubTotal.PopupType = CustomControl.InputBox.MaskOptions.decimal_maskonly
        Me.txtMinSubTotal.Size = New System.Drawing.Size(153, 26)
        Me.txtMinSubTotal.TabIndex = 130
        '
        'Label17
        '
        Me.Label17.BackColor = System.Drawing.Color.Transparent
        Me.Label17.Location = New System.Drawing.Point(21, 140)
        Me.Label17.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(190, 26)
        Me.Label17.TabIndex = 129
        Me.Label17.Text = "Min SubTotal:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label18
        '
        Me.Label18.BackColor = System.Drawing.Color.Transparent
        Me.Label18.Location = New System.Drawing.Point(12, 167)
        Me.Label18.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(199, 26)
        Me.Label18.TabIndex = 128
        Me.Label18.Text = "Max SubTotal:"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtRewardMaxValue
        '
        Me.txtRewardMaxValue.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtRewardMaxValue.DecimalPlaces = 2
        Me.txtRewardMaxValue.Location = New System.Drawing.Point(219, 97)
        Me.txtRewardMaxValue.LookFeel = CustomControl.InputBox.enumLookAndFeel.Numeric
        Me.txtRewardMaxValue.Margin = New System.Windows.Forms.Padding(4)
        Me.txtRewardMaxValue.Name = "txtRewardMaxValue"
        Me.txtRewardMaxValue.PopupType = CustomControl.InputBox.MaskOptions.decimal_maskonly
        Me.txtRewardMaxValue.Size = New System.Drawing.Size(153, 26)
        Me.txtRewardMaxValue.TabIndex = 127
        '
        'txtRewardMinValue
        '
        Me.txtRewardMinValue.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtRewardMinValue.DecimalPlaces = 2
        Me.txtRewardMinValue.Location = New System.Drawing.Point(219, 71)
        Me.txtRewardMinValue.LookFeel = CustomControl.InputBox.enumLookAndFeel.Numeric
        Me.txtRewardMinValue.Margin = New System.Windows.Forms.Padding(4)
        Me.txtRewardMinValue.Name = "txtRewardMinValue"
        Me.txtRewardMinValue.PopupType = CustomControl.InputBox.MaskOptions.decimal_maskonly
        Me.txtRewardMinValue.Size = New System.Drawing.Size(153, 26)
        Me.txtRewardMinValue.TabIndex = 126
        '
        'txtRewardValue
        '
        Me.txtRewardValue.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtRewardValue.DecimalPlaces = 2
        Me.txtRewardValue.Location = New System.Drawing.Point(219, 44)
        Me.txtRewardValue.LookFeel = CustomControl.InputBox.enumLookAndFeel.Numeric
        Me.txtRewardValue.Margin = New System.Windows.Forms.Padding(4)
        Me.txtRewardValue.Name = "txtRewardValue"
        Me.txtRewardValue.PopupType = CustomControl.InputBox.MaskOptions.decimal_maskonly
        Me.txtRewardValue.Size = New System.Drawing.Size(153, 26)
        Me.txtRewardValue.TabIndex = 125
        '
        'lblRewardMinVal
        '
        Me.lblRewardMinVal.BackColor = System.Drawing.Color.Transparent
        Me.lblRewardMinVal.Location = New System.Drawing.Point(21, 71)
        Me.lblRewardMinVal.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblRewardMinVal.Name = "lblRewardMinVal"
        Me.lblRewardMinVal.Size = New System.Drawing.Size(190, 26)
        Me.lblRewardMinVal.TabIndex = 121
        Me.lblRewardMinVal.Text = "Reward Min Value:"
        Me.lblRewardMinVal.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblRewardMaxVal
        '
        Me.lblRewardMaxVal.BackColor = System.Drawing.Color.Transparent
        Me.lblRewardMaxVal.Location = New System.Drawing.Point(12, 97)
        Me.lblRewardMaxVal.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblRewardMaxVal.Name = "lblRewardMaxVal"
        Me.lblRewardMaxVal.Size = New System.Drawing.Size(199, 26)
        Me.lblRewardMaxVal.TabIndex = 120
        Me.lblRewardMaxVal.Text = "Reward Max Value:"
        Me.lblRewardMaxVal.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblRewardValue
        '
        Me.lblRewardValue.BackColor = System.Drawing.Color.Transparent
        Me.lblRewardValue.Location = New System.Drawing.Point(15, 44)
        Me.lblRewardValue.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblRewardValue.Name = "lblRewardValue"
        Me.lblRewardValue.Size = New System.Drawing.Size(195, 26)
        Me.lblRewardValue.TabIndex = 119
        Me.lblRewardValue.Text = "Reward Value:"
        Me.lblRewardValue.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comRewardMethod
        '
        Me.comRewardMethod.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comRewardMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comRewardMethod.FormattingEnabled = True
        Me.comRewardMethod.Location = New System.Drawing.Point(219, 18)
        Me.comRewardMethod.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.comRewardMethod.Name = "comRewardMethod"
        Me.comRewardMethod.Size = New System.Drawing.Size(260, 25)
        Me.comRewardMethod.TabIndex = 118
        '
        'lblRewardMethod
        '
        Me.lblRewardMethod.BackColor = System.Drawing.Color.Transparent
        Me.lblRewardMethod.Location = New System.Drawing.Point(21, 18)
        Me.lblRewardMethod.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblRewardMethod.Name = "lblRewardMethod"
        Me.lblRewardMethod.Size = New System.Drawing.Size(190, 26)
        Me.lblRewardMethod.TabIndex = 117
        Me.lblRewardMethod.Text = "Reward Method:"
        Me.lblRewardMethod.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.btnEdit)
        Me.TabPage1.Controls.Add(Me.btnMoveUp)
        Me.TabPage1.Controls.Add(Me.btnMoveDown)
        Me.TabPage1.Controls.Add(Me.btnDeleteDetail)
        Me.TabPage1.Controls.Add(Me.btnAdd)
        Me.TabPage1.Controls.Add(Me.lstWatches)
        Me.TabPage1.Location = New System.Drawing.Point(4, 27)
        Me.TabPage1.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(4)
        Me.TabPage1.Size = New System.Drawing.Size(775, 358)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Requirements"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'btnEdit
        '
        Me.btnEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEdit.ButtonTheme = CustomControl.fsButton.Themes.Flat
        Me.btnEdit.Location = New System.Drawing.Point(417, 287)
        Me.btnEdit.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.Size = New System.Drawing.Size(111, 36)
        Me.btnEdit.TabIndex = 86
        Me.btnEdit.Text = "Edit"
        Me.btnEdit.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnMoveUp
        '
        Me.btnMoveUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnMoveUp.ButtonTheme = CustomControl.fsButton.Themes.Flat
        Me.btnMoveUp.Location = New System.Drawing.Point(8, 288)
        Me.btnMoveUp.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnMoveUp.Name = "btnMoveUp"
        Me.btnMoveUp.Size = New System.Drawing.Size(111, 36)
        Me.btnMoveUp.TabIndex = 85
        Me.btnMoveUp.Text = "Move Up"
        Me.btnMoveUp.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnMoveDown
        '
        Me.btnMoveDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnMoveDown.ButtonTheme = CustomControl.fsButton.Themes.Flat
        Me.btnMoveDown.Location = New System.Drawing.Point(125, 287)
        Me.btnMoveDown.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnMoveDown.Name = "btnMoveDown"
        Me.btnMoveDown.Size = New System.Drawing.Size(111, 36)
        Me.btnMoveDown.TabIndex = 83
        Me.btnMoveDown.Text = "Move Down"
        Me.btnMoveDown.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnDeleteDetail
        '
        Me.btnDeleteDetail.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteDetail.ButtonTheme = CustomControl.fsButton.Themes.Flat
        Me.btnDeleteDetail.Location = New System.Drawing.Point(650, 287)
        Me.btnDeleteDetail.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnDeleteDetail.Name = "btnDeleteDetail"
        Me.btnDeleteDetail.Size = New System.Drawing.Size(111, 36)
        Me.btnDeleteDetail.TabIndex = 84
        Me.btnDeleteDetail.Text = "Delete"
        Me.btnDeleteDetail.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnAdd
        '
        Me.btnAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAdd.ButtonTheme = CustomControl.fsButton.Themes.Flat
        Me.btnAdd.Location = New System.Drawing.Point(535, 287)
        Me.btnAdd.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(111, 36)
        Me.btnAdd.StickyKey = True
        Me.btnAdd.TabIndex = 82
        Me.btnAdd.Text = "Add New"
        Me.btnAdd.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'lstWatches
        '
        Me.lstWatches.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstWatches.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4})
        Me.lstWatches.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstWatches.FullRowSelect = True
        Me.lstWatches.Location = New System.Drawing.Point(8, 6)
        Me.lstWatches.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.lstWatches.MultiSelect = False
        Me.lstWatches.Name = "lstWatches"
        Me.lstWatches.Size = New System.Drawing.Size(759, 273)
        Me.lstWatches.TabIndex = 78
        Me.lstWatches.UseCompatibleStateImageBehavior = False
        Me.lstWatches.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Description"
        Me.ColumnHeader1.Width = 131
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Adjustment Group"
        Me.ColumnHeader2.Width = 150
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Requirement Method"
        Me.ColumnHeader3.Width = 170
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Adjustment"
        Me.ColumnHeader4.Width = 170
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.btnDeleteTimeRestriction)
        Me.TabPage3.Controls.Add(Me.btnAddNewTimeRestriction)
        Me.TabPage3.Controls.Add(Me.lstTimeRestrictions)
        Me.TabPage3.Location = New System.Drawing.Point(4, 27)
        Me.TabPage3.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(775, 358)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Time Restrictions"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'btnDeleteTimeRestriction
        '
        Me.btnDeleteTimeRestriction.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteTimeRestriction.ButtonTheme = CustomControl.fsButton.Themes.Flat
        Me.btnDeleteTimeRestriction.Location = New System.Drawing.Point(658, 283)
        Me.btnDeleteTimeRestriction.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnDeleteTimeRestriction.Name = "btnDeleteTimeRestriction"
        Me.btnDeleteTimeRestriction.Size = New System.Drawing.Size(113, 36)
        Me.btnDeleteTimeRestriction.TabIndex = 86
        Me.btnDeleteTimeRestriction.Text = "Delete"
        Me.btnDeleteTimeRestriction.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnAddNewTimeRestriction
        '
        Me.btnAddNewTimeRestriction.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNewTimeRestriction.ButtonTheme = CustomControl.fsButton.Themes.Flat
        Me.btnAddNewTimeRestriction.Location = New System.Drawing.Point(540, 283)
        Me.btnAddNewTimeRestriction.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnAddNewTimeRestriction.Name = "btnAddNewTimeRestriction"
        Me.btnAddNewTimeRestriction.Size = New System.Drawing.Size(111, 36)
        Me.btnAddNewTimeRestriction.TabIndex = 85
        Me.btnAddNewTimeRestriction.Text = "Add New"
        Me.btnAddNewTimeRestriction.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'lstTimeRestrictions
        '
        Me.lstTimeRestrictions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstTimeRestrictions.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstTimeRestrictions.FullRowSelect = True
        Me.lstTimeRestrictions.Location = New System.Drawing.Point(8, 6)
        Me.lstTimeRestrictions.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.lstTimeRestrictions.MultiSelect = False
        Me.lstTimeRestrictions.Name = "lstTimeRestrictions"
        Me.lstTimeRestrictions.Size = New System.Drawing.Size(763, 273)
        Me.lstTimeRestrictions.TabIndex = 79
        Me.lstTimeRestrictions.UseCompatibleStateImageBehavior = False
        Me.lstTimeRestrictions.View = System.Windows.Forms.View.Details
        '
        'TabPage9
        '
        Me.TabPage9.Controls.Add(Me.btnDeleteDateRestriction)
        Me.TabPage9.Controls.Add(Me.btnAddNewDateRestriction)
        Me.TabPage9.Controls.Add(Me.lstDateRestrictions)
        Me.TabPage9.Location = New System.Drawing.Point(4, 27)
        Me.TabPage9.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage9.Name = "TabPage9"
        Me.TabPage9.Size = New System.Drawing.Size(775, 358)
        Me.TabPage9.TabIndex = 8
        Me.TabPage9.Text = "Date Restrictions"
        Me.TabPage9.UseVisualStyleBackColor = True
        '
        'btnDeleteDateRestriction
        '
        Me.btnDeleteDateRestriction.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteDateRestriction.ButtonTheme = CustomControl.fsButton.Themes.Flat
        Me.btnDeleteDateRestriction.Location = New System.Drawing.Point(658, 275)
        Me.btnDeleteDateRestriction.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnDeleteDateRestriction.Name = "btnDeleteDateRestriction"
        Me.btnDeleteDateRestriction.Size = New System.Drawing.Size(113, 36)
        Me.btnDeleteDateRestriction.TabIndex = 89
        Me.btnDeleteDateRestriction.Text = "Delete"
        Me.btnDeleteDateRestriction.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnAddNewDateRestriction
        '
        Me.btnAddNewDateRestriction.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNewDateRestriction.ButtonTheme = CustomControl.fsButton.Themes.Flat
        Me.btnAddNewDateRestriction.Location = New System.Drawing.Point(540, 275)
        Me.btnAddNewDateRestriction.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnAddNewDateRestriction.Name = "btnAddNewDateRestriction"
        Me.btnAddNewDateRestriction.Size = New System.Drawing.Size(111, 36)
        Me.btnAddNewDateRestriction.TabIndex = 88
        Me.btnAddNewDateRestriction.Text = "Add New"
        Me.btnAddNewDateRestriction.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'lstDateRestrictions
        '
        Me.lstDateRestrictions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstDateRestrictions.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstDateRestrictions.FullRowSelect = True
        Me.lstDateRestrictions.Location = New System.Drawing.Point(6, 6)
        Me.lstDateRestrictions.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.lstDateRestrictions.MultiSelect = False
        Me.lstDateRestrictions.Name = "lstDateRestrictions"
        Me.lstDateRestrictions.Size = New System.Drawing.Size(765, 265)
        Me.lstDateRestrictions.TabIndex = 87
        Me.lstDateRestrictions.UseCompatibleStateImageBehavior = False
        Me.lstDateRestrictions.View = System.Windows.Forms.View.Details
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.flgPrinterFlags)
        Me.TabPage5.Location = New System.Drawing.Point(4, 27)
        Me.TabPage5.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(775, 358)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Printer Flags"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'flgPrinterFlags
        '
        Me.flgPrinterFlags.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.flgPrinterFlags.Flag = CType(0, Long)
        Me.flgPrinterFlags.Location = New System.Drawing.Point(6, 7)
        Me.flgPrinterFlags.Margin = New System.Windows.Forms.Padding(4)
        Me.flgPrinterFlags.Name = "flgPrinterFlags"
        Me.flgPrinterFlags.SingleColMode = False
        Me.flgPrinterFlags.Size = New System.Drawing.Size(765, 328)
        Me.flgPrinterFlags.TabIndex = 1
        '
        'TabPage6
        '
        Me.TabPage6.Controls.Add(Me.dtDateFrom)
        Me.TabPage6.Controls.Add(Me.chkUseDates)
        Me.TabPage6.Controls.Add(Me.Label9)
        Me.TabPage6.Controls.Add(Me.dtDateTo)
        Me.TabPage6.Controls.Add(Me.Label10)
        Me.TabPage6.Location = New System.Drawing.Point(4, 27)
        Me.TabPage6.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Size = New System.Drawing.Size(775, 358)
        Me.TabPage6.TabIndex = 5
        Me.TabPage6.Text = "Dates"
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'dtDateFrom
        '
        Me.dtDateFrom.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtDateFrom.Location = New System.Drawing.Point(127, 73)
        Me.dtDateFrom.Margin = New System.Windows.Forms.Padding(4)
        Me.dtDateFrom.Name = "dtDateFrom"
        Me.dtDateFrom.Size = New System.Drawing.Size(199, 24)
        Me.dtDateFrom.TabIndex = 111
        '
        'chkUseDates
        '
        Me.chkUseDates.AutoSize = True
        Me.chkUseDates.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkUseDates.Location = New System.Drawing.Point(28, 25)
        Me.chkUseDates.Margin = New System.Windows.Forms.Padding(4)
        Me.chkUseDates.Name = "chkUseDates"
        Me.chkUseDates.Size = New System.Drawing.Size(104, 22)
        Me.chkUseDates.TabIndex = 110
        Me.chkUseDates.Text = "Use Dates:"
        Me.chkUseDates.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkUseDates.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(23, 73)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(96, 24)
        Me.Label9.TabIndex = 112
        Me.Label9.Text = "Date From:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'dtDateTo
        '
        Me.dtDateTo.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtDateTo.Location = New System.Drawing.Point(127, 106)
        Me.dtDateTo.Margin = New System.Windows.Forms.Padding(4)
        Me.dtDateTo.Name = "dtDateTo"
        Me.dtDateTo.Size = New System.Drawing.Size(199, 24)
        Me.dtDateTo.TabIndex = 113
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(19, 106)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(100, 24)
        Me.Label10.TabIndex = 114
        Me.Label10.Text = "Date To:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.flgAdjustments)
        Me.TabPage2.Location = New System.Drawing.Point(4, 27)
        Me.TabPage2.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(4)
        Me.TabPage2.Size = New System.Drawing.Size(775, 358)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Flags 1"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'flgAdjustments
        '
        Me.flgAdjustments.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.flgAdjustments.Flag = CType(0, Long)
        Me.flgAdjustments.Location = New System.Drawing.Point(6, 7)
        Me.flgAdjustments.Margin = New System.Windows.Forms.Padding(4)
        Me.flgAdjustments.Name = "flgAdjustments"
        Me.flgAdjustments.SingleColMode = False
        Me.flgAdjustments.Size = New System.Drawing.Size(694, 242)
        Me.flgAdjustments.TabIndex = 0
        '
        'TabPage7
        '
        Me.TabPage7.Controls.Add(Me.txtMaxAdjustmentQty)
        Me.TabPage7.Controls.Add(Me.Label20)
        Me.TabPage7.Controls.Add(Me.comRoundMethod)
        Me.TabPage7.Controls.Add(Me.Label19)
        Me.TabPage7.Controls.Add(Me.txtMaxCovers)
        Me.TabPage7.Controls.Add(Me.Label1)
        Me.TabPage7.Controls.Add(Me.txtReceiptDescription)
        Me.TabPage7.Controls.Add(Me.Label16)
        Me.TabPage7.Controls.Add(Me.txtValidationCode)
        Me.TabPage7.Controls.Add(Me.Label15)
        Me.TabPage7.Controls.Add(Me.comAdjustmentReason)
        Me.TabPage7.Controls.Add(Me.Label14)
        Me.TabPage7.Controls.Add(Me.comApplysToTrack)
        Me.TabPage7.Controls.Add(Me.Label12)
        Me.TabPage7.Controls.Add(Me.txtMinCovers)
        Me.TabPage7.Controls.Add(Me.Label13)
        Me.TabPage7.Controls.Add(Me.comLoyaltyScheme)
        Me.TabPage7.Controls.Add(Me.Label7)
        Me.TabPage7.Location = New System.Drawing.Point(4, 27)
        Me.TabPage7.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.Size = New System.Drawing.Size(775, 358)
        Me.TabPage7.TabIndex = 6
        Me.TabPage7.Text = "Flags 2"
        Me.TabPage7.UseVisualStyleBackColor = True
        '
        'txtMaxAdjustmentQty
        '
        Me.txtMaxAdjustmentQty.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMaxAdjustmentQty.Location = New System.Drawing.Point(248, 275)
        Me.txtMaxAdjustmentQty.LookFeel = CustomControl.InputBox.enumLookAndFeel.Numeric
        Me.txtMaxAdjustmentQty.Margin = New System.Windows.Forms.Padding(4)
        Me.txtMaxAdjustmentQty.Name = "txtMaxAdjustmentQty"
        Me.txtMaxAdjustmentQty.PopupType = CustomControl.InputBox.MaskOptions.decimal_maskonly
        Me.txtMaxAdjustmentQty.Size = New System.Drawing.Size(153, 26)
        Me.txtMaxAdjustmentQty.TabIndex = 134
        '
        'Label20
        '
        Me.Label20.BackColor = System.Drawing.Color.Transparent
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(18, 275)
        Me.Label20.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(222, 26)
        Me.Label20.TabIndex = 133
        Me.Label20.Text = "Max Adjustment Qty:"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comRoundMethod
        '
        Me.comRoundMethod.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comRoundMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comRoundMethod.FormattingEnabled = True
        Me.comRoundMethod.Location = New System.Drawing.Point(248, 241)
        Me.comRoundMethod.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.comRoundMethod.Name = "comRoundMethod"
        Me.comRoundMethod.Size = New System.Drawing.Size(408, 25)
        Me.comRoundMethod.TabIndex = 132
        '
        'Label19
        '
        Me.Label19.BackColor = System.Drawing.Color.Transparent
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(18, 241)
        Me.Label19.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(222, 24)
        Me.Label19.TabIndex = 131
        Me.Label19.Text = "Round Method:"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMaxCovers
        '
        Me.txtMaxCovers.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMaxCovers.Location = New System.Drawing.Point(248, 78)
        Me.txtMaxCovers.LookFeel = CustomControl.InputBox.enumLookAndFeel.Numeric
        Me.txtMaxCovers.Margin = New System.Windows.Forms.Padding(4)
        Me.txtMaxCovers.MaxLength = 3
        Me.txtMaxCovers.Name = "txtMaxCovers"
        Me.txtMaxCovers.PopupType = CustomControl.InputBox.MaskOptions.decimal_maskonly
        Me.txtMaxCovers.Size = New System.Drawing.Size(158, 26)
        Me.txtMaxCovers.TabIndex = 130
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(18, 77)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(222, 26)
        Me.Label1.TabIndex = 129
        Me.Label1.Text = "Max Covers:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtReceiptDescription
        '
        Me.txtReceiptDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtReceiptDescription.Location = New System.Drawing.Point(248, 209)
        Me.txtReceiptDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.Numeric
        Me.txtReceiptDescription.Margin = New System.Windows.Forms.Padding(4)
        Me.txtReceiptDescription.MaxLength = 40
        Me.txtReceiptDescription.Name = "txtReceiptDescription"
        Me.txtReceiptDescription.PopupType = CustomControl.InputBox.MaskOptions.alphanumeric_maskonly
        Me.txtReceiptDescription.Size = New System.Drawing.Size(409, 26)
        Me.txtReceiptDescription.TabIndex = 128
        '
        'Label16
        '
        Me.Label16.BackColor = System.Drawing.Color.Transparent
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(18, 208)
        Me.Label16.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(222, 26)
        Me.Label16.TabIndex = 127
        Me.Label16.Text = "Receipt Description:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtValidationCode
        '
        Me.txtValidationCode.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtValidationCode.Location = New System.Drawing.Point(248, 175)
        Me.txtValidationCode.LookFeel = CustomControl.InputBox.enumLookAndFeel.Numeric
        Me.txtValidationCode.Margin = New System.Windows.Forms.Padding(4)
        Me.txtValidationCode.MaxLength = 30
        Me.txtValidationCode.Name = "txtValidationCode"
        Me.txtValidationCode.PopupType = CustomControl.InputBox.MaskOptions.alphanumeric_maskonly
        Me.txtValidationCode.Size = New System.Drawing.Size(409, 26)
        Me.txtValidationCode.TabIndex = 126
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.Color.Transparent
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(18, 174)
        Me.Label15.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(222, 26)
        Me.Label15.TabIndex = 125
        Me.Label15.Text = "Verification Code:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comAdjustmentReason
        '
        Me.comAdjustmentReason.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comAdjustmentReason.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comAdjustmentReason.FormattingEnabled = True
        Me.comAdjustmentReason.Location = New System.Drawing.Point(248, 143)
        Me.comAdjustmentReason.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.comAdjustmentReason.Name = "comAdjustmentReason"
        Me.comAdjustmentReason.Size = New System.Drawing.Size(297, 25)
        Me.comAdjustmentReason.TabIndex = 124
        '
        'Label14
        '
        Me.Label14.BackColor = System.Drawing.Color.Transparent
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(18, 143)
        Me.Label14.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(222, 24)
        Me.Label14.TabIndex = 123
        Me.Label14.Text = "Adjustment Reason:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comApplysToTrack
        '
        Me.comApplysToTrack.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comApplysToTrack.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comApplysToTrack.FormattingEnabled = True
        Me.comApplysToTrack.Location = New System.Drawing.Point(248, 16)
        Me.comApplysToTrack.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.comApplysToTrack.Name = "comApplysToTrack"
        Me.comApplysToTrack.Size = New System.Drawing.Size(408, 25)
        Me.comApplysToTrack.TabIndex = 118
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(18, 16)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(222, 24)
        Me.Label12.TabIndex = 117
        Me.Label12.Text = "Applies To Type:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMinCovers
        '
        Me.txtMinCovers.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMinCovers.Location = New System.Drawing.Point(248, 48)
        Me.txtMinCovers.LookFeel = CustomControl.InputBox.enumLookAndFeel.Numeric
        Me.txtMinCovers.Margin = New System.Windows.Forms.Padding(4)
        Me.txtMinCovers.MaxLength = 3
        Me.txtMinCovers.Name = "txtMinCovers"
        Me.txtMinCovers.PopupType = CustomControl.InputBox.MaskOptions.decimal_maskonly
        Me.txtMinCovers.Size = New System.Drawing.Size(158, 26)
        Me.txtMinCovers.TabIndex = 120
        '
        'Label13
        '
        Me.Label13.BackColor = System.Drawing.Color.Transparent
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(18, 47)
        Me.Label13.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(222, 26)
        Me.Label13.TabIndex = 119
        Me.Label13.Text = "Min Covers:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comLoyaltyScheme
        '
        Me.comLoyaltyScheme.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comLoyaltyScheme.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comLoyaltyScheme.FormattingEnabled = True
        Me.comLoyaltyScheme.Location = New System.Drawing.Point(248, 112)
        Me.comLoyaltyScheme.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.comLoyaltyScheme.Name = "comLoyaltyScheme"
        Me.comLoyaltyScheme.Size = New System.Drawing.Size(297, 25)
        Me.comLoyaltyScheme.TabIndex = 122
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(18, 112)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(222, 24)
        Me.Label7.TabIndex = 121
        Me.Label7.Text = "Trigger On Loyalty Scheme:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage8
        '
        Me.TabPage8.Controls.Add(Me.flgAdjustments3)
        Me.TabPage8.Location = New System.Drawing.Point(4, 27)
        Me.TabPage8.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.Size = New System.Drawing.Size(775, 358)
        Me.TabPage8.TabIndex = 7
        Me.TabPage8.Text = "Flags 3"
        Me.TabPage8.UseVisualStyleBackColor = True
        '
        'flgAdjustments3
        '
        Me.flgAdjustments3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.flgAdjustments3.Flag = CType(0, Long)
        Me.flgAdjustments3.Location = New System.Drawing.Point(6, 7)
        Me.flgAdjustments3.Margin = New System.Windows.Forms.Padding(4)
        Me.flgAdjustments3.Name = "flgAdjustments3"
        Me.flgAdjustments3.SingleColMode = False
        Me.flgAdjustments3.Size = New System.Drawing.Size(765, 338)
        Me.flgAdjustments3.TabIndex = 1
        '
        'TabPage10
        '
        Me.TabPage10.Controls.Add(Me.lstSeatingAreas)
        Me.TabPage10.Location = New System.Drawing.Point(4, 27)
        Me.TabPage10.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage10.Name = "TabPage10"
        Me.TabPage10.Size = New System.Drawing.Size(775, 358)
        Me.TabPage10.TabIndex = 9
        Me.TabPage10.Text = "Seating Areas"
        Me.TabPage10.UseVisualStyleBackColor = True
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
        Me.lstSeatingAreas.ButtonTheme = CustomControl.fsButton.Themes.Flat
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
        Me.lstSeatingAreas.Location = New System.Drawing.Point(12, 8)
        Me.lstSeatingAreas.Margin = New System.Windows.Forms.Padding(4)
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
        Me.lstSeatingAreas.Size = New System.Drawing.Size(747, 333)
        Me.lstSeatingAreas.TabIndex = 93
        Me.lstSeatingAreas.Text = "RoundedListview1"
        Me.lstSeatingAreas.TopIndex = CType(0, Long)
        Me.lstSeatingAreas.UseFilteredSearch = False
        Me.lstSeatingAreas.WantGraphicToggle = False
        '
        'comRoomChargeCode
        '
        Me.comRoomChargeCode.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comRoomChargeCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comRoomChargeCode.FormattingEnabled = True
        Me.comRoomChargeCode.Location = New System.Drawing.Point(244, 138)
        Me.comRoomChargeCode.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.comRoomChargeCode.Name = "comRoomChargeCode"
        Me.comRoomChargeCode.Size = New System.Drawing.Size(305, 25)
        Me.comRoomChargeCode.TabIndex = 96
        '
        'txtDescription
        '
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.Location = New System.Drawing.Point(244, 82)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.Numeric
        Me.txtDescription.Margin = New System.Windows.Forms.Padding(4)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.alphanumeric_maskonly
        Me.txtDescription.Size = New System.Drawing.Size(306, 26)
        Me.txtDescription.TabIndex = 103
        '
        'comDiscountUsing
        '
        Me.comDiscountUsing.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comDiscountUsing.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comDiscountUsing.FormattingEnabled = True
        Me.comDiscountUsing.Location = New System.Drawing.Point(244, 166)
        Me.comDiscountUsing.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.comDiscountUsing.Name = "comDiscountUsing"
        Me.comDiscountUsing.Size = New System.Drawing.Size(305, 25)
        Me.comDiscountUsing.TabIndex = 105
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(13, 164)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(225, 26)
        Me.Label4.TabIndex = 104
        Me.Label4.Text = "Discount Using:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(13, 194)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(225, 24)
        Me.Label5.TabIndex = 107
        Me.Label5.Text = "Priority:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comPriority
        '
        Me.comPriority.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comPriority.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comPriority.FormattingEnabled = True
        Me.comPriority.Location = New System.Drawing.Point(244, 193)
        Me.comPriority.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.comPriority.Name = "comPriority"
        Me.comPriority.Size = New System.Drawing.Size(305, 25)
        Me.comPriority.TabIndex = 108
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(13, 137)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(225, 26)
        Me.Label3.TabIndex = 95
        Me.Label3.Text = "Room Charge Code:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comLinkedAdjustment
        '
        Me.comLinkedAdjustment.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comLinkedAdjustment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comLinkedAdjustment.FormattingEnabled = True
        Me.comLinkedAdjustment.Location = New System.Drawing.Point(244, 221)
        Me.comLinkedAdjustment.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.comLinkedAdjustment.Name = "comLinkedAdjustment"
        Me.comLinkedAdjustment.Size = New System.Drawing.Size(305, 25)
        Me.comLinkedAdjustment.TabIndex = 116
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.Color.Transparent
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(13, 221)
        Me.Label11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(225, 24)
        Me.Label11.TabIndex = 115
        Me.Label11.Text = "Linked Adjustment:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkDisabled
        '
        Me.chkDisabled.AutoSize = True
        Me.chkDisabled.Location = New System.Drawing.Point(571, 82)
        Me.chkDisabled.Margin = New System.Windows.Forms.Padding(4)
        Me.chkDisabled.Name = "chkDisabled"
        Me.chkDisabled.Size = New System.Drawing.Size(164, 22)
        Me.chkDisabled.TabIndex = 117
        Me.chkDisabled.Text = "Adjustment Disabled"
        Me.chkDisabled.UseVisualStyleBackColor = True
        '
        'frmAdjustments
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(800, 700)
        Me.Controls.Add(Me.chkDisabled)
        Me.Controls.Add(Me.comLinkedAdjustment)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.comPriority)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.comDiscountUsing)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.comRoomChargeCode)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.comApplyMethod)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "frmAdjustments"
        Me.OKButtonVisible = True
        Me.Title = "Adjustments"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.Label8, 0)
        Me.Controls.SetChildIndex(Me.comApplyMethod, 0)
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.comRoomChargeCode, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.comDiscountUsing, 0)
        Me.Controls.SetChildIndex(Me.Label5, 0)
        Me.Controls.SetChildIndex(Me.comPriority, 0)
        Me.Controls.SetChildIndex(Me.Label11, 0)
        Me.Controls.SetChildIndex(Me.comLinkedAdjustment, 0)
        Me.Controls.SetChildIndex(Me.chkDisabled, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage9.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage6.ResumeLayout(False)
        Me.TabPage6.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage7.ResumeLayout(False)
        Me.TabPage8.ResumeLayout(False)
        Me.TabPage10.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents comApplyMethod As CustomControl.ComboBoxEx
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents btnMoveUp As CustomControl.fsButton
    Friend WithEvents btnMoveDown As CustomControl.fsButton
    Friend WithEvents btnDeleteDetail As CustomControl.fsButton
    Friend WithEvents btnAdd As CustomControl.fsButton
    Friend WithEvents lstWatches As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents flgAdjustments As CustomControl.FlagsControl
    Friend WithEvents comRoomChargeCode As CustomControl.ComboBoxEx
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents btnDeleteTimeRestriction As CustomControl.fsButton
    Friend WithEvents btnAddNewTimeRestriction As CustomControl.fsButton
    Friend WithEvents lstTimeRestrictions As System.Windows.Forms.ListView
    Friend WithEvents btnEdit As CustomControl.fsButton
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents txtRewardMaxValue As CustomControl.InputBox
    Friend WithEvents txtRewardMinValue As CustomControl.InputBox
    Friend WithEvents txtRewardValue As CustomControl.InputBox
    Friend WithEvents lblRewardMinVal As System.Windows.Forms.Label
    Friend WithEvents lblRewardMaxVal As System.Windows.Forms.Label
    Friend WithEvents lblRewardValue As System.Windows.Forms.Label
    Friend WithEvents comRewardMethod As CustomControl.ComboBoxEx
    Friend WithEvents lblRewardMethod As System.Windows.Forms.Label
    Friend WithEvents comDiscountUsing As CustomControl.ComboBoxEx
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents comPriority As CustomControl.ComboBoxEx
    Friend WithEvents chkUseDates As System.Windows.Forms.CheckBox
    Friend WithEvents dtDateFrom As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents dtDateTo As System.Windows.Forms.DateTimePicker
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents flgPrinterFlags As CustomControl.FlagsControl
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents comLinkedAdjustment As CustomControl.ComboBoxEx
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents comApplysToTrack As CustomControl.ComboBoxEx
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtMinCovers As CustomControl.InputBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    Friend WithEvents comLoyaltyScheme As CustomControl.ComboBoxEx
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TabPage7 As System.Windows.Forms.TabPage
    Friend WithEvents comAdjustmentReason As CustomControl.ComboBoxEx
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtValidationCode As CustomControl.InputBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents txtReceiptDescription As CustomControl.InputBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents TabPage8 As System.Windows.Forms.TabPage
    Friend WithEvents flgAdjustments3 As CustomControl.FlagsControl
    Friend WithEvents txtMaxSubTotal As CustomControl.InputBox
    Friend WithEvents txtMinSubTotal As CustomControl.InputBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents txtMaxCovers As CustomControl.InputBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents comRoundMethod As CustomControl.ComboBoxEx
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents TabPage9 As System.Windows.Forms.TabPage
    Friend WithEvents btnDeleteDateRestriction As CustomControl.fsButton
    Friend WithEvents btnAddNewDateRestriction As CustomControl.fsButton
    Friend WithEvents lstDateRestrictions As System.Windows.Forms.ListView
    Friend WithEvents TabPage10 As System.Windows.Forms.TabPage
    Friend WithEvents lstSeatingAreas As CustomControl.RoundedListview
    Friend WithEvents txtMaxAdjustmentQty As CustomControl.InputBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents chkDisabled As System.Windows.Forms.CheckBox

End Class
