Imports PosLink
Namespace Global.PosLink
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrinterNetwork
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
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtOffset = New System.Windows.Forms.TextBox()
        Me.txtDescription = New CustomControl.InputBox()
        Me.comOnEcr = New CustomControl.ComboBoxEx()
        Me.lblOnTerminal = New System.Windows.Forms.Label()
        Me.comCommPort = New CustomControl.ComboBoxEx()
        Me.lblComPort = New System.Windows.Forms.Label()
        Me.comCommsType = New CustomControl.ComboBoxEx()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.comPrintModel = New CustomControl.ComboBoxEx()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.GrpSerial = New System.Windows.Forms.GroupBox()
        Me.btnSetBaud = New System.Windows.Forms.Button()
        Me.comWindowsPort = New CustomControl.ComboBoxEx()
        Me.comOPOSPort = New CustomControl.ComboBoxEx()
        Me.comHandshake = New CustomControl.ComboBoxEx()
        Me.lblHandShake = New System.Windows.Forms.Label()
        Me.comUSBPort = New CustomControl.ComboBoxEx()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.txtIPAddress = New CustomControl.InputBox()
        Me.comBaudRate = New CustomControl.ComboBoxEx()
        Me.lblBaudRate = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.comBackupPrinter = New CustomControl.ComboBoxEx()
        Me.lblBackupPrinter = New System.Windows.Forms.Label()
        Me.comBackupType = New CustomControl.ComboBoxEx()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.FlagsControl1 = New CustomControl.FlagsControl()
        Me.txtLineFeeds = New CustomControl.InputBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.comCodePage = New CustomControl.ComboBoxEx()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtTimeOutSeconds = New CustomControl.InputBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.comPrinterType = New CustomControl.ComboBoxEx()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.comLabelSize = New CustomControl.ComboBoxEx()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.GrpSerial.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(27, 37)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(138, 23)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Printer No:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(173, 36)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(106, 24)
        Me.txtOffset.TabIndex = 76
        '
        'txtDescription
        '
        Me.txtDescription.BackColor = System.Drawing.Color.Transparent
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.Location = New System.Drawing.Point(173, 67)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.RoundedOpaque
        Me.txtDescription.Margin = New System.Windows.Forms.Padding(4)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.Alphanumeric
        Me.txtDescription.Size = New System.Drawing.Size(256, 28)
        Me.txtDescription.TabIndex = 87
        '
        'comOnEcr
        '
        Me.comOnEcr.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comOnEcr.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comOnEcr.FormattingEnabled = True
        Me.comOnEcr.Location = New System.Drawing.Point(159, 22)
        Me.comOnEcr.Margin = New System.Windows.Forms.Padding(4)
        Me.comOnEcr.Name = "comOnEcr"
        Me.comOnEcr.Size = New System.Drawing.Size(363, 25)
        Me.comOnEcr.TabIndex = 86
        '
        'lblOnTerminal
        '
        Me.lblOnTerminal.BackColor = System.Drawing.Color.Transparent
        Me.lblOnTerminal.Location = New System.Drawing.Point(9, 24)
        Me.lblOnTerminal.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblOnTerminal.Name = "lblOnTerminal"
        Me.lblOnTerminal.Size = New System.Drawing.Size(147, 24)
        Me.lblOnTerminal.TabIndex = 85
        Me.lblOnTerminal.Text = "On Terminal:"
        Me.lblOnTerminal.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCommPort
        '
        Me.comCommPort.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCommPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCommPort.FormattingEnabled = True
        Me.comCommPort.Location = New System.Drawing.Point(159, 50)
        Me.comCommPort.Margin = New System.Windows.Forms.Padding(4)
        Me.comCommPort.Name = "comCommPort"
        Me.comCommPort.Size = New System.Drawing.Size(158, 25)
        Me.comCommPort.TabIndex = 84
        '
        'lblComPort
        '
        Me.lblComPort.BackColor = System.Drawing.Color.Transparent
        Me.lblComPort.Location = New System.Drawing.Point(9, 53)
        Me.lblComPort.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblComPort.Name = "lblComPort"
        Me.lblComPort.Size = New System.Drawing.Size(147, 24)
        Me.lblComPort.TabIndex = 83
        Me.lblComPort.Text = "Comm Port:"
        Me.lblComPort.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCommsType
        '
        Me.comCommsType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCommsType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCommsType.FormattingEnabled = True
        Me.comCommsType.Location = New System.Drawing.Point(173, 122)
        Me.comCommsType.Margin = New System.Windows.Forms.Padding(4)
        Me.comCommsType.Name = "comCommsType"
        Me.comCommsType.Size = New System.Drawing.Size(260, 25)
        Me.comCommsType.TabIndex = 81
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(27, 122)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(138, 24)
        Me.Label4.TabIndex = 80
        Me.Label4.Text = "Comms Type:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comPrintModel
        '
        Me.comPrintModel.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comPrintModel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comPrintModel.FormattingEnabled = True
        Me.comPrintModel.Location = New System.Drawing.Point(173, 94)
        Me.comPrintModel.Margin = New System.Windows.Forms.Padding(4)
        Me.comPrintModel.Name = "comPrintModel"
        Me.comPrintModel.Size = New System.Drawing.Size(260, 25)
        Me.comPrintModel.TabIndex = 79
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(27, 94)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(138, 24)
        Me.Label3.TabIndex = 78
        Me.Label3.Text = "Printer Model:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(27, 67)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(138, 24)
        Me.Label8.TabIndex = 77
        Me.Label8.Text = "Description:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GrpSerial
        '
        Me.GrpSerial.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GrpSerial.Controls.Add(Me.btnSetBaud)
        Me.GrpSerial.Controls.Add(Me.comWindowsPort)
        Me.GrpSerial.Controls.Add(Me.comOPOSPort)
        Me.GrpSerial.Controls.Add(Me.comHandshake)
        Me.GrpSerial.Controls.Add(Me.lblHandShake)
        Me.GrpSerial.Controls.Add(Me.comUSBPort)
        Me.GrpSerial.Controls.Add(Me.Button1)
        Me.GrpSerial.Controls.Add(Me.btnSearch)
        Me.GrpSerial.Controls.Add(Me.txtIPAddress)
        Me.GrpSerial.Controls.Add(Me.comBaudRate)
        Me.GrpSerial.Controls.Add(Me.lblBaudRate)
        Me.GrpSerial.Controls.Add(Me.comCommPort)
        Me.GrpSerial.Controls.Add(Me.lblComPort)
        Me.GrpSerial.Controls.Add(Me.comOnEcr)
        Me.GrpSerial.Controls.Add(Me.lblOnTerminal)
        Me.GrpSerial.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GrpSerial.Location = New System.Drawing.Point(15, 180)
        Me.GrpSerial.Margin = New System.Windows.Forms.Padding(4)
        Me.GrpSerial.Name = "GrpSerial"
        Me.GrpSerial.Padding = New System.Windows.Forms.Padding(4)
        Me.GrpSerial.Size = New System.Drawing.Size(795, 143)
        Me.GrpSerial.TabIndex = 90
        Me.GrpSerial.TabStop = False
        Me.GrpSerial.Text = "Serial Settings"
        '
        'btnSetBaud
        '
        Me.btnSetBaud.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSetBaud.Location = New System.Drawing.Point(696, 113)
        Me.btnSetBaud.Margin = New System.Windows.Forms.Padding(4)
        Me.btnSetBaud.Name = "btnSetBaud"
        Me.btnSetBaud.Size = New System.Drawing.Size(87, 26)
        Me.btnSetBaud.TabIndex = 103
        Me.btnSetBaud.Text = "Set Baud"
        Me.btnSetBaud.UseVisualStyleBackColor = True
        '
        'comWindowsPort
        '
        Me.comWindowsPort.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comWindowsPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comWindowsPort.FormattingEnabled = True
        Me.comWindowsPort.Location = New System.Drawing.Point(159, 53)
        Me.comWindowsPort.Margin = New System.Windows.Forms.Padding(4)
        Me.comWindowsPort.Name = "comWindowsPort"
        Me.comWindowsPort.Size = New System.Drawing.Size(471, 25)
        Me.comWindowsPort.TabIndex = 102
        Me.comWindowsPort.Visible = False
        '
        'comOPOSPort
        '
        Me.comOPOSPort.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comOPOSPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comOPOSPort.FormattingEnabled = True
        Me.comOPOSPort.Location = New System.Drawing.Point(159, 53)
        Me.comOPOSPort.Margin = New System.Windows.Forms.Padding(4)
        Me.comOPOSPort.Name = "comOPOSPort"
        Me.comOPOSPort.Size = New System.Drawing.Size(471, 25)
        Me.comOPOSPort.TabIndex = 101
        Me.comOPOSPort.Visible = False
        '
        'comHandshake
        '
        Me.comHandshake.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comHandshake.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comHandshake.FormattingEnabled = True
        Me.comHandshake.Location = New System.Drawing.Point(159, 109)
        Me.comHandshake.Margin = New System.Windows.Forms.Padding(4)
        Me.comHandshake.Name = "comHandshake"
        Me.comHandshake.Size = New System.Drawing.Size(332, 25)
        Me.comHandshake.TabIndex = 100
        '
        'lblHandShake
        '
        Me.lblHandShake.BackColor = System.Drawing.Color.Transparent
        Me.lblHandShake.Location = New System.Drawing.Point(9, 109)
        Me.lblHandShake.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblHandShake.Name = "lblHandShake"
        Me.lblHandShake.Size = New System.Drawing.Size(147, 24)
        Me.lblHandShake.TabIndex = 99
        Me.lblHandShake.Text = "Handshake:"
        Me.lblHandShake.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comUSBPort
        '
        Me.comUSBPort.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comUSBPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comUSBPort.FormattingEnabled = True
        Me.comUSBPort.Location = New System.Drawing.Point(159, 53)
        Me.comUSBPort.Margin = New System.Windows.Forms.Padding(4)
        Me.comUSBPort.Name = "comUSBPort"
        Me.comUSBPort.Size = New System.Drawing.Size(471, 25)
        Me.comUSBPort.TabIndex = 93
        Me.comUSBPort.Visible = False
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.BackColor = System.Drawing.Color.Transparent
        Me.Button1.Location = New System.Drawing.Point(696, 58)
        Me.Button1.Margin = New System.Windows.Forms.Padding(4)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(87, 48)
        Me.Button1.TabIndex = 96
        Me.Button1.Text = "Test Print"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'btnSearch
        '
        Me.btnSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSearch.Location = New System.Drawing.Point(696, 24)
        Me.btnSearch.Margin = New System.Windows.Forms.Padding(4)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(87, 26)
        Me.btnSearch.TabIndex = 95
        Me.btnSearch.Text = "Search"
        Me.btnSearch.UseVisualStyleBackColor = True
        '
        'txtIPAddress
        '
        Me.txtIPAddress.BackColor = System.Drawing.Color.Transparent
        Me.txtIPAddress.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtIPAddress.Location = New System.Drawing.Point(159, 53)
        Me.txtIPAddress.LookFeel = CustomControl.InputBox.enumLookAndFeel.RoundedOpaque
        Me.txtIPAddress.Margin = New System.Windows.Forms.Padding(4)
        Me.txtIPAddress.Name = "txtIPAddress"
        Me.txtIPAddress.PopupType = CustomControl.InputBox.MaskOptions.Alphanumeric
        Me.txtIPAddress.Size = New System.Drawing.Size(235, 26)
        Me.txtIPAddress.TabIndex = 94
        '
        'comBaudRate
        '
        Me.comBaudRate.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comBaudRate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comBaudRate.FormattingEnabled = True
        Me.comBaudRate.Location = New System.Drawing.Point(159, 82)
        Me.comBaudRate.Margin = New System.Windows.Forms.Padding(4)
        Me.comBaudRate.Name = "comBaudRate"
        Me.comBaudRate.Size = New System.Drawing.Size(158, 25)
        Me.comBaudRate.TabIndex = 88
        '
        'lblBaudRate
        '
        Me.lblBaudRate.BackColor = System.Drawing.Color.Transparent
        Me.lblBaudRate.Location = New System.Drawing.Point(9, 82)
        Me.lblBaudRate.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblBaudRate.Name = "lblBaudRate"
        Me.lblBaudRate.Size = New System.Drawing.Size(147, 24)
        Me.lblBaudRate.TabIndex = 87
        Me.lblBaudRate.Text = "Baud Rate:"
        Me.lblBaudRate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.comBackupPrinter)
        Me.GroupBox1.Controls.Add(Me.lblBackupPrinter)
        Me.GroupBox1.Controls.Add(Me.comBackupType)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(15, 327)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Size = New System.Drawing.Size(795, 90)
        Me.GroupBox1.TabIndex = 91
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Default Printer Backup"
        '
        'comBackupPrinter
        '
        Me.comBackupPrinter.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comBackupPrinter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comBackupPrinter.FormattingEnabled = True
        Me.comBackupPrinter.Location = New System.Drawing.Point(159, 53)
        Me.comBackupPrinter.Margin = New System.Windows.Forms.Padding(4)
        Me.comBackupPrinter.Name = "comBackupPrinter"
        Me.comBackupPrinter.Size = New System.Drawing.Size(332, 25)
        Me.comBackupPrinter.TabIndex = 85
        '
        'lblBackupPrinter
        '
        Me.lblBackupPrinter.BackColor = System.Drawing.Color.Transparent
        Me.lblBackupPrinter.Location = New System.Drawing.Point(8, 53)
        Me.lblBackupPrinter.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblBackupPrinter.Name = "lblBackupPrinter"
        Me.lblBackupPrinter.Size = New System.Drawing.Size(144, 24)
        Me.lblBackupPrinter.TabIndex = 84
        Me.lblBackupPrinter.Text = "Backup Printer:"
        Me.lblBackupPrinter.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comBackupType
        '
        Me.comBackupType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comBackupType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comBackupType.FormattingEnabled = True
        Me.comBackupType.Location = New System.Drawing.Point(159, 24)
        Me.comBackupType.Margin = New System.Windows.Forms.Padding(4)
        Me.comBackupType.Name = "comBackupType"
        Me.comBackupType.Size = New System.Drawing.Size(332, 25)
        Me.comBackupType.TabIndex = 83
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Location = New System.Drawing.Point(8, 24)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(144, 24)
        Me.Label10.TabIndex = 82
        Me.Label10.Text = "Backup Type:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'FlagsControl1
        '
        Me.FlagsControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlagsControl1.Flag = CType(0, Long)
        Me.FlagsControl1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FlagsControl1.Location = New System.Drawing.Point(15, 421)
        Me.FlagsControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.FlagsControl1.Name = "FlagsControl1"
        Me.FlagsControl1.SingleColMode = False
        Me.FlagsControl1.Size = New System.Drawing.Size(794, 103)
        Me.FlagsControl1.TabIndex = 92
        '
        'txtLineFeeds
        '
        Me.txtLineFeeds.BackColor = System.Drawing.Color.Transparent
        Me.txtLineFeeds.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtLineFeeds.Location = New System.Drawing.Point(572, 94)
        Me.txtLineFeeds.LookFeel = CustomControl.InputBox.enumLookAndFeel.RoundedOpaque
        Me.txtLineFeeds.Margin = New System.Windows.Forms.Padding(4)
        Me.txtLineFeeds.MaxLength = 2
        Me.txtLineFeeds.Name = "txtLineFeeds"
        Me.txtLineFeeds.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtLineFeeds.Size = New System.Drawing.Size(129, 26)
        Me.txtLineFeeds.TabIndex = 96
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(437, 94)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(131, 24)
        Me.Label5.TabIndex = 95
        Me.Label5.Text = "Extra Line Feeds:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCodePage
        '
        Me.comCodePage.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCodePage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCodePage.FormattingEnabled = True
        Me.comCodePage.Location = New System.Drawing.Point(572, 122)
        Me.comCodePage.Margin = New System.Windows.Forms.Padding(4)
        Me.comCodePage.Name = "comCodePage"
        Me.comCodePage.Size = New System.Drawing.Size(207, 25)
        Me.comCodePage.TabIndex = 98
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.Color.Transparent
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(437, 122)
        Me.Label11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(131, 24)
        Me.Label11.TabIndex = 97
        Me.Label11.Text = "Code Page:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtTimeOutSeconds
        '
        Me.txtTimeOutSeconds.BackColor = System.Drawing.Color.Transparent
        Me.txtTimeOutSeconds.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtTimeOutSeconds.Location = New System.Drawing.Point(572, 66)
        Me.txtTimeOutSeconds.LookFeel = CustomControl.InputBox.enumLookAndFeel.RoundedOpaque
        Me.txtTimeOutSeconds.Margin = New System.Windows.Forms.Padding(4)
        Me.txtTimeOutSeconds.MaxLength = 2
        Me.txtTimeOutSeconds.Name = "txtTimeOutSeconds"
        Me.txtTimeOutSeconds.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtTimeOutSeconds.Size = New System.Drawing.Size(129, 26)
        Me.txtTimeOutSeconds.TabIndex = 100
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(437, 66)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(131, 24)
        Me.Label1.TabIndex = 99
        Me.Label1.Text = "TimeOut Seconds:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comPrinterType
        '
        Me.comPrinterType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comPrinterType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comPrinterType.FormattingEnabled = True
        Me.comPrinterType.Location = New System.Drawing.Point(173, 150)
        Me.comPrinterType.Margin = New System.Windows.Forms.Padding(4)
        Me.comPrinterType.Name = "comPrinterType"
        Me.comPrinterType.Size = New System.Drawing.Size(260, 25)
        Me.comPrinterType.TabIndex = 102
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(27, 150)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(138, 24)
        Me.Label2.TabIndex = 101
        Me.Label2.Text = "Type:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comLabelSize
        '
        Me.comLabelSize.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comLabelSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comLabelSize.FormattingEnabled = True
        Me.comLabelSize.Location = New System.Drawing.Point(572, 150)
        Me.comLabelSize.Margin = New System.Windows.Forms.Padding(4)
        Me.comLabelSize.Name = "comLabelSize"
        Me.comLabelSize.Size = New System.Drawing.Size(207, 25)
        Me.comLabelSize.TabIndex = 104
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(437, 150)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(131, 24)
        Me.Label7.TabIndex = 103
        Me.Label7.Text = "Label Size:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmPrinterNetwork
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(830, 573)
        Me.Controls.Add(Me.comLabelSize)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.comPrinterType)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtTimeOutSeconds)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.comCodePage)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.txtLineFeeds)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.FlagsControl1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GrpSerial)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.comCommsType)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.comPrintModel)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "frmPrinterNetwork"
        Me.OKButtonVisible = True
        Me.Title = "Printer Network"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label8, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.comPrintModel, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.comCommsType, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.GrpSerial, 0)
        Me.Controls.SetChildIndex(Me.GroupBox1, 0)
        Me.Controls.SetChildIndex(Me.FlagsControl1, 0)
        Me.Controls.SetChildIndex(Me.Label5, 0)
        Me.Controls.SetChildIndex(Me.txtLineFeeds, 0)
        Me.Controls.SetChildIndex(Me.Label11, 0)
        Me.Controls.SetChildIndex(Me.comCodePage, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.txtTimeOutSeconds, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.comPrinterType, 0)
        Me.Controls.SetChildIndex(Me.Label7, 0)
        Me.Controls.SetChildIndex(Me.comLabelSize, 0)
        Me.GrpSerial.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents comOnEcr As CustomControl.ComboBoxEx
    Friend WithEvents lblOnTerminal As System.Windows.Forms.Label
    Friend WithEvents comCommPort As CustomControl.ComboBoxEx
    Friend WithEvents lblComPort As System.Windows.Forms.Label
    Friend WithEvents comCommsType As CustomControl.ComboBoxEx
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents comPrintModel As CustomControl.ComboBoxEx
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents GrpSerial As System.Windows.Forms.GroupBox
    Friend WithEvents comBaudRate As CustomControl.ComboBoxEx
    Friend WithEvents lblBaudRate As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents comBackupType As CustomControl.ComboBoxEx
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents comBackupPrinter As CustomControl.ComboBoxEx
    Friend WithEvents lblBackupPrinter As System.Windows.Forms.Label
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents txtIPAddress As CustomControl.InputBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents FlagsControl1 As CustomControl.FlagsControl
    Friend WithEvents comUSBPort As CustomControl.ComboBoxEx
    Friend WithEvents txtLineFeeds As CustomControl.InputBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents comCodePage As CustomControl.ComboBoxEx
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents comHandshake As CustomControl.ComboBoxEx
    Friend WithEvents lblHandShake As System.Windows.Forms.Label
    Friend WithEvents txtTimeOutSeconds As CustomControl.InputBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents comOPOSPort As CustomControl.ComboBoxEx
    Friend WithEvents comWindowsPort As CustomControl.ComboBoxEx
    Friend WithEvents comPrinterType As CustomControl.ComboBoxEx
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnSetBaud As System.Windows.Forms.Button
    Friend WithEvents comLabelSize As CustomControl.ComboBoxEx
    Friend WithEvents Label7 As System.Windows.Forms.Label
End Class
End Namespace
