<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmClerk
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
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtOffset = New System.Windows.Forms.TextBox
        Me.txtDescription = New CustomControl.InputBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.lblBioAssigned = New System.Windows.Forms.Label
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.Label1 = New System.Windows.Forms.Label
        Me.comOnlyAllowedOnLocation = New CustomControl.ComboBoxEx
        Me.chkClerkDisabled = New System.Windows.Forms.CheckBox
        Me.chkNoClerkOnDisplay = New System.Windows.Forms.CheckBox
        Me.chkDisableClockon = New System.Windows.Forms.CheckBox
        Me.chkDoesNotOpenDrawer = New System.Windows.Forms.CheckBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.comSecurityHandHeld = New CustomControl.ComboBoxEx
        Me.Label16 = New System.Windows.Forms.Label
        Me.comOnlyAllowedOnEcr = New CustomControl.ComboBoxEx
        Me.chkRightJournal = New System.Windows.Forms.CheckBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.comCashDrawer = New CustomControl.ComboBoxEx
        Me.chkTraining = New System.Windows.Forms.CheckBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.comSecurity = New CustomControl.ComboBoxEx
        Me.txtDallasKey = New CustomControl.InputBox
        Me.txtMagNo = New CustomControl.InputBox
        Me.txtSignOn = New CustomControl.InputBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.Label24 = New System.Windows.Forms.Label
        Me.Label23 = New System.Windows.Forms.Label
        Me.Label22 = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.Label20 = New System.Windows.Forms.Label
        Me.txtRate07 = New CustomControl.InputBox
        Me.txtRate06 = New CustomControl.InputBox
        Me.txtRate05 = New CustomControl.InputBox
        Me.txtRate04 = New CustomControl.InputBox
        Me.txtRate03 = New CustomControl.InputBox
        Me.txtRate02 = New CustomControl.InputBox
        Me.Label19 = New System.Windows.Forms.Label
        Me.txtRate01 = New CustomControl.InputBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.comJobCode7 = New CustomControl.ComboBoxEx
        Me.Label13 = New System.Windows.Forms.Label
        Me.comJobCode6 = New CustomControl.ComboBoxEx
        Me.Label12 = New System.Windows.Forms.Label
        Me.comJobCode5 = New CustomControl.ComboBoxEx
        Me.Label11 = New System.Windows.Forms.Label
        Me.comJobCode4 = New CustomControl.ComboBoxEx
        Me.Label10 = New System.Windows.Forms.Label
        Me.comJobCode3 = New CustomControl.ComboBoxEx
        Me.Label9 = New System.Windows.Forms.Label
        Me.comJobCode2 = New CustomControl.ComboBoxEx
        Me.Label8 = New System.Windows.Forms.Label
        Me.comJobCode1 = New CustomControl.ComboBoxEx
        Me.Label25 = New System.Windows.Forms.Label
        Me.comPaymentRestriction = New CustomControl.ComboBoxEx
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(84, 33)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(85, 19)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Clerk No:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(174, 33)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(83, 21)
        Me.txtOffset.TabIndex = 76
        '
        'txtDescription
        '
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.Location = New System.Drawing.Point(174, 59)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.XP
        Me.txtDescription.MaxLength = 40
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtDescription.Size = New System.Drawing.Size(272, 20)
        Me.txtDescription.TabIndex = 81
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(9, 59)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(159, 20)
        Me.Label7.TabIndex = 77
        Me.Label7.Text = "Description:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblBioAssigned
        '
        Me.lblBioAssigned.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblBioAssigned.BackColor = System.Drawing.Color.Transparent
        Me.lblBioAssigned.Location = New System.Drawing.Point(15, 417)
        Me.lblBioAssigned.Name = "lblBioAssigned"
        Me.lblBioAssigned.Size = New System.Drawing.Size(285, 33)
        Me.lblBioAssigned.TabIndex = 100
        Me.lblBioAssigned.Text = "BioMetric Assigned"
        Me.lblBioAssigned.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(12, 97)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(657, 316)
        Me.TabControl1.TabIndex = 103
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Label25)
        Me.TabPage1.Controls.Add(Me.comPaymentRestriction)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.comOnlyAllowedOnLocation)
        Me.TabPage1.Controls.Add(Me.chkClerkDisabled)
        Me.TabPage1.Controls.Add(Me.chkNoClerkOnDisplay)
        Me.TabPage1.Controls.Add(Me.chkDisableClockon)
        Me.TabPage1.Controls.Add(Me.chkDoesNotOpenDrawer)
        Me.TabPage1.Controls.Add(Me.Label17)
        Me.TabPage1.Controls.Add(Me.comSecurityHandHeld)
        Me.TabPage1.Controls.Add(Me.Label16)
        Me.TabPage1.Controls.Add(Me.comOnlyAllowedOnEcr)
        Me.TabPage1.Controls.Add(Me.chkRightJournal)
        Me.TabPage1.Controls.Add(Me.Label15)
        Me.TabPage1.Controls.Add(Me.comCashDrawer)
        Me.TabPage1.Controls.Add(Me.chkTraining)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.comSecurity)
        Me.TabPage1.Controls.Add(Me.txtDallasKey)
        Me.TabPage1.Controls.Add(Me.txtMagNo)
        Me.TabPage1.Controls.Add(Me.txtSignOn)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Location = New System.Drawing.Point(4, 24)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(649, 288)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Details"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(13, 182)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(159, 20)
        Me.Label1.TabIndex = 124
        Me.Label1.Text = "Location Restriction:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comOnlyAllowedOnLocation
        '
        Me.comOnlyAllowedOnLocation.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comOnlyAllowedOnLocation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comOnlyAllowedOnLocation.FormattingEnabled = True
        Me.comOnlyAllowedOnLocation.Location = New System.Drawing.Point(178, 182)
        Me.comOnlyAllowedOnLocation.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comOnlyAllowedOnLocation.Name = "comOnlyAllowedOnLocation"
        Me.comOnlyAllowedOnLocation.Size = New System.Drawing.Size(210, 22)
        Me.comOnlyAllowedOnLocation.TabIndex = 123
        '
        'chkClerkDisabled
        '
        Me.chkClerkDisabled.AutoSize = True
        Me.chkClerkDisabled.Location = New System.Drawing.Point(401, 39)
        Me.chkClerkDisabled.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.chkClerkDisabled.Name = "chkClerkDisabled"
        Me.chkClerkDisabled.Size = New System.Drawing.Size(106, 19)
        Me.chkClerkDisabled.TabIndex = 122
        Me.chkClerkDisabled.Text = "Clerk Disabled"
        Me.chkClerkDisabled.UseVisualStyleBackColor = True
        '
        'chkNoClerkOnDisplay
        '
        Me.chkNoClerkOnDisplay.AutoSize = True
        Me.chkNoClerkOnDisplay.Location = New System.Drawing.Point(401, 64)
        Me.chkNoClerkOnDisplay.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.chkNoClerkOnDisplay.Name = "chkNoClerkOnDisplay"
        Me.chkNoClerkOnDisplay.Size = New System.Drawing.Size(135, 19)
        Me.chkNoClerkOnDisplay.TabIndex = 121
        Me.chkNoClerkOnDisplay.Text = "No Clerk On Display"
        Me.chkNoClerkOnDisplay.UseVisualStyleBackColor = True
        '
        'chkDisableClockon
        '
        Me.chkDisableClockon.AutoSize = True
        Me.chkDisableClockon.Location = New System.Drawing.Point(401, 160)
        Me.chkDisableClockon.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.chkDisableClockon.Name = "chkDisableClockon"
        Me.chkDisableClockon.Size = New System.Drawing.Size(117, 19)
        Me.chkDisableClockon.TabIndex = 120
        Me.chkDisableClockon.Text = "Disable ClockOn"
        Me.chkDisableClockon.UseVisualStyleBackColor = True
        '
        'chkDoesNotOpenDrawer
        '
        Me.chkDoesNotOpenDrawer.AutoSize = True
        Me.chkDoesNotOpenDrawer.Location = New System.Drawing.Point(401, 136)
        Me.chkDoesNotOpenDrawer.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.chkDoesNotOpenDrawer.Name = "chkDoesNotOpenDrawer"
        Me.chkDoesNotOpenDrawer.Size = New System.Drawing.Size(153, 19)
        Me.chkDoesNotOpenDrawer.TabIndex = 119
        Me.chkDoesNotOpenDrawer.Text = "Does Not Open Drawer"
        Me.chkDoesNotOpenDrawer.UseVisualStyleBackColor = True
        '
        'Label17
        '
        Me.Label17.BackColor = System.Drawing.Color.Transparent
        Me.Label17.Location = New System.Drawing.Point(13, 109)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(159, 20)
        Me.Label17.TabIndex = 118
        Me.Label17.Text = "Security Level HandHeld:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comSecurityHandHeld
        '
        Me.comSecurityHandHeld.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comSecurityHandHeld.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comSecurityHandHeld.FormattingEnabled = True
        Me.comSecurityHandHeld.Location = New System.Drawing.Point(178, 109)
        Me.comSecurityHandHeld.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comSecurityHandHeld.Name = "comSecurityHandHeld"
        Me.comSecurityHandHeld.Size = New System.Drawing.Size(210, 22)
        Me.comSecurityHandHeld.TabIndex = 117
        '
        'Label16
        '
        Me.Label16.BackColor = System.Drawing.Color.Transparent
        Me.Label16.Location = New System.Drawing.Point(13, 157)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(159, 20)
        Me.Label16.TabIndex = 116
        Me.Label16.Text = "Terminal Restriction:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comOnlyAllowedOnEcr
        '
        Me.comOnlyAllowedOnEcr.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comOnlyAllowedOnEcr.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comOnlyAllowedOnEcr.FormattingEnabled = True
        Me.comOnlyAllowedOnEcr.Location = New System.Drawing.Point(178, 157)
        Me.comOnlyAllowedOnEcr.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comOnlyAllowedOnEcr.Name = "comOnlyAllowedOnEcr"
        Me.comOnlyAllowedOnEcr.Size = New System.Drawing.Size(210, 22)
        Me.comOnlyAllowedOnEcr.TabIndex = 115
        '
        'chkRightJournal
        '
        Me.chkRightJournal.AutoSize = True
        Me.chkRightJournal.Location = New System.Drawing.Point(401, 112)
        Me.chkRightJournal.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.chkRightJournal.Name = "chkRightJournal"
        Me.chkRightJournal.Size = New System.Drawing.Size(118, 19)
        Me.chkRightJournal.TabIndex = 114
        Me.chkRightJournal.Text = "Journal On Right"
        Me.chkRightJournal.UseVisualStyleBackColor = True
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.Color.Transparent
        Me.Label15.Location = New System.Drawing.Point(13, 133)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(159, 20)
        Me.Label15.TabIndex = 113
        Me.Label15.Text = "Cash Drawer:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCashDrawer
        '
        Me.comCashDrawer.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCashDrawer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCashDrawer.FormattingEnabled = True
        Me.comCashDrawer.Location = New System.Drawing.Point(178, 133)
        Me.comCashDrawer.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comCashDrawer.Name = "comCashDrawer"
        Me.comCashDrawer.Size = New System.Drawing.Size(210, 22)
        Me.comCashDrawer.TabIndex = 112
        '
        'chkTraining
        '
        Me.chkTraining.AutoSize = True
        Me.chkTraining.Location = New System.Drawing.Point(401, 87)
        Me.chkTraining.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.chkTraining.Name = "chkTraining"
        Me.chkTraining.Size = New System.Drawing.Size(102, 19)
        Me.chkTraining.TabIndex = 111
        Me.chkTraining.Text = "Training Clerk"
        Me.chkTraining.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(13, 85)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(159, 20)
        Me.Label2.TabIndex = 110
        Me.Label2.Text = "Security Level:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comSecurity
        '
        Me.comSecurity.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comSecurity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comSecurity.FormattingEnabled = True
        Me.comSecurity.Location = New System.Drawing.Point(178, 85)
        Me.comSecurity.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comSecurity.Name = "comSecurity"
        Me.comSecurity.Size = New System.Drawing.Size(210, 22)
        Me.comSecurity.TabIndex = 109
        '
        'txtDallasKey
        '
        Me.txtDallasKey.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDallasKey.DallasFilterEnabled = True
        Me.txtDallasKey.Location = New System.Drawing.Point(178, 62)
        Me.txtDallasKey.LookFeel = CustomControl.InputBox.enumLookAndFeel.XP
        Me.txtDallasKey.MaxLength = 40
        Me.txtDallasKey.Name = "txtDallasKey"
        Me.txtDallasKey.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtDallasKey.Size = New System.Drawing.Size(188, 20)
        Me.txtDallasKey.TabIndex = 108
        '
        'txtMagNo
        '
        Me.txtMagNo.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMagNo.Location = New System.Drawing.Point(178, 39)
        Me.txtMagNo.LookFeel = CustomControl.InputBox.enumLookAndFeel.XP
        Me.txtMagNo.MaxLength = 40
        Me.txtMagNo.Name = "txtMagNo"
        Me.txtMagNo.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtMagNo.Size = New System.Drawing.Size(188, 20)
        Me.txtMagNo.TabIndex = 107
        '
        'txtSignOn
        '
        Me.txtSignOn.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtSignOn.Location = New System.Drawing.Point(178, 16)
        Me.txtSignOn.LookFeel = CustomControl.InputBox.enumLookAndFeel.XP
        Me.txtSignOn.MaxLength = 6
        Me.txtSignOn.Name = "txtSignOn"
        Me.txtSignOn.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtSignOn.Size = New System.Drawing.Size(188, 20)
        Me.txtSignOn.TabIndex = 106
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Location = New System.Drawing.Point(13, 62)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(159, 20)
        Me.Label5.TabIndex = 105
        Me.Label5.Text = "Dallas Key:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(13, 39)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(159, 20)
        Me.Label4.TabIndex = 104
        Me.Label4.Text = "Mag Card No:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(13, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(159, 20)
        Me.Label3.TabIndex = 103
        Me.Label3.Text = "Secret Code:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Label24)
        Me.TabPage2.Controls.Add(Me.Label23)
        Me.TabPage2.Controls.Add(Me.Label22)
        Me.TabPage2.Controls.Add(Me.Label21)
        Me.TabPage2.Controls.Add(Me.Label20)
        Me.TabPage2.Controls.Add(Me.txtRate07)
        Me.TabPage2.Controls.Add(Me.txtRate06)
        Me.TabPage2.Controls.Add(Me.txtRate05)
        Me.TabPage2.Controls.Add(Me.txtRate04)
        Me.TabPage2.Controls.Add(Me.txtRate03)
        Me.TabPage2.Controls.Add(Me.txtRate02)
        Me.TabPage2.Controls.Add(Me.Label19)
        Me.TabPage2.Controls.Add(Me.txtRate01)
        Me.TabPage2.Controls.Add(Me.Label18)
        Me.TabPage2.Controls.Add(Me.Label14)
        Me.TabPage2.Controls.Add(Me.comJobCode7)
        Me.TabPage2.Controls.Add(Me.Label13)
        Me.TabPage2.Controls.Add(Me.comJobCode6)
        Me.TabPage2.Controls.Add(Me.Label12)
        Me.TabPage2.Controls.Add(Me.comJobCode5)
        Me.TabPage2.Controls.Add(Me.Label11)
        Me.TabPage2.Controls.Add(Me.comJobCode4)
        Me.TabPage2.Controls.Add(Me.Label10)
        Me.TabPage2.Controls.Add(Me.comJobCode3)
        Me.TabPage2.Controls.Add(Me.Label9)
        Me.TabPage2.Controls.Add(Me.comJobCode2)
        Me.TabPage2.Controls.Add(Me.Label8)
        Me.TabPage2.Controls.Add(Me.comJobCode1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 24)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(649, 288)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Time Attendance"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Label24
        '
        Me.Label24.BackColor = System.Drawing.Color.Transparent
        Me.Label24.Location = New System.Drawing.Point(339, 157)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(84, 22)
        Me.Label24.TabIndex = 142
        Me.Label24.Text = "Rate:"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label23
        '
        Me.Label23.BackColor = System.Drawing.Color.Transparent
        Me.Label23.Location = New System.Drawing.Point(339, 133)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(84, 22)
        Me.Label23.TabIndex = 141
        Me.Label23.Text = "Rate:"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label22
        '
        Me.Label22.BackColor = System.Drawing.Color.Transparent
        Me.Label22.Location = New System.Drawing.Point(339, 110)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(84, 22)
        Me.Label22.TabIndex = 140
        Me.Label22.Text = "Rate:"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label21
        '
        Me.Label21.BackColor = System.Drawing.Color.Transparent
        Me.Label21.Location = New System.Drawing.Point(339, 84)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(84, 22)
        Me.Label21.TabIndex = 139
        Me.Label21.Text = "Rate:"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label20
        '
        Me.Label20.BackColor = System.Drawing.Color.Transparent
        Me.Label20.Location = New System.Drawing.Point(339, 62)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(84, 22)
        Me.Label20.TabIndex = 138
        Me.Label20.Text = "Rate:"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtRate07
        '
        Me.txtRate07.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtRate07.DecimalPlaces = 2
        Me.txtRate07.Location = New System.Drawing.Point(431, 157)
        Me.txtRate07.LookFeel = CustomControl.InputBox.enumLookAndFeel.XP
        Me.txtRate07.Name = "txtRate07"
        Me.txtRate07.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtRate07.Size = New System.Drawing.Size(109, 23)
        Me.txtRate07.TabIndex = 137
        '
        'txtRate06
        '
        Me.txtRate06.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtRate06.DecimalPlaces = 2
        Me.txtRate06.Location = New System.Drawing.Point(431, 133)
        Me.txtRate06.LookFeel = CustomControl.InputBox.enumLookAndFeel.XP
        Me.txtRate06.Name = "txtRate06"
        Me.txtRate06.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtRate06.Size = New System.Drawing.Size(109, 23)
        Me.txtRate06.TabIndex = 136
        '
        'txtRate05
        '
        Me.txtRate05.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtRate05.DecimalPlaces = 2
        Me.txtRate05.Location = New System.Drawing.Point(431, 109)
        Me.txtRate05.LookFeel = CustomControl.InputBox.enumLookAndFeel.XP
        Me.txtRate05.Name = "txtRate05"
        Me.txtRate05.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtRate05.Size = New System.Drawing.Size(109, 23)
        Me.txtRate05.TabIndex = 135
        '
        'txtRate04
        '
        Me.txtRate04.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtRate04.DecimalPlaces = 2
        Me.txtRate04.Location = New System.Drawing.Point(431, 85)
        Me.txtRate04.LookFeel = CustomControl.InputBox.enumLookAndFeel.XP
        Me.txtRate04.Name = "txtRate04"
        Me.txtRate04.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtRate04.Size = New System.Drawing.Size(109, 23)
        Me.txtRate04.TabIndex = 134
        '
        'txtRate03
        '
        Me.txtRate03.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtRate03.DecimalPlaces = 2
        Me.txtRate03.Location = New System.Drawing.Point(431, 61)
        Me.txtRate03.LookFeel = CustomControl.InputBox.enumLookAndFeel.XP
        Me.txtRate03.Name = "txtRate03"
        Me.txtRate03.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtRate03.Size = New System.Drawing.Size(109, 23)
        Me.txtRate03.TabIndex = 133
        '
        'txtRate02
        '
        Me.txtRate02.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtRate02.DecimalPlaces = 2
        Me.txtRate02.Location = New System.Drawing.Point(431, 37)
        Me.txtRate02.LookFeel = CustomControl.InputBox.enumLookAndFeel.XP
        Me.txtRate02.Name = "txtRate02"
        Me.txtRate02.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtRate02.Size = New System.Drawing.Size(109, 23)
        Me.txtRate02.TabIndex = 132
        '
        'Label19
        '
        Me.Label19.BackColor = System.Drawing.Color.Transparent
        Me.Label19.Location = New System.Drawing.Point(341, 37)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(84, 22)
        Me.Label19.TabIndex = 131
        Me.Label19.Text = "Rate:"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtRate01
        '
        Me.txtRate01.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtRate01.DecimalPlaces = 2
        Me.txtRate01.Location = New System.Drawing.Point(431, 13)
        Me.txtRate01.LookFeel = CustomControl.InputBox.enumLookAndFeel.XP
        Me.txtRate01.Name = "txtRate01"
        Me.txtRate01.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtRate01.Size = New System.Drawing.Size(109, 23)
        Me.txtRate01.TabIndex = 130
        '
        'Label18
        '
        Me.Label18.BackColor = System.Drawing.Color.Transparent
        Me.Label18.Location = New System.Drawing.Point(341, 13)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(84, 22)
        Me.Label18.TabIndex = 129
        Me.Label18.Text = "Rate:"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label14
        '
        Me.Label14.BackColor = System.Drawing.Color.Transparent
        Me.Label14.Location = New System.Drawing.Point(12, 157)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(84, 22)
        Me.Label14.TabIndex = 128
        Me.Label14.Text = "Job Code 7:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comJobCode7
        '
        Me.comJobCode7.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comJobCode7.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comJobCode7.FormattingEnabled = True
        Me.comJobCode7.Location = New System.Drawing.Point(102, 157)
        Me.comJobCode7.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comJobCode7.Name = "comJobCode7"
        Me.comJobCode7.Size = New System.Drawing.Size(233, 22)
        Me.comJobCode7.TabIndex = 127
        '
        'Label13
        '
        Me.Label13.BackColor = System.Drawing.Color.Transparent
        Me.Label13.Location = New System.Drawing.Point(12, 133)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(84, 22)
        Me.Label13.TabIndex = 126
        Me.Label13.Text = "Job Code 6:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comJobCode6
        '
        Me.comJobCode6.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comJobCode6.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comJobCode6.FormattingEnabled = True
        Me.comJobCode6.Location = New System.Drawing.Point(102, 133)
        Me.comJobCode6.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comJobCode6.Name = "comJobCode6"
        Me.comJobCode6.Size = New System.Drawing.Size(233, 22)
        Me.comJobCode6.TabIndex = 125
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Location = New System.Drawing.Point(12, 109)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(84, 22)
        Me.Label12.TabIndex = 124
        Me.Label12.Text = "Job Code 5:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comJobCode5
        '
        Me.comJobCode5.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comJobCode5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comJobCode5.FormattingEnabled = True
        Me.comJobCode5.Location = New System.Drawing.Point(102, 109)
        Me.comJobCode5.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comJobCode5.Name = "comJobCode5"
        Me.comJobCode5.Size = New System.Drawing.Size(233, 22)
        Me.comJobCode5.TabIndex = 123
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.Color.Transparent
        Me.Label11.Location = New System.Drawing.Point(12, 85)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(84, 22)
        Me.Label11.TabIndex = 122
        Me.Label11.Text = "Job Code 4:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comJobCode4
        '
        Me.comJobCode4.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comJobCode4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comJobCode4.FormattingEnabled = True
        Me.comJobCode4.Location = New System.Drawing.Point(102, 85)
        Me.comJobCode4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comJobCode4.Name = "comJobCode4"
        Me.comJobCode4.Size = New System.Drawing.Size(233, 22)
        Me.comJobCode4.TabIndex = 121
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Location = New System.Drawing.Point(12, 61)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(84, 22)
        Me.Label10.TabIndex = 120
        Me.Label10.Text = "Job Code 3:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comJobCode3
        '
        Me.comJobCode3.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comJobCode3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comJobCode3.FormattingEnabled = True
        Me.comJobCode3.Location = New System.Drawing.Point(102, 61)
        Me.comJobCode3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comJobCode3.Name = "comJobCode3"
        Me.comJobCode3.Size = New System.Drawing.Size(233, 22)
        Me.comJobCode3.TabIndex = 119
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Location = New System.Drawing.Point(12, 37)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(84, 22)
        Me.Label9.TabIndex = 118
        Me.Label9.Text = "Job Code 2:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comJobCode2
        '
        Me.comJobCode2.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comJobCode2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comJobCode2.FormattingEnabled = True
        Me.comJobCode2.Location = New System.Drawing.Point(102, 37)
        Me.comJobCode2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comJobCode2.Name = "comJobCode2"
        Me.comJobCode2.Size = New System.Drawing.Size(233, 22)
        Me.comJobCode2.TabIndex = 117
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Location = New System.Drawing.Point(12, 13)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(84, 22)
        Me.Label8.TabIndex = 116
        Me.Label8.Text = "Job Code 1:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comJobCode1
        '
        Me.comJobCode1.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comJobCode1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comJobCode1.FormattingEnabled = True
        Me.comJobCode1.Location = New System.Drawing.Point(102, 13)
        Me.comJobCode1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comJobCode1.Name = "comJobCode1"
        Me.comJobCode1.Size = New System.Drawing.Size(233, 22)
        Me.comJobCode1.TabIndex = 115
        '
        'Label25
        '
        Me.Label25.BackColor = System.Drawing.Color.Transparent
        Me.Label25.Location = New System.Drawing.Point(13, 208)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(159, 20)
        Me.Label25.TabIndex = 126
        Me.Label25.Text = "Payment Restriction:"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comPaymentRestriction
        '
        Me.comPaymentRestriction.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comPaymentRestriction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comPaymentRestriction.FormattingEnabled = True
        Me.comPaymentRestriction.Location = New System.Drawing.Point(178, 208)
        Me.comPaymentRestriction.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comPaymentRestriction.Name = "comPaymentRestriction"
        Me.comPaymentRestriction.Size = New System.Drawing.Size(210, 22)
        Me.comPaymentRestriction.TabIndex = 125
        '
        'frmClerk
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(677, 460)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.lblBioAssigned)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmClerk"
        Me.OKButtonVisible = True
        Me.Title = "Clerks"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label7, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.lblBioAssigned, 0)
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblBioAssigned As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents comOnlyAllowedOnLocation As CustomControl.ComboBoxEx
    Friend WithEvents chkClerkDisabled As System.Windows.Forms.CheckBox
    Friend WithEvents chkNoClerkOnDisplay As System.Windows.Forms.CheckBox
    Friend WithEvents chkDisableClockon As System.Windows.Forms.CheckBox
    Friend WithEvents chkDoesNotOpenDrawer As System.Windows.Forms.CheckBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents comSecurityHandHeld As CustomControl.ComboBoxEx
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents comOnlyAllowedOnEcr As CustomControl.ComboBoxEx
    Friend WithEvents chkRightJournal As System.Windows.Forms.CheckBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents comCashDrawer As CustomControl.ComboBoxEx
    Friend WithEvents chkTraining As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents comSecurity As CustomControl.ComboBoxEx
    Friend WithEvents txtDallasKey As CustomControl.InputBox
    Friend WithEvents txtMagNo As CustomControl.InputBox
    Friend WithEvents txtSignOn As CustomControl.InputBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents txtRate07 As CustomControl.InputBox
    Friend WithEvents txtRate06 As CustomControl.InputBox
    Friend WithEvents txtRate05 As CustomControl.InputBox
    Friend WithEvents txtRate04 As CustomControl.InputBox
    Friend WithEvents txtRate03 As CustomControl.InputBox
    Friend WithEvents txtRate02 As CustomControl.InputBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents txtRate01 As CustomControl.InputBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents comJobCode7 As CustomControl.ComboBoxEx
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents comJobCode6 As CustomControl.ComboBoxEx
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents comJobCode5 As CustomControl.ComboBoxEx
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents comJobCode4 As CustomControl.ComboBoxEx
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents comJobCode3 As CustomControl.ComboBoxEx
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents comJobCode2 As CustomControl.ComboBoxEx
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents comJobCode1 As CustomControl.ComboBoxEx
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents comPaymentRestriction As CustomControl.ComboBoxEx
End Class
