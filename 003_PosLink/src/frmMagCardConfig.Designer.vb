<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMagCardConfig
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
        Me.Label3 = New System.Windows.Forms.Label()
        Me.comTracks = New CustomControl.ComboBoxEx()
        Me.txtDescription = New CustomControl.InputBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtOffset = New System.Windows.Forms.TextBox()
        Me.txtContains = New CustomControl.InputBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtStartPos = New CustomControl.InputBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtEndPos = New CustomControl.InputBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.comCard = New CustomControl.ComboBoxEx()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtOffsetToRange = New CustomControl.InputBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtOffsetFromRange = New CustomControl.InputBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtNumberEndPos = New CustomControl.InputBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtNumberStartPos = New CustomControl.InputBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.comCardNumberTrack = New CustomControl.ComboBoxEx()
        Me.btnViewTrackData = New CustomControl.fsButton()
        Me.FsButton1 = New CustomControl.fsButton()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.comDevice = New CustomControl.ComboBoxEx()
        Me.grpOffser2 = New System.Windows.Forms.GroupBox()
        Me.txtOffset2EndPos = New CustomControl.InputBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtOffset2StartPos = New CustomControl.InputBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.lblOffset2NumberOnTrack = New System.Windows.Forms.Label()
        Me.comOffsetNumberTrack = New CustomControl.ComboBoxEx()
        Me.chkEnabled = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.txtVLANEndPos = New CustomControl.InputBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtVLANStartPos = New CustomControl.InputBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.comVLANNumberTrack = New CustomControl.ComboBoxEx()
        Me.txtDataLength = New CustomControl.InputBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnSerialMon = New CustomControl.fsButton()
        Me.GroupBox1.SuspendLayout()
        Me.grpOffser2.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(67, 107)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(82, 19)
        Me.Label3.TabIndex = 74
        Me.Label3.Text = "When Track:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comTracks
        '
        Me.comTracks.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTracks.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTracks.FormattingEnabled = True
        Me.comTracks.Location = New System.Drawing.Point(154, 106)
        Me.comTracks.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comTracks.Name = "comTracks"
        Me.comTracks.Size = New System.Drawing.Size(201, 22)
        Me.comTracks.TabIndex = 73
        Me.comTracks.Tag = "1"
        '
        'txtDescription
        '
        Me.txtDescription.BackColor = System.Drawing.Color.Transparent
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.ClearIsBackSpace = False
        Me.txtDescription.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDescription.Location = New System.Drawing.Point(154, 56)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.BigEdit
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.FullASCII
        Me.txtDescription.Size = New System.Drawing.Size(271, 19)
        Me.txtDescription.TabIndex = 63
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(64, 56)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(85, 19)
        Me.Label7.TabIndex = 61
        Me.Label7.Text = "Description:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(64, 31)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(85, 19)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Rule No:"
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
        'txtContains
        '
        Me.txtContains.BackColor = System.Drawing.Color.Transparent
        Me.txtContains.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtContains.ClearIsBackSpace = False
        Me.txtContains.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtContains.Location = New System.Drawing.Point(487, 107)
        Me.txtContains.LookFeel = CustomControl.InputBox.enumLookAndFeel.BigEdit
        Me.txtContains.Name = "txtContains"
        Me.txtContains.PopupType = CustomControl.InputBox.MaskOptions.FullASCII
        Me.txtContains.Size = New System.Drawing.Size(201, 22)
        Me.txtContains.TabIndex = 78
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(367, 107)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(114, 19)
        Me.Label2.TabIndex = 77
        Me.Label2.Text = "Contains String:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStartPos
        '
        Me.txtStartPos.BackColor = System.Drawing.Color.Transparent
        Me.txtStartPos.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtStartPos.ClearIsBackSpace = False
        Me.txtStartPos.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtStartPos.Location = New System.Drawing.Point(154, 133)
        Me.txtStartPos.LookFeel = CustomControl.InputBox.enumLookAndFeel.BigEdit
        Me.txtStartPos.Name = "txtStartPos"
        Me.txtStartPos.PopupType = CustomControl.InputBox.MaskOptions.Number
        Me.txtStartPos.Size = New System.Drawing.Size(83, 22)
        Me.txtStartPos.TabIndex = 80
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(23, 133)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(126, 22)
        Me.Label4.TabIndex = 79
        Me.Label4.Text = "Starting At Position:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtEndPos
        '
        Me.txtEndPos.BackColor = System.Drawing.Color.Transparent
        Me.txtEndPos.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtEndPos.ClearIsBackSpace = False
        Me.txtEndPos.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtEndPos.Location = New System.Drawing.Point(487, 135)
        Me.txtEndPos.LookFeel = CustomControl.InputBox.enumLookAndFeel.BigEdit
        Me.txtEndPos.Name = "txtEndPos"
        Me.txtEndPos.PopupType = CustomControl.InputBox.MaskOptions.Number
        Me.txtEndPos.Size = New System.Drawing.Size(97, 22)
        Me.txtEndPos.TabIndex = 82
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Location = New System.Drawing.Point(355, 135)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(126, 22)
        Me.Label5.TabIndex = 81
        Me.Label5.Text = "Ending At Position:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Location = New System.Drawing.Point(37, 161)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(112, 19)
        Me.Label8.TabIndex = 84
        Me.Label8.Text = "Card Is A:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCard
        '
        Me.comCard.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCard.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCard.FormattingEnabled = True
        Me.comCard.Location = New System.Drawing.Point(154, 160)
        Me.comCard.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comCard.Name = "comCard"
        Me.comCard.Size = New System.Drawing.Size(201, 22)
        Me.comCard.TabIndex = 83
        Me.comCard.Tag = "1"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtOffsetToRange)
        Me.GroupBox1.Controls.Add(Me.Label15)
        Me.GroupBox1.Controls.Add(Me.txtOffsetFromRange)
        Me.GroupBox1.Controls.Add(Me.Label16)
        Me.GroupBox1.Controls.Add(Me.txtNumberEndPos)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.txtNumberStartPos)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.comCardNumberTrack)
        Me.GroupBox1.Location = New System.Drawing.Point(29, 187)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(525, 146)
        Me.GroupBox1.TabIndex = 85
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Card Number"
        '
        'txtOffsetToRange
        '
        Me.txtOffsetToRange.BackColor = System.Drawing.Color.Transparent
        Me.txtOffsetToRange.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtOffsetToRange.ClearIsBackSpace = False
        Me.txtOffsetToRange.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtOffsetToRange.Location = New System.Drawing.Point(178, 105)
        Me.txtOffsetToRange.LookFeel = CustomControl.InputBox.enumLookAndFeel.BigEdit
        Me.txtOffsetToRange.Name = "txtOffsetToRange"
        Me.txtOffsetToRange.PopupType = CustomControl.InputBox.MaskOptions.Number
        Me.txtOffsetToRange.Size = New System.Drawing.Size(163, 22)
        Me.txtOffsetToRange.TabIndex = 100
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.Color.Transparent
        Me.Label15.Location = New System.Drawing.Point(39, 105)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(135, 22)
        Me.Label15.TabIndex = 99
        Me.Label15.Text = "Number Range To:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffsetFromRange
        '
        Me.txtOffsetFromRange.BackColor = System.Drawing.Color.Transparent
        Me.txtOffsetFromRange.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtOffsetFromRange.ClearIsBackSpace = False
        Me.txtOffsetFromRange.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtOffsetFromRange.Location = New System.Drawing.Point(178, 77)
        Me.txtOffsetFromRange.LookFeel = CustomControl.InputBox.enumLookAndFeel.BigEdit
        Me.txtOffsetFromRange.Name = "txtOffsetFromRange"
        Me.txtOffsetFromRange.PopupType = CustomControl.InputBox.MaskOptions.Number
        Me.txtOffsetFromRange.Size = New System.Drawing.Size(163, 22)
        Me.txtOffsetFromRange.TabIndex = 98
        '
        'Label16
        '
        Me.Label16.BackColor = System.Drawing.Color.Transparent
        Me.Label16.Location = New System.Drawing.Point(39, 77)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(135, 22)
        Me.Label16.TabIndex = 97
        Me.Label16.Text = "Number Range From:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtNumberEndPos
        '
        Me.txtNumberEndPos.BackColor = System.Drawing.Color.Transparent
        Me.txtNumberEndPos.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtNumberEndPos.ClearIsBackSpace = False
        Me.txtNumberEndPos.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtNumberEndPos.Location = New System.Drawing.Point(398, 48)
        Me.txtNumberEndPos.LookFeel = CustomControl.InputBox.enumLookAndFeel.BigEdit
        Me.txtNumberEndPos.Name = "txtNumberEndPos"
        Me.txtNumberEndPos.PopupType = CustomControl.InputBox.MaskOptions.Number
        Me.txtNumberEndPos.Size = New System.Drawing.Size(73, 22)
        Me.txtNumberEndPos.TabIndex = 96
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Location = New System.Drawing.Point(280, 48)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(112, 22)
        Me.Label10.TabIndex = 95
        Me.Label10.Text = "Ending At Position:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtNumberStartPos
        '
        Me.txtNumberStartPos.BackColor = System.Drawing.Color.Transparent
        Me.txtNumberStartPos.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtNumberStartPos.ClearIsBackSpace = False
        Me.txtNumberStartPos.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtNumberStartPos.Location = New System.Drawing.Point(180, 48)
        Me.txtNumberStartPos.LookFeel = CustomControl.InputBox.enumLookAndFeel.BigEdit
        Me.txtNumberStartPos.Name = "txtNumberStartPos"
        Me.txtNumberStartPos.PopupType = CustomControl.InputBox.MaskOptions.Number
        Me.txtNumberStartPos.Size = New System.Drawing.Size(73, 22)
        Me.txtNumberStartPos.TabIndex = 94
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.Color.Transparent
        Me.Label11.Location = New System.Drawing.Point(39, 48)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(135, 22)
        Me.Label11.TabIndex = 93
        Me.Label11.Text = "Starting At Position:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Location = New System.Drawing.Point(10, 20)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(164, 19)
        Me.Label9.TabIndex = 92
        Me.Label9.Text = "Card Number On Track:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCardNumberTrack
        '
        Me.comCardNumberTrack.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCardNumberTrack.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCardNumberTrack.FormattingEnabled = True
        Me.comCardNumberTrack.Location = New System.Drawing.Point(180, 19)
        Me.comCardNumberTrack.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comCardNumberTrack.Name = "comCardNumberTrack"
        Me.comCardNumberTrack.Size = New System.Drawing.Size(201, 22)
        Me.comCardNumberTrack.TabIndex = 91
        Me.comCardNumberTrack.Tag = "1"
        '
        'btnViewTrackData
        '
        Me.btnViewTrackData.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnViewTrackData.BackColor = System.Drawing.Color.Transparent
        Me.btnViewTrackData.ButtonTheme = CustomControl.fsButton.Themes.Office2003
        Me.btnViewTrackData.Location = New System.Drawing.Point(29, 537)
        Me.btnViewTrackData.Name = "btnViewTrackData"
        Me.btnViewTrackData.Size = New System.Drawing.Size(106, 33)
        Me.btnViewTrackData.TabIndex = 86
        Me.btnViewTrackData.Text = "View Track Data"
        Me.btnViewTrackData.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'FsButton1
        '
        Me.FsButton1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.FsButton1.BackColor = System.Drawing.Color.Transparent
        Me.FsButton1.ButtonTheme = CustomControl.fsButton.Themes.Office2003
        Me.FsButton1.Location = New System.Drawing.Point(141, 537)
        Me.FsButton1.Name = "FsButton1"
        Me.FsButton1.Size = New System.Drawing.Size(106, 33)
        Me.FsButton1.TabIndex = 87
        Me.FsButton1.Text = "View Raw Data"
        Me.FsButton1.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Location = New System.Drawing.Point(67, 81)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(82, 19)
        Me.Label12.TabIndex = 89
        Me.Label12.Text = "Reader Type:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comDevice
        '
        Me.comDevice.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comDevice.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comDevice.FormattingEnabled = True
        Me.comDevice.Location = New System.Drawing.Point(154, 80)
        Me.comDevice.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comDevice.Name = "comDevice"
        Me.comDevice.Size = New System.Drawing.Size(201, 22)
        Me.comDevice.TabIndex = 88
        Me.comDevice.Tag = "1"
        '
        'grpOffser2
        '
        Me.grpOffser2.Controls.Add(Me.txtOffset2EndPos)
        Me.grpOffser2.Controls.Add(Me.Label13)
        Me.grpOffser2.Controls.Add(Me.txtOffset2StartPos)
        Me.grpOffser2.Controls.Add(Me.Label14)
        Me.grpOffser2.Controls.Add(Me.lblOffset2NumberOnTrack)
        Me.grpOffser2.Controls.Add(Me.comOffsetNumberTrack)
        Me.grpOffser2.Location = New System.Drawing.Point(29, 437)
        Me.grpOffser2.Name = "grpOffser2"
        Me.grpOffser2.Size = New System.Drawing.Size(525, 85)
        Me.grpOffser2.TabIndex = 90
        Me.grpOffser2.TabStop = False
        Me.grpOffser2.Text = "Offset2"
        '
        'txtOffset2EndPos
        '
        Me.txtOffset2EndPos.BackColor = System.Drawing.Color.Transparent
        Me.txtOffset2EndPos.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtOffset2EndPos.ClearIsBackSpace = False
        Me.txtOffset2EndPos.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtOffset2EndPos.Location = New System.Drawing.Point(398, 47)
        Me.txtOffset2EndPos.LookFeel = CustomControl.InputBox.enumLookAndFeel.BigEdit
        Me.txtOffset2EndPos.Name = "txtOffset2EndPos"
        Me.txtOffset2EndPos.PopupType = CustomControl.InputBox.MaskOptions.Number
        Me.txtOffset2EndPos.Size = New System.Drawing.Size(73, 22)
        Me.txtOffset2EndPos.TabIndex = 96
        '
        'Label13
        '
        Me.Label13.BackColor = System.Drawing.Color.Transparent
        Me.Label13.Location = New System.Drawing.Point(280, 47)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(112, 22)
        Me.Label13.TabIndex = 95
        Me.Label13.Text = "Ending At Position:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset2StartPos
        '
        Me.txtOffset2StartPos.BackColor = System.Drawing.Color.Transparent
        Me.txtOffset2StartPos.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtOffset2StartPos.ClearIsBackSpace = False
        Me.txtOffset2StartPos.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtOffset2StartPos.Location = New System.Drawing.Point(180, 47)
        Me.txtOffset2StartPos.LookFeel = CustomControl.InputBox.enumLookAndFeel.BigEdit
        Me.txtOffset2StartPos.Name = "txtOffset2StartPos"
        Me.txtOffset2StartPos.PopupType = CustomControl.InputBox.MaskOptions.Number
        Me.txtOffset2StartPos.Size = New System.Drawing.Size(73, 22)
        Me.txtOffset2StartPos.TabIndex = 94
        '
        'Label14
        '
        Me.Label14.BackColor = System.Drawing.Color.Transparent
        Me.Label14.Location = New System.Drawing.Point(21, 47)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(153, 22)
        Me.Label14.TabIndex = 93
        Me.Label14.Text = "Starting At Position:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblOffset2NumberOnTrack
        '
        Me.lblOffset2NumberOnTrack.BackColor = System.Drawing.Color.Transparent
        Me.lblOffset2NumberOnTrack.Location = New System.Drawing.Point(0, 20)
        Me.lblOffset2NumberOnTrack.Name = "lblOffset2NumberOnTrack"
        Me.lblOffset2NumberOnTrack.Size = New System.Drawing.Size(174, 19)
        Me.lblOffset2NumberOnTrack.TabIndex = 92
        Me.lblOffset2NumberOnTrack.Text = "Offset Number On Track:"
        Me.lblOffset2NumberOnTrack.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comOffsetNumberTrack
        '
        Me.comOffsetNumberTrack.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comOffsetNumberTrack.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comOffsetNumberTrack.FormattingEnabled = True
        Me.comOffsetNumberTrack.Location = New System.Drawing.Point(180, 19)
        Me.comOffsetNumberTrack.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comOffsetNumberTrack.Name = "comOffsetNumberTrack"
        Me.comOffsetNumberTrack.Size = New System.Drawing.Size(201, 22)
        Me.comOffsetNumberTrack.TabIndex = 91
        Me.comOffsetNumberTrack.Tag = "1"
        '
        'chkEnabled
        '
        Me.chkEnabled.AutoSize = True
        Me.chkEnabled.Location = New System.Drawing.Point(473, 57)
        Me.chkEnabled.Name = "chkEnabled"
        Me.chkEnabled.Size = New System.Drawing.Size(72, 19)
        Me.chkEnabled.TabIndex = 91
        Me.chkEnabled.Text = "Enabled"
        Me.chkEnabled.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.txtVLANEndPos)
        Me.GroupBox2.Controls.Add(Me.Label17)
        Me.GroupBox2.Controls.Add(Me.txtVLANStartPos)
        Me.GroupBox2.Controls.Add(Me.Label18)
        Me.GroupBox2.Controls.Add(Me.Label19)
        Me.GroupBox2.Controls.Add(Me.comVLANNumberTrack)
        Me.GroupBox2.Location = New System.Drawing.Point(29, 346)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(525, 82)
        Me.GroupBox2.TabIndex = 92
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "VLAN"
        '
        'txtVLANEndPos
        '
        Me.txtVLANEndPos.BackColor = System.Drawing.Color.Transparent
        Me.txtVLANEndPos.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtVLANEndPos.ClearIsBackSpace = False
        Me.txtVLANEndPos.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtVLANEndPos.Location = New System.Drawing.Point(398, 47)
        Me.txtVLANEndPos.LookFeel = CustomControl.InputBox.enumLookAndFeel.BigEdit
        Me.txtVLANEndPos.Name = "txtVLANEndPos"
        Me.txtVLANEndPos.PopupType = CustomControl.InputBox.MaskOptions.Number
        Me.txtVLANEndPos.Size = New System.Drawing.Size(73, 22)
        Me.txtVLANEndPos.TabIndex = 96
        '
        'Label17
        '
        Me.Label17.BackColor = System.Drawing.Color.Transparent
        Me.Label17.Location = New System.Drawing.Point(280, 47)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(112, 22)
        Me.Label17.TabIndex = 95
        Me.Label17.Text = "Ending At Position:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtVLANStartPos
        '
        Me.txtVLANStartPos.BackColor = System.Drawing.Color.Transparent
        Me.txtVLANStartPos.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtVLANStartPos.ClearIsBackSpace = False
        Me.txtVLANStartPos.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtVLANStartPos.Location = New System.Drawing.Point(180, 47)
        Me.txtVLANStartPos.LookFeel = CustomControl.InputBox.enumLookAndFeel.BigEdit
        Me.txtVLANStartPos.Name = "txtVLANStartPos"
        Me.txtVLANStartPos.PopupType = CustomControl.InputBox.MaskOptions.Number
        Me.txtVLANStartPos.Size = New System.Drawing.Size(73, 22)
        Me.txtVLANStartPos.TabIndex = 94
        '
        'Label18
        '
        Me.Label18.BackColor = System.Drawing.Color.Transparent
        Me.Label18.Location = New System.Drawing.Point(21, 47)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(153, 22)
        Me.Label18.TabIndex = 93
        Me.Label18.Text = "Starting At Position:"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label19
        '
        Me.Label19.BackColor = System.Drawing.Color.Transparent
        Me.Label19.Location = New System.Drawing.Point(0, 20)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(174, 19)
        Me.Label19.TabIndex = 92
        Me.Label19.Text = "VLAN Number On Track:"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comVLANNumberTrack
        '
        Me.comVLANNumberTrack.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comVLANNumberTrack.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comVLANNumberTrack.FormattingEnabled = True
        Me.comVLANNumberTrack.Location = New System.Drawing.Point(180, 19)
        Me.comVLANNumberTrack.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comVLANNumberTrack.Name = "comVLANNumberTrack"
        Me.comVLANNumberTrack.Size = New System.Drawing.Size(201, 22)
        Me.comVLANNumberTrack.TabIndex = 91
        Me.comVLANNumberTrack.Tag = "1"
        '
        'txtDataLength
        '
        Me.txtDataLength.BackColor = System.Drawing.Color.Transparent
        Me.txtDataLength.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDataLength.ClearIsBackSpace = False
        Me.txtDataLength.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDataLength.Location = New System.Drawing.Point(487, 81)
        Me.txtDataLength.LookFeel = CustomControl.InputBox.enumLookAndFeel.BigEdit
        Me.txtDataLength.Name = "txtDataLength"
        Me.txtDataLength.PopupType = CustomControl.InputBox.MaskOptions.Number
        Me.txtDataLength.Size = New System.Drawing.Size(97, 22)
        Me.txtDataLength.TabIndex = 94
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(383, 81)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(98, 22)
        Me.Label1.TabIndex = 93
        Me.Label1.Text = "Data Length:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnSerialMon
        '
        Me.btnSerialMon.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnSerialMon.BackColor = System.Drawing.Color.Transparent
        Me.btnSerialMon.ButtonTheme = CustomControl.fsButton.Themes.Office2003
        Me.btnSerialMon.Location = New System.Drawing.Point(253, 535)
        Me.btnSerialMon.Name = "btnSerialMon"
        Me.btnSerialMon.Size = New System.Drawing.Size(106, 33)
        Me.btnSerialMon.TabIndex = 95
        Me.btnSerialMon.Text = "Serial Mon"
        Me.btnSerialMon.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'frmMagCardConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(750, 580)
        Me.Controls.Add(Me.btnSerialMon)
        Me.Controls.Add(Me.txtDataLength)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.chkEnabled)
        Me.Controls.Add(Me.grpOffser2)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.comDevice)
        Me.Controls.Add(Me.FsButton1)
        Me.Controls.Add(Me.btnViewTrackData)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.comCard)
        Me.Controls.Add(Me.txtEndPos)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtStartPos)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtContains)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.comTracks)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label7)
        Me.DELETEButtonVisible = True
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmMagCardConfig"
        Me.OKButtonVisible = True
        Me.Title = "Mag Card Config"
        Me.Controls.SetChildIndex(Me.Label7, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.comTracks, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtContains, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.txtStartPos, 0)
        Me.Controls.SetChildIndex(Me.Label5, 0)
        Me.Controls.SetChildIndex(Me.txtEndPos, 0)
        Me.Controls.SetChildIndex(Me.comCard, 0)
        Me.Controls.SetChildIndex(Me.Label8, 0)
        Me.Controls.SetChildIndex(Me.GroupBox1, 0)
        Me.Controls.SetChildIndex(Me.btnViewTrackData, 0)
        Me.Controls.SetChildIndex(Me.FsButton1, 0)
        Me.Controls.SetChildIndex(Me.comDevice, 0)
        Me.Controls.SetChildIndex(Me.Label12, 0)
        Me.Controls.SetChildIndex(Me.grpOffser2, 0)
        Me.Controls.SetChildIndex(Me.chkEnabled, 0)
        Me.Controls.SetChildIndex(Me.GroupBox2, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.txtDataLength, 0)
        Me.Controls.SetChildIndex(Me.btnSerialMon, 0)
        Me.GroupBox1.ResumeLayout(False)
        Me.grpOffser2.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents comTracks As CustomControl.ComboBoxEx
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents txtContains As CustomControl.InputBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtStartPos As CustomControl.InputBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtEndPos As CustomControl.InputBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents comCard As CustomControl.ComboBoxEx
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtNumberEndPos As CustomControl.InputBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtNumberStartPos As CustomControl.InputBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents comCardNumberTrack As CustomControl.ComboBoxEx
    Friend WithEvents btnViewTrackData As CustomControl.fsButton
    Friend WithEvents FsButton1 As CustomControl.fsButton
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents comDevice As CustomControl.ComboBoxEx
    Friend WithEvents grpOffser2 As System.Windows.Forms.GroupBox
    Friend WithEvents txtOffset2EndPos As CustomControl.InputBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtOffset2StartPos As CustomControl.InputBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents lblOffset2NumberOnTrack As System.Windows.Forms.Label
    Friend WithEvents comOffsetNumberTrack As CustomControl.ComboBoxEx
    Friend WithEvents chkEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents txtOffsetFromRange As CustomControl.InputBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtOffsetToRange As CustomControl.InputBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents txtVLANEndPos As CustomControl.InputBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents txtVLANStartPos As CustomControl.InputBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents comVLANNumberTrack As CustomControl.ComboBoxEx
    Friend WithEvents txtDataLength As CustomControl.InputBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnSerialMon As CustomControl.fsButton
End Class
