<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEFTDevices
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
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.comEftMode = New CustomControl.ComboBoxEx2()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.comEFTPrinting = New CustomControl.ComboBoxEx2()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtTerminalID = New CustomControl.InputBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.comLogoffMode = New CustomControl.ComboBoxEx2()
        Me.txtIPPort = New CustomControl.InputBox()
        Me.lblIPPort = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.comCommsType = New CustomControl.ComboBoxEx2()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtMgrPin = New CustomControl.InputBox()
        Me.btnGetVerifoneSettings = New CustomControl.fsButton()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtPrinterPickupFolder = New CustomControl.InputBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.txtUserID = New CustomControl.InputBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.txtUserPin = New CustomControl.InputBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.comAccountOnFile = New CustomControl.ComboBoxEx2()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.comIntegrationVersion = New CustomControl.ComboBoxEx2()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.comEFTBaudRate = New CustomControl.ComboBoxEx2()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.comEFTComPort = New CustomControl.ComboBoxEx2()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.comEFTSystem = New CustomControl.ComboBoxEx2()
        Me.txtIPAddress = New CustomControl.InputBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.chkDeviceLocked = New System.Windows.Forms.CheckBox()
        Me.chkDontShowInDeviceSelection = New System.Windows.Forms.CheckBox()
        Me.Flags1 = New CustomControl.FlagsControl()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.comPaySenseTerminal = New CustomControl.ComboBoxEx2()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.comWorldPayType = New CustomControl.ComboBoxEx2()
        Me.txtWorldPayInstanceNo = New CustomControl.InputBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(64, 31)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(117, 19)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "EFT No:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(186, 32)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(83, 21)
        Me.txtOffset.TabIndex = 76
        '
        'txtDescription
        '
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.ClearIsBackSpace = False
        Me.txtDescription.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDescription.Location = New System.Drawing.Point(186, 60)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopUpTitle = ""
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.StringData
        Me.txtDescription.Size = New System.Drawing.Size(329, 22)
        Me.txtDescription.TabIndex = 78
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(12, 60)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(168, 22)
        Me.Label2.TabIndex = 77
        Me.Label2.Text = "Description:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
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
        Me.TabControl1.Location = New System.Drawing.Point(15, 89)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(597, 446)
        Me.TabControl1.TabIndex = 93
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Label15)
        Me.TabPage1.Controls.Add(Me.comEftMode)
        Me.TabPage1.Controls.Add(Me.Label11)
        Me.TabPage1.Controls.Add(Me.comEFTPrinting)
        Me.TabPage1.Controls.Add(Me.Label7)
        Me.TabPage1.Controls.Add(Me.txtTerminalID)
        Me.TabPage1.Controls.Add(Me.Label14)
        Me.TabPage1.Controls.Add(Me.comLogoffMode)
        Me.TabPage1.Controls.Add(Me.txtIPPort)
        Me.TabPage1.Controls.Add(Me.lblIPPort)
        Me.TabPage1.Controls.Add(Me.Label10)
        Me.TabPage1.Controls.Add(Me.comCommsType)
        Me.TabPage1.Controls.Add(Me.Label9)
        Me.TabPage1.Controls.Add(Me.txtMgrPin)
        Me.TabPage1.Controls.Add(Me.btnGetVerifoneSettings)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.txtPrinterPickupFolder)
        Me.TabPage1.Controls.Add(Me.Label29)
        Me.TabPage1.Controls.Add(Me.txtUserID)
        Me.TabPage1.Controls.Add(Me.Label30)
        Me.TabPage1.Controls.Add(Me.txtUserPin)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.comAccountOnFile)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.comIntegrationVersion)
        Me.TabPage1.Controls.Add(Me.Label28)
        Me.TabPage1.Controls.Add(Me.comEFTBaudRate)
        Me.TabPage1.Controls.Add(Me.Label27)
        Me.TabPage1.Controls.Add(Me.comEFTComPort)
        Me.TabPage1.Controls.Add(Me.Label26)
        Me.TabPage1.Controls.Add(Me.comEFTSystem)
        Me.TabPage1.Controls.Add(Me.txtIPAddress)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Location = New System.Drawing.Point(4, 24)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(589, 418)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "General"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(327, 361)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(67, 22)
        Me.Label15.TabIndex = 125
        Me.Label15.Text = "EFT Mode:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comEftMode
        '
        Me.comEftMode.BackgroundColour = System.Drawing.Color.White
        Me.comEftMode.BeepDisabled = False
        Me.comEftMode.ButtonColour = System.Drawing.Color.Empty
        Me.comEftMode.ButtonTextColour = System.Drawing.Color.Empty
        Me.comEftMode.ButtonTheme = CustomControl.fsButton.Themes.Dull
        Me.comEftMode.Location = New System.Drawing.Point(401, 361)
        Me.comEftMode.MaxDropItems = 10
        Me.comEftMode.Name = "comEftMode"
        Me.comEftMode.SelectedIndex = 0
        Me.comEftMode.SelectedItem = Nothing
        Me.comEftMode.SingleClickSelection = True
        Me.comEftMode.Size = New System.Drawing.Size(168, 22)
        Me.comEftMode.TabIndex = 124
        Me.comEftMode.Tag = "1"
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(33, 361)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(118, 22)
        Me.Label11.TabIndex = 123
        Me.Label11.Text = "EFT Printing:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comEFTPrinting
        '
        Me.comEFTPrinting.BackgroundColour = System.Drawing.Color.White
        Me.comEFTPrinting.BeepDisabled = False
        Me.comEFTPrinting.ButtonColour = System.Drawing.Color.Empty
        Me.comEFTPrinting.ButtonTextColour = System.Drawing.Color.Empty
        Me.comEFTPrinting.ButtonTheme = CustomControl.fsButton.Themes.Dull
        Me.comEFTPrinting.Location = New System.Drawing.Point(158, 361)
        Me.comEFTPrinting.MaxDropItems = 10
        Me.comEFTPrinting.Name = "comEFTPrinting"
        Me.comEFTPrinting.SelectedIndex = 0
        Me.comEFTPrinting.SelectedItem = Nothing
        Me.comEFTPrinting.SingleClickSelection = True
        Me.comEFTPrinting.Size = New System.Drawing.Size(159, 22)
        Me.comEFTPrinting.TabIndex = 122
        Me.comEFTPrinting.Tag = "1"
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(26, 333)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(122, 20)
        Me.Label7.TabIndex = 116
        Me.Label7.Text = "TerminalID:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtTerminalID
        '
        Me.txtTerminalID.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtTerminalID.ClearIsBackSpace = False
        Me.txtTerminalID.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtTerminalID.Location = New System.Drawing.Point(158, 333)
        Me.txtTerminalID.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtTerminalID.Name = "txtTerminalID"
        Me.txtTerminalID.PopUpTitle = ""
        Me.txtTerminalID.PopupType = CustomControl.InputBox.MaskOptions.StringData
        Me.txtTerminalID.Size = New System.Drawing.Size(297, 20)
        Me.txtTerminalID.TabIndex = 117
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(9, 305)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(143, 22)
        Me.Label14.TabIndex = 119
        Me.Label14.Text = "Logoff Mode:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comLogoffMode
        '
        Me.comLogoffMode.BackgroundColour = System.Drawing.Color.White
        Me.comLogoffMode.BeepDisabled = False
        Me.comLogoffMode.ButtonColour = System.Drawing.Color.Empty
        Me.comLogoffMode.ButtonTextColour = System.Drawing.Color.Empty
        Me.comLogoffMode.ButtonTheme = CustomControl.fsButton.Themes.Dull
        Me.comLogoffMode.Location = New System.Drawing.Point(159, 305)
        Me.comLogoffMode.MaxDropItems = 10
        Me.comLogoffMode.Name = "comLogoffMode"
        Me.comLogoffMode.SelectedIndex = 0
        Me.comLogoffMode.SelectedItem = Nothing
        Me.comLogoffMode.SingleClickSelection = True
        Me.comLogoffMode.Size = New System.Drawing.Size(318, 22)
        Me.comLogoffMode.TabIndex = 118
        Me.comLogoffMode.Tag = "1"
        '
        'txtIPPort
        '
        Me.txtIPPort.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtIPPort.ClearIsBackSpace = False
        Me.txtIPPort.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtIPPort.Location = New System.Drawing.Point(409, 132)
        Me.txtIPPort.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtIPPort.Name = "txtIPPort"
        Me.txtIPPort.PopUpTitle = ""
        Me.txtIPPort.PopupType = CustomControl.InputBox.MaskOptions.IntegerData
        Me.txtIPPort.Size = New System.Drawing.Size(100, 22)
        Me.txtIPPort.TabIndex = 117
        '
        'lblIPPort
        '
        Me.lblIPPort.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblIPPort.Location = New System.Drawing.Point(347, 133)
        Me.lblIPPort.Name = "lblIPPort"
        Me.lblIPPort.Size = New System.Drawing.Size(55, 21)
        Me.lblIPPort.TabIndex = 116
        Me.lblIPPort.Text = "IP Port:"
        Me.lblIPPort.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(9, 42)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(143, 30)
        Me.Label10.TabIndex = 115
        Me.Label10.Text = "Comms Type:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCommsType
        '
        Me.comCommsType.BackgroundColour = System.Drawing.Color.White
        Me.comCommsType.BeepDisabled = False
        Me.comCommsType.ButtonColour = System.Drawing.Color.Empty
        Me.comCommsType.ButtonTextColour = System.Drawing.Color.Empty
        Me.comCommsType.ButtonTheme = CustomControl.fsButton.Themes.Dull
        Me.comCommsType.Location = New System.Drawing.Point(159, 43)
        Me.comCommsType.MaxDropItems = 10
        Me.comCommsType.Name = "comCommsType"
        Me.comCommsType.SelectedIndex = 0
        Me.comCommsType.SelectedItem = Nothing
        Me.comCommsType.SingleClickSelection = True
        Me.comCommsType.Size = New System.Drawing.Size(201, 22)
        Me.comCommsType.TabIndex = 114
        Me.comCommsType.Tag = "1"
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(323, 249)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(59, 22)
        Me.Label9.TabIndex = 112
        Me.Label9.Text = "Mgr Pin:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMgrPin
        '
        Me.txtMgrPin.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMgrPin.ClearIsBackSpace = False
        Me.txtMgrPin.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtMgrPin.Location = New System.Drawing.Point(387, 249)
        Me.txtMgrPin.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtMgrPin.Name = "txtMgrPin"
        Me.txtMgrPin.PopUpTitle = ""
        Me.txtMgrPin.PopupType = CustomControl.InputBox.MaskOptions.StringData
        Me.txtMgrPin.Size = New System.Drawing.Size(157, 22)
        Me.txtMgrPin.TabIndex = 113
        '
        'btnGetVerifoneSettings
        '
        Me.btnGetVerifoneSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnGetVerifoneSettings.BackColor = System.Drawing.Color.Transparent
        Me.btnGetVerifoneSettings.DisableClick = False
        Me.btnGetVerifoneSettings.Location = New System.Drawing.Point(416, 168)
        Me.btnGetVerifoneSettings.Name = "btnGetVerifoneSettings"
        Me.btnGetVerifoneSettings.Size = New System.Drawing.Size(113, 43)
        Me.btnGetVerifoneSettings.TabIndex = 111
        Me.btnGetVerifoneSettings.Text = "Get Verifone Settings"
        Me.btnGetVerifoneSettings.TextPosition = CustomControl.Theme.TextAlignment.Centre
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(9, 277)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(143, 22)
        Me.Label5.TabIndex = 109
        Me.Label5.Text = "Printer Pickup Folder"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPrinterPickupFolder
        '
        Me.txtPrinterPickupFolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPrinterPickupFolder.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtPrinterPickupFolder.ClearIsBackSpace = False
        Me.txtPrinterPickupFolder.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtPrinterPickupFolder.Location = New System.Drawing.Point(159, 277)
        Me.txtPrinterPickupFolder.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtPrinterPickupFolder.Name = "txtPrinterPickupFolder"
        Me.txtPrinterPickupFolder.PopUpTitle = ""
        Me.txtPrinterPickupFolder.PopupType = CustomControl.InputBox.MaskOptions.StringData
        Me.txtPrinterPickupFolder.Size = New System.Drawing.Size(390, 22)
        Me.txtPrinterPickupFolder.TabIndex = 110
        '
        'Label29
        '
        Me.Label29.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label29.Location = New System.Drawing.Point(9, 220)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(143, 30)
        Me.Label29.TabIndex = 105
        Me.Label29.Text = "User ID:"
        Me.Label29.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtUserID
        '
        Me.txtUserID.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtUserID.ClearIsBackSpace = False
        Me.txtUserID.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtUserID.Location = New System.Drawing.Point(159, 220)
        Me.txtUserID.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtUserID.Name = "txtUserID"
        Me.txtUserID.PopUpTitle = ""
        Me.txtUserID.PopupType = CustomControl.InputBox.MaskOptions.StringData
        Me.txtUserID.Size = New System.Drawing.Size(158, 22)
        Me.txtUserID.TabIndex = 106
        '
        'Label30
        '
        Me.Label30.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label30.Location = New System.Drawing.Point(9, 249)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(143, 22)
        Me.Label30.TabIndex = 107
        Me.Label30.Text = "User Pin:"
        Me.Label30.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtUserPin
        '
        Me.txtUserPin.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtUserPin.ClearIsBackSpace = False
        Me.txtUserPin.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtUserPin.Location = New System.Drawing.Point(160, 249)
        Me.txtUserPin.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtUserPin.Name = "txtUserPin"
        Me.txtUserPin.PopUpTitle = ""
        Me.txtUserPin.PopupType = CustomControl.InputBox.MaskOptions.StringData
        Me.txtUserPin.Size = New System.Drawing.Size(157, 22)
        Me.txtUserPin.TabIndex = 108
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(9, 190)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(143, 21)
        Me.Label4.TabIndex = 104
        Me.Label4.Text = "Account On File Default:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comAccountOnFile
        '
        Me.comAccountOnFile.BackgroundColour = System.Drawing.Color.White
        Me.comAccountOnFile.BeepDisabled = False
        Me.comAccountOnFile.ButtonColour = System.Drawing.Color.Empty
        Me.comAccountOnFile.ButtonTextColour = System.Drawing.Color.Empty
        Me.comAccountOnFile.ButtonTheme = CustomControl.fsButton.Themes.Dull
        Me.comAccountOnFile.Location = New System.Drawing.Point(159, 190)
        Me.comAccountOnFile.MaxDropItems = 10
        Me.comAccountOnFile.Name = "comAccountOnFile"
        Me.comAccountOnFile.SelectedIndex = 0
        Me.comAccountOnFile.SelectedItem = Nothing
        Me.comAccountOnFile.SingleClickSelection = True
        Me.comAccountOnFile.Size = New System.Drawing.Size(234, 22)
        Me.comAccountOnFile.TabIndex = 103
        Me.comAccountOnFile.Tag = "1"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(9, 162)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(143, 22)
        Me.Label1.TabIndex = 102
        Me.Label1.Text = "Integration Version:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comIntegrationVersion
        '
        Me.comIntegrationVersion.BackgroundColour = System.Drawing.Color.White
        Me.comIntegrationVersion.BeepDisabled = False
        Me.comIntegrationVersion.ButtonColour = System.Drawing.Color.Empty
        Me.comIntegrationVersion.ButtonTextColour = System.Drawing.Color.Empty
        Me.comIntegrationVersion.ButtonTheme = CustomControl.fsButton.Themes.Dull
        Me.comIntegrationVersion.Location = New System.Drawing.Point(159, 162)
        Me.comIntegrationVersion.MaxDropItems = 10
        Me.comIntegrationVersion.Name = "comIntegrationVersion"
        Me.comIntegrationVersion.SelectedIndex = 0
        Me.comIntegrationVersion.SelectedItem = Nothing
        Me.comIntegrationVersion.SingleClickSelection = True
        Me.comIntegrationVersion.Size = New System.Drawing.Size(234, 22)
        Me.comIntegrationVersion.TabIndex = 101
        Me.comIntegrationVersion.Tag = "1"
        '
        'Label28
        '
        Me.Label28.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label28.Location = New System.Drawing.Point(9, 102)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(143, 30)
        Me.Label28.TabIndex = 100
        Me.Label28.Text = "Baud Rate:"
        Me.Label28.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comEFTBaudRate
        '
        Me.comEFTBaudRate.BackgroundColour = System.Drawing.Color.White
        Me.comEFTBaudRate.BeepDisabled = False
        Me.comEFTBaudRate.ButtonColour = System.Drawing.Color.Empty
        Me.comEFTBaudRate.ButtonTextColour = System.Drawing.Color.Empty
        Me.comEFTBaudRate.ButtonTheme = CustomControl.fsButton.Themes.Dull
        Me.comEFTBaudRate.Location = New System.Drawing.Point(159, 102)
        Me.comEFTBaudRate.MaxDropItems = 10
        Me.comEFTBaudRate.Name = "comEFTBaudRate"
        Me.comEFTBaudRate.SelectedIndex = 0
        Me.comEFTBaudRate.SelectedItem = Nothing
        Me.comEFTBaudRate.SingleClickSelection = True
        Me.comEFTBaudRate.Size = New System.Drawing.Size(201, 22)
        Me.comEFTBaudRate.TabIndex = 99
        Me.comEFTBaudRate.Tag = "1"
        '
        'Label27
        '
        Me.Label27.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label27.Location = New System.Drawing.Point(9, 72)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(143, 30)
        Me.Label27.TabIndex = 98
        Me.Label27.Text = "Com Port:"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comEFTComPort
        '
        Me.comEFTComPort.BackgroundColour = System.Drawing.Color.White
        Me.comEFTComPort.BeepDisabled = False
        Me.comEFTComPort.ButtonColour = System.Drawing.Color.Empty
        Me.comEFTComPort.ButtonTextColour = System.Drawing.Color.Empty
        Me.comEFTComPort.ButtonTheme = CustomControl.fsButton.Themes.Dull
        Me.comEFTComPort.Location = New System.Drawing.Point(159, 73)
        Me.comEFTComPort.MaxDropItems = 10
        Me.comEFTComPort.Name = "comEFTComPort"
        Me.comEFTComPort.SelectedIndex = 0
        Me.comEFTComPort.SelectedItem = Nothing
        Me.comEFTComPort.SingleClickSelection = True
        Me.comEFTComPort.Size = New System.Drawing.Size(201, 22)
        Me.comEFTComPort.TabIndex = 97
        Me.comEFTComPort.Tag = "1"
        '
        'Label26
        '
        Me.Label26.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(9, 13)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(143, 30)
        Me.Label26.TabIndex = 96
        Me.Label26.Text = "EFT System:"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comEFTSystem
        '
        Me.comEFTSystem.BackgroundColour = System.Drawing.Color.White
        Me.comEFTSystem.BeepDisabled = False
        Me.comEFTSystem.ButtonColour = System.Drawing.Color.Empty
        Me.comEFTSystem.ButtonTextColour = System.Drawing.Color.Empty
        Me.comEFTSystem.ButtonTheme = CustomControl.fsButton.Themes.Dull
        Me.comEFTSystem.Location = New System.Drawing.Point(159, 14)
        Me.comEFTSystem.MaxDropItems = 10
        Me.comEFTSystem.Name = "comEFTSystem"
        Me.comEFTSystem.SelectedIndex = 0
        Me.comEFTSystem.SelectedItem = Nothing
        Me.comEFTSystem.SingleClickSelection = True
        Me.comEFTSystem.Size = New System.Drawing.Size(201, 22)
        Me.comEFTSystem.TabIndex = 95
        Me.comEFTSystem.Tag = "1"
        '
        'txtIPAddress
        '
        Me.txtIPAddress.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtIPAddress.ClearIsBackSpace = False
        Me.txtIPAddress.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtIPAddress.Location = New System.Drawing.Point(159, 132)
        Me.txtIPAddress.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtIPAddress.Name = "txtIPAddress"
        Me.txtIPAddress.PopUpTitle = ""
        Me.txtIPAddress.PopupType = CustomControl.InputBox.MaskOptions.StringData
        Me.txtIPAddress.Size = New System.Drawing.Size(172, 22)
        Me.txtIPAddress.TabIndex = 94
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(9, 132)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(143, 22)
        Me.Label3.TabIndex = 93
        Me.Label3.Text = "IP Address:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.chkDeviceLocked)
        Me.TabPage2.Controls.Add(Me.chkDontShowInDeviceSelection)
        Me.TabPage2.Controls.Add(Me.Flags1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 24)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(589, 418)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Flags"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'chkDeviceLocked
        '
        Me.chkDeviceLocked.AutoSize = True
        Me.chkDeviceLocked.Location = New System.Drawing.Point(246, 15)
        Me.chkDeviceLocked.Name = "chkDeviceLocked"
        Me.chkDeviceLocked.Size = New System.Drawing.Size(106, 19)
        Me.chkDeviceLocked.TabIndex = 91
        Me.chkDeviceLocked.Text = "Device Locked"
        Me.chkDeviceLocked.UseVisualStyleBackColor = True
        '
        'chkDontShowInDeviceSelection
        '
        Me.chkDontShowInDeviceSelection.AutoSize = True
        Me.chkDontShowInDeviceSelection.Location = New System.Drawing.Point(16, 15)
        Me.chkDontShowInDeviceSelection.Name = "chkDontShowInDeviceSelection"
        Me.chkDontShowInDeviceSelection.Size = New System.Drawing.Size(193, 19)
        Me.chkDontShowInDeviceSelection.TabIndex = 90
        Me.chkDontShowInDeviceSelection.Text = "Dont Show In Device Selection"
        Me.chkDontShowInDeviceSelection.UseVisualStyleBackColor = True
        '
        'Flags1
        '
        Me.Flags1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Flags1.Flag = CType(0, Long)
        Me.Flags1.Location = New System.Drawing.Point(16, 54)
        Me.Flags1.Name = "Flags1"
        Me.Flags1.SingleColMode = False
        Me.Flags1.Size = New System.Drawing.Size(553, 256)
        Me.Flags1.TabIndex = 89
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.Label8)
        Me.TabPage3.Controls.Add(Me.comPaySenseTerminal)
        Me.TabPage3.Location = New System.Drawing.Point(4, 24)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(589, 418)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Payment Sense"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(8, 14)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(122, 22)
        Me.Label8.TabIndex = 119
        Me.Label8.Text = "Pay Sense Terminal:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comPaySenseTerminal
        '
        Me.comPaySenseTerminal.BackgroundColour = System.Drawing.Color.White
        Me.comPaySenseTerminal.BeepDisabled = False
        Me.comPaySenseTerminal.ButtonColour = System.Drawing.Color.Empty
        Me.comPaySenseTerminal.ButtonTextColour = System.Drawing.Color.Empty
        Me.comPaySenseTerminal.ButtonTheme = CustomControl.fsButton.Themes.Dull
        Me.comPaySenseTerminal.Location = New System.Drawing.Point(135, 15)
        Me.comPaySenseTerminal.MaxDropItems = 10
        Me.comPaySenseTerminal.Name = "comPaySenseTerminal"
        Me.comPaySenseTerminal.SelectedIndex = 0
        Me.comPaySenseTerminal.SelectedItem = Nothing
        Me.comPaySenseTerminal.SingleClickSelection = True
        Me.comPaySenseTerminal.Size = New System.Drawing.Size(334, 22)
        Me.comPaySenseTerminal.TabIndex = 118
        Me.comPaySenseTerminal.Tag = "1"
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.Label12)
        Me.TabPage4.Controls.Add(Me.comWorldPayType)
        Me.TabPage4.Controls.Add(Me.txtWorldPayInstanceNo)
        Me.TabPage4.Controls.Add(Me.Label13)
        Me.TabPage4.Location = New System.Drawing.Point(4, 24)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(589, 418)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "WorldPay"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(14, 44)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(146, 21)
        Me.Label12.TabIndex = 127
        Me.Label12.Text = "WorldPay Type:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comWorldPayType
        '
        Me.comWorldPayType.BackgroundColour = System.Drawing.Color.White
        Me.comWorldPayType.BeepDisabled = False
        Me.comWorldPayType.ButtonColour = System.Drawing.Color.Empty
        Me.comWorldPayType.ButtonTextColour = System.Drawing.Color.Empty
        Me.comWorldPayType.ButtonTheme = CustomControl.fsButton.Themes.Dull
        Me.comWorldPayType.Location = New System.Drawing.Point(167, 44)
        Me.comWorldPayType.MaxDropItems = 10
        Me.comWorldPayType.Name = "comWorldPayType"
        Me.comWorldPayType.SelectedIndex = 0
        Me.comWorldPayType.SelectedItem = Nothing
        Me.comWorldPayType.SingleClickSelection = True
        Me.comWorldPayType.Size = New System.Drawing.Size(163, 22)
        Me.comWorldPayType.TabIndex = 126
        Me.comWorldPayType.Tag = "1"
        '
        'txtWorldPayInstanceNo
        '
        Me.txtWorldPayInstanceNo.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtWorldPayInstanceNo.ClearIsBackSpace = False
        Me.txtWorldPayInstanceNo.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtWorldPayInstanceNo.Location = New System.Drawing.Point(167, 16)
        Me.txtWorldPayInstanceNo.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtWorldPayInstanceNo.MaxLength = 3
        Me.txtWorldPayInstanceNo.Name = "txtWorldPayInstanceNo"
        Me.txtWorldPayInstanceNo.PopUpTitle = ""
        Me.txtWorldPayInstanceNo.PopupType = CustomControl.InputBox.MaskOptions.IntegerData
        Me.txtWorldPayInstanceNo.Size = New System.Drawing.Size(100, 22)
        Me.txtWorldPayInstanceNo.TabIndex = 125
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(11, 17)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(149, 21)
        Me.Label13.TabIndex = 124
        Me.Label13.Text = "WorldPay Instance No:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmEFTDevices
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(627, 583)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmEFTDevices"
        Me.OKButtonVisible = True
        Me.Title = "EFT Devices"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents comAccountOnFile As CustomControl.ComboBoxEx2
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents comIntegrationVersion As CustomControl.ComboBoxEx2
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents comEFTBaudRate As CustomControl.ComboBoxEx2
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents comEFTComPort As CustomControl.ComboBoxEx2
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents comEFTSystem As CustomControl.ComboBoxEx2
    Friend WithEvents txtIPAddress As CustomControl.InputBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents chkDontShowInDeviceSelection As System.Windows.Forms.CheckBox
    Friend WithEvents Flags1 As CustomControl.FlagsControl
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents txtUserID As CustomControl.InputBox
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents txtUserPin As CustomControl.InputBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtPrinterPickupFolder As CustomControl.InputBox
    Friend WithEvents btnGetVerifoneSettings As CustomControl.fsButton
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtMgrPin As CustomControl.InputBox
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents comPaySenseTerminal As CustomControl.ComboBoxEx2
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtTerminalID As CustomControl.InputBox
    Friend WithEvents txtIPPort As CustomControl.InputBox
    Friend WithEvents lblIPPort As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents comCommsType As CustomControl.ComboBoxEx2
    Friend WithEvents chkDeviceLocked As System.Windows.Forms.CheckBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents comLogoffMode As CustomControl.ComboBoxEx2
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents comWorldPayType As CustomControl.ComboBoxEx2
    Friend WithEvents txtWorldPayInstanceNo As CustomControl.InputBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents comEFTPrinting As CustomControl.ComboBoxEx2
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents comEftMode As CustomControl.ComboBoxEx2
End Class
