<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmIRC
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
        Me.comLocation = New CustomControl.ComboBoxEx()
        Me.chkMaster = New System.Windows.Forms.CheckBox()
        Me.chkOnline = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtIP = New CustomControl.InputBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtDescription = New CustomControl.InputBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtOffset = New System.Windows.Forms.TextBox()
        Me.chkisHandheld = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblVLanNo = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblLicenseNo = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.lblLastTrackStoredTime = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.lblVersion = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.lblDeviceType = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.lblReceiptPrinter = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.lblPosMode = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.lblPlatform = New System.Windows.Forms.TextBox()
        Me.lblHostName = New System.Windows.Forms.TextBox()
        Me.txtDefaultKeyboard = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtDefaultPriceLevel = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.lblFrameWork = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(67, 133)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(82, 19)
        Me.Label3.TabIndex = 74
        Me.Label3.Text = "Location:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comLocation
        '
        Me.comLocation.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comLocation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comLocation.FormattingEnabled = True
        Me.comLocation.Location = New System.Drawing.Point(154, 132)
        Me.comLocation.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comLocation.Name = "comLocation"
        Me.comLocation.Size = New System.Drawing.Size(201, 22)
        Me.comLocation.TabIndex = 73
        Me.comLocation.Tag = "1"
        '
        'chkMaster
        '
        Me.chkMaster.AutoSize = True
        Me.chkMaster.BackColor = System.Drawing.Color.Transparent
        Me.chkMaster.Location = New System.Drawing.Point(240, 416)
        Me.chkMaster.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.chkMaster.Name = "chkMaster"
        Me.chkMaster.Size = New System.Drawing.Size(116, 19)
        Me.chkMaster.TabIndex = 69
        Me.chkMaster.Text = "Master Terminal"
        Me.chkMaster.UseVisualStyleBackColor = False
        '
        'chkOnline
        '
        Me.chkOnline.AutoSize = True
        Me.chkOnline.BackColor = System.Drawing.Color.Transparent
        Me.chkOnline.Location = New System.Drawing.Point(145, 416)
        Me.chkOnline.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.chkOnline.Name = "chkOnline"
        Me.chkOnline.Size = New System.Drawing.Size(71, 19)
        Me.chkOnline.TabIndex = 66
        Me.chkOnline.Text = "ONLINE"
        Me.chkOnline.UseVisualStyleBackColor = False
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Location = New System.Drawing.Point(64, 107)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(85, 19)
        Me.Label5.TabIndex = 71
        Me.Label5.Text = "Host Name:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtIP
        '
        Me.txtIP.BackColor = System.Drawing.Color.Transparent
        Me.txtIP.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtIP.ClearIsBackSpace = False
        Me.txtIP.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtIP.Location = New System.Drawing.Point(154, 82)
        Me.txtIP.LookFeel = CustomControl.InputBox.enumLookAndFeel.ecrRecords
        Me.txtIP.Name = "txtIP"
        Me.txtIP.PopUpTitle = ""
        Me.txtIP.PopupType = CustomControl.InputBox.MaskOptions.ipAddress
        Me.txtIP.Size = New System.Drawing.Size(166, 19)
        Me.txtIP.TabIndex = 65
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(64, 82)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(85, 19)
        Me.Label4.TabIndex = 64
        Me.Label4.Text = "IP Address:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDescription
        '
        Me.txtDescription.BackColor = System.Drawing.Color.Transparent
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.ClearIsBackSpace = False
        Me.txtDescription.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDescription.Location = New System.Drawing.Point(154, 56)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.ecrRecords
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopUpTitle = ""
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.ipAddress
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
        Me.Label6.Text = "Terminal No:"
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
        'chkisHandheld
        '
        Me.chkisHandheld.AutoSize = True
        Me.chkisHandheld.BackColor = System.Drawing.Color.Transparent
        Me.chkisHandheld.Location = New System.Drawing.Point(371, 416)
        Me.chkisHandheld.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.chkisHandheld.Name = "chkisHandheld"
        Me.chkisHandheld.Size = New System.Drawing.Size(120, 19)
        Me.chkisHandheld.TabIndex = 77
        Me.chkisHandheld.Text = "Handheld Device"
        Me.chkisHandheld.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(15, 159)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(134, 19)
        Me.Label1.TabIndex = 79
        Me.Label1.Text = "PlatForm:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblVLanNo
        '
        Me.lblVLanNo.Location = New System.Drawing.Point(154, 184)
        Me.lblVLanNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lblVLanNo.Name = "lblVLanNo"
        Me.lblVLanNo.ReadOnly = True
        Me.lblVLanNo.Size = New System.Drawing.Size(83, 21)
        Me.lblVLanNo.TabIndex = 81
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(64, 184)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(85, 19)
        Me.Label2.TabIndex = 80
        Me.Label2.Text = "VLan No:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblLicenseNo
        '
        Me.lblLicenseNo.Location = New System.Drawing.Point(154, 209)
        Me.lblLicenseNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lblLicenseNo.Name = "lblLicenseNo"
        Me.lblLicenseNo.ReadOnly = True
        Me.lblLicenseNo.Size = New System.Drawing.Size(111, 21)
        Me.lblLicenseNo.TabIndex = 83
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Location = New System.Drawing.Point(64, 209)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(85, 19)
        Me.Label8.TabIndex = 82
        Me.Label8.Text = "License No:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblLastTrackStoredTime
        '
        Me.lblLastTrackStoredTime.Location = New System.Drawing.Point(154, 234)
        Me.lblLastTrackStoredTime.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lblLastTrackStoredTime.Name = "lblLastTrackStoredTime"
        Me.lblLastTrackStoredTime.ReadOnly = True
        Me.lblLastTrackStoredTime.Size = New System.Drawing.Size(201, 21)
        Me.lblLastTrackStoredTime.TabIndex = 85
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Location = New System.Drawing.Point(12, 234)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(137, 19)
        Me.Label9.TabIndex = 84
        Me.Label9.Text = "Last Track Stored:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblVersion
        '
        Me.lblVersion.Location = New System.Drawing.Point(154, 259)
        Me.lblVersion.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.ReadOnly = True
        Me.lblVersion.Size = New System.Drawing.Size(143, 21)
        Me.lblVersion.TabIndex = 87
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Location = New System.Drawing.Point(12, 259)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(137, 19)
        Me.Label10.TabIndex = 86
        Me.Label10.Text = "Version:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblDeviceType
        '
        Me.lblDeviceType.Location = New System.Drawing.Point(154, 284)
        Me.lblDeviceType.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lblDeviceType.Name = "lblDeviceType"
        Me.lblDeviceType.ReadOnly = True
        Me.lblDeviceType.Size = New System.Drawing.Size(238, 21)
        Me.lblDeviceType.TabIndex = 89
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.Color.Transparent
        Me.Label11.Location = New System.Drawing.Point(12, 284)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(137, 19)
        Me.Label11.TabIndex = 88
        Me.Label11.Text = "Device Type:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblReceiptPrinter
        '
        Me.lblReceiptPrinter.Location = New System.Drawing.Point(154, 309)
        Me.lblReceiptPrinter.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lblReceiptPrinter.Name = "lblReceiptPrinter"
        Me.lblReceiptPrinter.ReadOnly = True
        Me.lblReceiptPrinter.Size = New System.Drawing.Size(83, 21)
        Me.lblReceiptPrinter.TabIndex = 91
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Location = New System.Drawing.Point(12, 309)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(137, 19)
        Me.Label12.TabIndex = 90
        Me.Label12.Text = "Receipt Printer:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblPosMode
        '
        Me.lblPosMode.Location = New System.Drawing.Point(154, 334)
        Me.lblPosMode.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lblPosMode.Name = "lblPosMode"
        Me.lblPosMode.ReadOnly = True
        Me.lblPosMode.Size = New System.Drawing.Size(238, 21)
        Me.lblPosMode.TabIndex = 93
        '
        'Label13
        '
        Me.Label13.BackColor = System.Drawing.Color.Transparent
        Me.Label13.Location = New System.Drawing.Point(12, 334)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(137, 19)
        Me.Label13.TabIndex = 92
        Me.Label13.Text = "Pos Mode:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblPlatform
        '
        Me.lblPlatform.Location = New System.Drawing.Point(154, 159)
        Me.lblPlatform.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lblPlatform.Name = "lblPlatform"
        Me.lblPlatform.ReadOnly = True
        Me.lblPlatform.Size = New System.Drawing.Size(201, 21)
        Me.lblPlatform.TabIndex = 94
        '
        'lblHostName
        '
        Me.lblHostName.Location = New System.Drawing.Point(155, 107)
        Me.lblHostName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lblHostName.Name = "lblHostName"
        Me.lblHostName.ReadOnly = True
        Me.lblHostName.Size = New System.Drawing.Size(201, 21)
        Me.lblHostName.TabIndex = 95
        '
        'txtDefaultKeyboard
        '
        Me.txtDefaultKeyboard.Location = New System.Drawing.Point(155, 359)
        Me.txtDefaultKeyboard.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtDefaultKeyboard.Name = "txtDefaultKeyboard"
        Me.txtDefaultKeyboard.ReadOnly = True
        Me.txtDefaultKeyboard.Size = New System.Drawing.Size(83, 21)
        Me.txtDefaultKeyboard.TabIndex = 97
        '
        'Label14
        '
        Me.Label14.BackColor = System.Drawing.Color.Transparent
        Me.Label14.Location = New System.Drawing.Point(13, 359)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(137, 19)
        Me.Label14.TabIndex = 96
        Me.Label14.Text = "Default Keyboard:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDefaultPriceLevel
        '
        Me.txtDefaultPriceLevel.Location = New System.Drawing.Point(154, 384)
        Me.txtDefaultPriceLevel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtDefaultPriceLevel.Name = "txtDefaultPriceLevel"
        Me.txtDefaultPriceLevel.ReadOnly = True
        Me.txtDefaultPriceLevel.Size = New System.Drawing.Size(83, 21)
        Me.txtDefaultPriceLevel.TabIndex = 99
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.Color.Transparent
        Me.Label15.Location = New System.Drawing.Point(12, 384)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(137, 19)
        Me.Label15.TabIndex = 98
        Me.Label15.Text = "Default Price Level:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblFrameWork
        '
        Me.lblFrameWork.Location = New System.Drawing.Point(501, 159)
        Me.lblFrameWork.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lblFrameWork.Name = "lblFrameWork"
        Me.lblFrameWork.ReadOnly = True
        Me.lblFrameWork.Size = New System.Drawing.Size(149, 21)
        Me.lblFrameWork.TabIndex = 101
        '
        'Label16
        '
        Me.Label16.BackColor = System.Drawing.Color.Transparent
        Me.Label16.Location = New System.Drawing.Point(362, 159)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(134, 19)
        Me.Label16.TabIndex = 100
        Me.Label16.Text = "FrameWork:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmIRC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(700, 496)
        Me.Controls.Add(Me.lblFrameWork)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.txtDefaultPriceLevel)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.txtDefaultKeyboard)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.lblHostName)
        Me.Controls.Add(Me.lblPlatform)
        Me.Controls.Add(Me.lblPosMode)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.lblReceiptPrinter)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.lblDeviceType)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.lblLastTrackStoredTime)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.lblLicenseNo)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.lblVLanNo)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.chkisHandheld)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.comLocation)
        Me.Controls.Add(Me.chkMaster)
        Me.Controls.Add(Me.chkOnline)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtIP)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label7)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmIRC"
        Me.OKButtonVisible = True
        Me.Title = "Terminal Network"
        Me.Controls.SetChildIndex(Me.Label7, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.txtIP, 0)
        Me.Controls.SetChildIndex(Me.Label5, 0)
        Me.Controls.SetChildIndex(Me.chkOnline, 0)
        Me.Controls.SetChildIndex(Me.chkMaster, 0)
        Me.Controls.SetChildIndex(Me.comLocation, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.chkisHandheld, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.lblVLanNo, 0)
        Me.Controls.SetChildIndex(Me.Label8, 0)
        Me.Controls.SetChildIndex(Me.lblLicenseNo, 0)
        Me.Controls.SetChildIndex(Me.Label9, 0)
        Me.Controls.SetChildIndex(Me.lblLastTrackStoredTime, 0)
        Me.Controls.SetChildIndex(Me.Label10, 0)
        Me.Controls.SetChildIndex(Me.lblVersion, 0)
        Me.Controls.SetChildIndex(Me.Label11, 0)
        Me.Controls.SetChildIndex(Me.lblDeviceType, 0)
        Me.Controls.SetChildIndex(Me.Label12, 0)
        Me.Controls.SetChildIndex(Me.lblReceiptPrinter, 0)
        Me.Controls.SetChildIndex(Me.Label13, 0)
        Me.Controls.SetChildIndex(Me.lblPosMode, 0)
        Me.Controls.SetChildIndex(Me.lblPlatform, 0)
        Me.Controls.SetChildIndex(Me.lblHostName, 0)
        Me.Controls.SetChildIndex(Me.Label14, 0)
        Me.Controls.SetChildIndex(Me.txtDefaultKeyboard, 0)
        Me.Controls.SetChildIndex(Me.Label15, 0)
        Me.Controls.SetChildIndex(Me.txtDefaultPriceLevel, 0)
        Me.Controls.SetChildIndex(Me.Label16, 0)
        Me.Controls.SetChildIndex(Me.lblFrameWork, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents comLocation As CustomControl.ComboBoxEx
    Friend WithEvents chkMaster As System.Windows.Forms.CheckBox
    Friend WithEvents chkOnline As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtIP As CustomControl.InputBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents chkisHandheld As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblVLanNo As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblLicenseNo As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lblLastTrackStoredTime As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents lblDeviceType As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents lblReceiptPrinter As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents lblPosMode As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents lblPlatform As System.Windows.Forms.TextBox
    Friend WithEvents lblHostName As System.Windows.Forms.TextBox
    Friend WithEvents txtDefaultKeyboard As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtDefaultPriceLevel As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents lblFrameWork As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label

End Class
