<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExternalDevices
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
        Me.txtIPAddress = New CustomControl.InputBox
        Me.lblIPAddress = New System.Windows.Forms.Label
        Me.lblBaudRate = New System.Windows.Forms.Label
        Me.comBaudRate = New CustomControl.ComboBoxEx
        Me.lblComPort = New System.Windows.Forms.Label
        Me.comSerialPort = New CustomControl.ComboBoxEx
        Me.lblCommsMode = New System.Windows.Forms.Label
        Me.comCommsMode = New CustomControl.ComboBoxEx
        Me.lblParity = New System.Windows.Forms.Label
        Me.comParity = New CustomControl.ComboBoxEx
        Me.lblDataBits = New System.Windows.Forms.Label
        Me.comDataBits = New CustomControl.ComboBoxEx
        Me.lblStopBits = New System.Windows.Forms.Label
        Me.comStopBits = New CustomControl.ComboBoxEx
        Me.txtIPPort = New CustomControl.InputBox
        Me.lblIPPort = New System.Windows.Forms.Label
        Me.txtLongData1 = New CustomControl.InputBox
        Me.lblLongData1 = New System.Windows.Forms.Label
        Me.lblComboData1 = New System.Windows.Forms.Label
        Me.comComboData1 = New CustomControl.ComboBoxEx
        Me.lblUSBPort = New System.Windows.Forms.Label
        Me.comUSBPort = New CustomControl.ComboBoxEx
        Me.txtStringData1 = New CustomControl.InputBox
        Me.lblStringData1 = New System.Windows.Forms.Label
        Me.lblCDPort = New System.Windows.Forms.Label
        Me.comCDPort = New CustomControl.ComboBoxEx
        Me.lblHandshake = New System.Windows.Forms.Label
        Me.comHandShake = New CustomControl.ComboBoxEx
        Me.chkDtrEnable = New System.Windows.Forms.CheckBox
        Me.chkRTSEnable = New System.Windows.Forms.CheckBox
        Me.lblOPOSPort = New System.Windows.Forms.Label
        Me.comOPOSPort = New CustomControl.ComboBoxEx
        Me.btnTest = New CustomControl.fsButton
        Me.chkCardTagAsHex = New System.Windows.Forms.CheckBox
        Me.lblProx2 = New System.Windows.Forms.Label
        Me.comKeyType1 = New CustomControl.ComboBoxEx
        Me.lblProx3 = New System.Windows.Forms.Label
        Me.comKeyNumber1 = New CustomControl.ComboBoxEx
        Me.txtAuthenticationKey = New CustomControl.InputBox
        Me.lblProx1 = New System.Windows.Forms.Label
        Me.txtReadBlockNumber1 = New CustomControl.InputBox
        Me.lblProx4 = New System.Windows.Forms.Label
        Me.txtReadStartPosition = New CustomControl.InputBox
        Me.lblProx5 = New System.Windows.Forms.Label
        Me.txtReadLength = New CustomControl.InputBox
        Me.lblProx6 = New System.Windows.Forms.Label
        Me.txtSector1 = New CustomControl.InputBox
        Me.lblProx7 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'txtIPAddress
        '
        Me.txtIPAddress.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtIPAddress.ClearIsBackSpace = False
        Me.txtIPAddress.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtIPAddress.Location = New System.Drawing.Point(178, 244)
        Me.txtIPAddress.LookFeel = CustomControl.InputBox.enumLookAndFeel.Green
        Me.txtIPAddress.Name = "txtIPAddress"
        Me.txtIPAddress.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtIPAddress.Size = New System.Drawing.Size(201, 22)
        Me.txtIPAddress.TabIndex = 80
        '
        'lblIPAddress
        '
        Me.lblIPAddress.Location = New System.Drawing.Point(25, 244)
        Me.lblIPAddress.Name = "lblIPAddress"
        Me.lblIPAddress.Size = New System.Drawing.Size(147, 17)
        Me.lblIPAddress.TabIndex = 79
        Me.lblIPAddress.Text = "IP Address:"
        Me.lblIPAddress.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblBaudRate
        '
        Me.lblBaudRate.Location = New System.Drawing.Point(25, 111)
        Me.lblBaudRate.Name = "lblBaudRate"
        Me.lblBaudRate.Size = New System.Drawing.Size(147, 21)
        Me.lblBaudRate.TabIndex = 86
        Me.lblBaudRate.Text = "Baud Rate:"
        Me.lblBaudRate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comBaudRate
        '
        Me.comBaudRate.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comBaudRate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comBaudRate.FormattingEnabled = True
        Me.comBaudRate.Location = New System.Drawing.Point(178, 111)
        Me.comBaudRate.Name = "comBaudRate"
        Me.comBaudRate.Size = New System.Drawing.Size(201, 22)
        Me.comBaudRate.TabIndex = 85
        Me.comBaudRate.Tag = "1"
        '
        'lblComPort
        '
        Me.lblComPort.Location = New System.Drawing.Point(25, 84)
        Me.lblComPort.Name = "lblComPort"
        Me.lblComPort.Size = New System.Drawing.Size(147, 21)
        Me.lblComPort.TabIndex = 84
        Me.lblComPort.Text = "Com Port:"
        Me.lblComPort.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comSerialPort
        '
        Me.comSerialPort.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comSerialPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comSerialPort.FormattingEnabled = True
        Me.comSerialPort.Location = New System.Drawing.Point(178, 84)
        Me.comSerialPort.Name = "comSerialPort"
        Me.comSerialPort.Size = New System.Drawing.Size(201, 22)
        Me.comSerialPort.TabIndex = 83
        Me.comSerialPort.Tag = "1"
        '
        'lblCommsMode
        '
        Me.lblCommsMode.Location = New System.Drawing.Point(25, 57)
        Me.lblCommsMode.Name = "lblCommsMode"
        Me.lblCommsMode.Size = New System.Drawing.Size(147, 21)
        Me.lblCommsMode.TabIndex = 88
        Me.lblCommsMode.Text = "Comms Mode:"
        Me.lblCommsMode.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCommsMode
        '
        Me.comCommsMode.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCommsMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCommsMode.FormattingEnabled = True
        Me.comCommsMode.Location = New System.Drawing.Point(178, 57)
        Me.comCommsMode.Name = "comCommsMode"
        Me.comCommsMode.Size = New System.Drawing.Size(201, 22)
        Me.comCommsMode.TabIndex = 87
        Me.comCommsMode.Tag = "1"
        '
        'lblParity
        '
        Me.lblParity.Location = New System.Drawing.Point(25, 165)
        Me.lblParity.Name = "lblParity"
        Me.lblParity.Size = New System.Drawing.Size(147, 21)
        Me.lblParity.TabIndex = 90
        Me.lblParity.Text = "Parity:"
        Me.lblParity.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comParity
        '
        Me.comParity.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comParity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comParity.FormattingEnabled = True
        Me.comParity.Location = New System.Drawing.Point(178, 165)
        Me.comParity.Name = "comParity"
        Me.comParity.Size = New System.Drawing.Size(201, 22)
        Me.comParity.TabIndex = 89
        Me.comParity.Tag = "1"
        '
        'lblDataBits
        '
        Me.lblDataBits.Location = New System.Drawing.Point(25, 138)
        Me.lblDataBits.Name = "lblDataBits"
        Me.lblDataBits.Size = New System.Drawing.Size(147, 21)
        Me.lblDataBits.TabIndex = 92
        Me.lblDataBits.Text = "Data Bits:"
        Me.lblDataBits.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comDataBits
        '
        Me.comDataBits.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comDataBits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comDataBits.FormattingEnabled = True
        Me.comDataBits.Location = New System.Drawing.Point(178, 138)
        Me.comDataBits.Name = "comDataBits"
        Me.comDataBits.Size = New System.Drawing.Size(201, 22)
        Me.comDataBits.TabIndex = 91
        Me.comDataBits.Tag = "1"
        '
        'lblStopBits
        '
        Me.lblStopBits.Location = New System.Drawing.Point(25, 192)
        Me.lblStopBits.Name = "lblStopBits"
        Me.lblStopBits.Size = New System.Drawing.Size(147, 21)
        Me.lblStopBits.TabIndex = 94
        Me.lblStopBits.Text = "Stop Bits:"
        Me.lblStopBits.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comStopBits
        '
        Me.comStopBits.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comStopBits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comStopBits.FormattingEnabled = True
        Me.comStopBits.Location = New System.Drawing.Point(178, 192)
        Me.comStopBits.Name = "comStopBits"
        Me.comStopBits.Size = New System.Drawing.Size(201, 22)
        Me.comStopBits.TabIndex = 93
        Me.comStopBits.Tag = "1"
        '
        'txtIPPort
        '
        Me.txtIPPort.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtIPPort.ClearIsBackSpace = False
        Me.txtIPPort.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtIPPort.Location = New System.Drawing.Point(178, 271)
        Me.txtIPPort.LookFeel = CustomControl.InputBox.enumLookAndFeel.Green
        Me.txtIPPort.MaxLength = 5
        Me.txtIPPort.Name = "txtIPPort"
        Me.txtIPPort.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtIPPort.Size = New System.Drawing.Size(201, 22)
        Me.txtIPPort.TabIndex = 96
        '
        'lblIPPort
        '
        Me.lblIPPort.Location = New System.Drawing.Point(25, 271)
        Me.lblIPPort.Name = "lblIPPort"
        Me.lblIPPort.Size = New System.Drawing.Size(147, 17)
        Me.lblIPPort.TabIndex = 95
        Me.lblIPPort.Text = "IP Port:"
        Me.lblIPPort.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtLongData1
        '
        Me.txtLongData1.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtLongData1.ClearIsBackSpace = False
        Me.txtLongData1.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtLongData1.Location = New System.Drawing.Point(178, 299)
        Me.txtLongData1.LookFeel = CustomControl.InputBox.enumLookAndFeel.Green
        Me.txtLongData1.MaxLength = 5
        Me.txtLongData1.Name = "txtLongData1"
        Me.txtLongData1.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtLongData1.Size = New System.Drawing.Size(201, 22)
        Me.txtLongData1.TabIndex = 98
        '
        'lblLongData1
        '
        Me.lblLongData1.Location = New System.Drawing.Point(25, 299)
        Me.lblLongData1.Name = "lblLongData1"
        Me.lblLongData1.Size = New System.Drawing.Size(147, 17)
        Me.lblLongData1.TabIndex = 97
        Me.lblLongData1.Text = "lblLongData1"
        Me.lblLongData1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblComboData1
        '
        Me.lblComboData1.Location = New System.Drawing.Point(25, 327)
        Me.lblComboData1.Name = "lblComboData1"
        Me.lblComboData1.Size = New System.Drawing.Size(147, 21)
        Me.lblComboData1.TabIndex = 100
        Me.lblComboData1.Text = "lblComboData1"
        Me.lblComboData1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comComboData1
        '
        Me.comComboData1.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comComboData1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comComboData1.FormattingEnabled = True
        Me.comComboData1.Location = New System.Drawing.Point(178, 327)
        Me.comComboData1.Name = "comComboData1"
        Me.comComboData1.Size = New System.Drawing.Size(201, 22)
        Me.comComboData1.TabIndex = 99
        Me.comComboData1.Tag = "1"
        '
        'lblUSBPort
        '
        Me.lblUSBPort.Location = New System.Drawing.Point(25, 353)
        Me.lblUSBPort.Name = "lblUSBPort"
        Me.lblUSBPort.Size = New System.Drawing.Size(147, 21)
        Me.lblUSBPort.TabIndex = 102
        Me.lblUSBPort.Text = "lblUSBPort"
        Me.lblUSBPort.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comUSBPort
        '
        Me.comUSBPort.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comUSBPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comUSBPort.FormattingEnabled = True
        Me.comUSBPort.Location = New System.Drawing.Point(178, 353)
        Me.comUSBPort.Name = "comUSBPort"
        Me.comUSBPort.Size = New System.Drawing.Size(201, 22)
        Me.comUSBPort.TabIndex = 101
        Me.comUSBPort.Tag = "1"
        '
        'txtStringData1
        '
        Me.txtStringData1.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtStringData1.ClearIsBackSpace = False
        Me.txtStringData1.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtStringData1.Location = New System.Drawing.Point(178, 381)
        Me.txtStringData1.LookFeel = CustomControl.InputBox.enumLookAndFeel.Green
        Me.txtStringData1.MaxLength = 200
        Me.txtStringData1.Name = "txtStringData1"
        Me.txtStringData1.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtStringData1.Size = New System.Drawing.Size(201, 22)
        Me.txtStringData1.TabIndex = 104
        '
        'lblStringData1
        '
        Me.lblStringData1.Location = New System.Drawing.Point(25, 381)
        Me.lblStringData1.Name = "lblStringData1"
        Me.lblStringData1.Size = New System.Drawing.Size(147, 17)
        Me.lblStringData1.TabIndex = 103
        Me.lblStringData1.Text = "lblStringData1"
        Me.lblStringData1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCDPort
        '
        Me.lblCDPort.Location = New System.Drawing.Point(25, 409)
        Me.lblCDPort.Name = "lblCDPort"
        Me.lblCDPort.Size = New System.Drawing.Size(147, 21)
        Me.lblCDPort.TabIndex = 106
        Me.lblCDPort.Text = "lblCDPort"
        Me.lblCDPort.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCDPort
        '
        Me.comCDPort.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCDPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCDPort.FormattingEnabled = True
        Me.comCDPort.Location = New System.Drawing.Point(178, 409)
        Me.comCDPort.Name = "comCDPort"
        Me.comCDPort.Size = New System.Drawing.Size(201, 22)
        Me.comCDPort.TabIndex = 105
        Me.comCDPort.Tag = "1"
        '
        'lblHandshake
        '
        Me.lblHandshake.Location = New System.Drawing.Point(25, 217)
        Me.lblHandshake.Name = "lblHandshake"
        Me.lblHandshake.Size = New System.Drawing.Size(147, 21)
        Me.lblHandshake.TabIndex = 108
        Me.lblHandshake.Text = "HandShake:"
        Me.lblHandshake.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comHandShake
        '
        Me.comHandShake.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comHandShake.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comHandShake.FormattingEnabled = True
        Me.comHandShake.Location = New System.Drawing.Point(178, 217)
        Me.comHandShake.Name = "comHandShake"
        Me.comHandShake.Size = New System.Drawing.Size(201, 22)
        Me.comHandShake.TabIndex = 107
        Me.comHandShake.Tag = "1"
        '
        'chkDtrEnable
        '
        Me.chkDtrEnable.AutoSize = True
        Me.chkDtrEnable.Location = New System.Drawing.Point(178, 34)
        Me.chkDtrEnable.Name = "chkDtrEnable"
        Me.chkDtrEnable.Size = New System.Drawing.Size(93, 19)
        Me.chkDtrEnable.TabIndex = 109
        Me.chkDtrEnable.Text = "DTR Enable"
        Me.chkDtrEnable.UseVisualStyleBackColor = True
        '
        'chkRTSEnable
        '
        Me.chkRTSEnable.AutoSize = True
        Me.chkRTSEnable.Location = New System.Drawing.Point(178, 84)
        Me.chkRTSEnable.Name = "chkRTSEnable"
        Me.chkRTSEnable.Size = New System.Drawing.Size(92, 19)
        Me.chkRTSEnable.TabIndex = 109
        Me.chkRTSEnable.Text = "RTS Enable"
        Me.chkRTSEnable.UseVisualStyleBackColor = True
        '
        'lblOPOSPort
        '
        Me.lblOPOSPort.Location = New System.Drawing.Point(25, 437)
        Me.lblOPOSPort.Name = "lblOPOSPort"
        Me.lblOPOSPort.Size = New System.Drawing.Size(147, 21)
        Me.lblOPOSPort.TabIndex = 111
        Me.lblOPOSPort.Text = "lblOPOSPort"
        Me.lblOPOSPort.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comOPOSPort
        '
        Me.comOPOSPort.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comOPOSPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comOPOSPort.FormattingEnabled = True
        Me.comOPOSPort.Location = New System.Drawing.Point(178, 437)
        Me.comOPOSPort.Name = "comOPOSPort"
        Me.comOPOSPort.Size = New System.Drawing.Size(201, 22)
        Me.comOPOSPort.TabIndex = 110
        Me.comOPOSPort.Tag = "1"
        '
        'btnTest
        '
        Me.btnTest.BackColor = System.Drawing.Color.Transparent
        Me.btnTest.Location = New System.Drawing.Point(424, 353)
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Size = New System.Drawing.Size(123, 30)
        Me.btnTest.TabIndex = 112
        Me.btnTest.Text = "Test"
        '
        'chkCardTagAsHex
        '
        Me.chkCardTagAsHex.AutoSize = True
        Me.chkCardTagAsHex.Location = New System.Drawing.Point(178, 57)
        Me.chkCardTagAsHex.Name = "chkCardTagAsHex"
        Me.chkCardTagAsHex.Size = New System.Drawing.Size(117, 19)
        Me.chkCardTagAsHex.TabIndex = 113
        Me.chkCardTagAsHex.Text = "Card Tag As Hex"
        Me.chkCardTagAsHex.UseVisualStyleBackColor = True
        '
        'lblProx2
        '
        Me.lblProx2.Location = New System.Drawing.Point(25, 501)
        Me.lblProx2.Name = "lblProx2"
        Me.lblProx2.Size = New System.Drawing.Size(147, 21)
        Me.lblProx2.TabIndex = 115
        Me.lblProx2.Text = "Label1"
        Me.lblProx2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKeyType1
        '
        Me.comKeyType1.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKeyType1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKeyType1.FormattingEnabled = True
        Me.comKeyType1.Location = New System.Drawing.Point(178, 501)
        Me.comKeyType1.Name = "comKeyType1"
        Me.comKeyType1.Size = New System.Drawing.Size(201, 22)
        Me.comKeyType1.TabIndex = 114
        Me.comKeyType1.Tag = "1"
        '
        'lblProx3
        '
        Me.lblProx3.Location = New System.Drawing.Point(25, 529)
        Me.lblProx3.Name = "lblProx3"
        Me.lblProx3.Size = New System.Drawing.Size(147, 21)
        Me.lblProx3.TabIndex = 117
        Me.lblProx3.Text = "Label2"
        Me.lblProx3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKeyNumber1
        '
        Me.comKeyNumber1.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKeyNumber1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKeyNumber1.FormattingEnabled = True
        Me.comKeyNumber1.Location = New System.Drawing.Point(178, 529)
        Me.comKeyNumber1.Name = "comKeyNumber1"
        Me.comKeyNumber1.Size = New System.Drawing.Size(201, 22)
        Me.comKeyNumber1.TabIndex = 116
        Me.comKeyNumber1.Tag = "1"
        '
        'txtAuthenticationKey
        '
        Me.txtAuthenticationKey.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtAuthenticationKey.ClearIsBackSpace = False
        Me.txtAuthenticationKey.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtAuthenticationKey.Location = New System.Drawing.Point(178, 473)
        Me.txtAuthenticationKey.LookFeel = CustomControl.InputBox.enumLookAndFeel.Green
        Me.txtAuthenticationKey.MaxLength = 200
        Me.txtAuthenticationKey.Name = "txtAuthenticationKey"
        Me.txtAuthenticationKey.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtAuthenticationKey.Size = New System.Drawing.Size(201, 22)
        Me.txtAuthenticationKey.TabIndex = 119
        '
        'lblProx1
        '
        Me.lblProx1.Location = New System.Drawing.Point(25, 473)
        Me.lblProx1.Name = "lblProx1"
        Me.lblProx1.Size = New System.Drawing.Size(147, 17)
        Me.lblProx1.TabIndex = 118
        Me.lblProx1.Text = "Label3"
        Me.lblProx1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtReadBlockNumber1
        '
        Me.txtReadBlockNumber1.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtReadBlockNumber1.ClearIsBackSpace = False
        Me.txtReadBlockNumber1.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtReadBlockNumber1.Location = New System.Drawing.Point(178, 557)
        Me.txtReadBlockNumber1.LookFeel = CustomControl.InputBox.enumLookAndFeel.Green
        Me.txtReadBlockNumber1.MaxLength = 200
        Me.txtReadBlockNumber1.Name = "txtReadBlockNumber1"
        Me.txtReadBlockNumber1.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtReadBlockNumber1.Size = New System.Drawing.Size(201, 22)
        Me.txtReadBlockNumber1.TabIndex = 121
        '
        'lblProx4
        '
        Me.lblProx4.Location = New System.Drawing.Point(25, 557)
        Me.lblProx4.Name = "lblProx4"
        Me.lblProx4.Size = New System.Drawing.Size(147, 17)
        Me.lblProx4.TabIndex = 120
        Me.lblProx4.Text = "Label4"
        Me.lblProx4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtReadStartPosition
        '
        Me.txtReadStartPosition.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtReadStartPosition.ClearIsBackSpace = False
        Me.txtReadStartPosition.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtReadStartPosition.Location = New System.Drawing.Point(178, 585)
        Me.txtReadStartPosition.LookFeel = CustomControl.InputBox.enumLookAndFeel.Green
        Me.txtReadStartPosition.MaxLength = 200
        Me.txtReadStartPosition.Name = "txtReadStartPosition"
        Me.txtReadStartPosition.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtReadStartPosition.Size = New System.Drawing.Size(201, 22)
        Me.txtReadStartPosition.TabIndex = 123
        '
        'lblProx5
        '
        Me.lblProx5.Location = New System.Drawing.Point(25, 585)
        Me.lblProx5.Name = "lblProx5"
        Me.lblProx5.Size = New System.Drawing.Size(147, 17)
        Me.lblProx5.TabIndex = 122
        Me.lblProx5.Text = "Label5"
        Me.lblProx5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtReadLength
        '
        Me.txtReadLength.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtReadLength.ClearIsBackSpace = False
        Me.txtReadLength.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtReadLength.Location = New System.Drawing.Point(178, 613)
        Me.txtReadLength.LookFeel = CustomControl.InputBox.enumLookAndFeel.Green
        Me.txtReadLength.MaxLength = 200
        Me.txtReadLength.Name = "txtReadLength"
        Me.txtReadLength.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtReadLength.Size = New System.Drawing.Size(201, 22)
        Me.txtReadLength.TabIndex = 125
        '
        'lblProx6
        '
        Me.lblProx6.Location = New System.Drawing.Point(25, 613)
        Me.lblProx6.Name = "lblProx6"
        Me.lblProx6.Size = New System.Drawing.Size(147, 17)
        Me.lblProx6.TabIndex = 124
        Me.lblProx6.Text = "Label6"
        Me.lblProx6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSector1
        '
        Me.txtSector1.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtSector1.ClearIsBackSpace = False
        Me.txtSector1.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtSector1.Location = New System.Drawing.Point(178, 641)
        Me.txtSector1.LookFeel = CustomControl.InputBox.enumLookAndFeel.Green
        Me.txtSector1.MaxLength = 200
        Me.txtSector1.Name = "txtSector1"
        Me.txtSector1.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtSector1.Size = New System.Drawing.Size(201, 22)
        Me.txtSector1.TabIndex = 127
        '
        'lblProx7
        '
        Me.lblProx7.Location = New System.Drawing.Point(25, 641)
        Me.lblProx7.Name = "lblProx7"
        Me.lblProx7.Size = New System.Drawing.Size(147, 17)
        Me.lblProx7.TabIndex = 126
        Me.lblProx7.Text = "Label6"
        Me.lblProx7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmExternalDevices
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(605, 713)
        Me.Controls.Add(Me.txtSector1)
        Me.Controls.Add(Me.lblProx7)
        Me.Controls.Add(Me.txtReadLength)
        Me.Controls.Add(Me.lblProx6)
        Me.Controls.Add(Me.txtReadStartPosition)
        Me.Controls.Add(Me.lblProx5)
        Me.Controls.Add(Me.txtReadBlockNumber1)
        Me.Controls.Add(Me.lblProx4)
        Me.Controls.Add(Me.txtAuthenticationKey)
        Me.Controls.Add(Me.lblProx1)
        Me.Controls.Add(Me.lblProx3)
        Me.Controls.Add(Me.comKeyNumber1)
        Me.Controls.Add(Me.lblProx2)
        Me.Controls.Add(Me.comKeyType1)
        Me.Controls.Add(Me.chkCardTagAsHex)
        Me.Controls.Add(Me.btnTest)
        Me.Controls.Add(Me.lblOPOSPort)
        Me.Controls.Add(Me.comOPOSPort)
        Me.Controls.Add(Me.chkRTSEnable)
        Me.Controls.Add(Me.chkDtrEnable)
        Me.Controls.Add(Me.lblHandshake)
        Me.Controls.Add(Me.comHandShake)
        Me.Controls.Add(Me.lblCDPort)
        Me.Controls.Add(Me.comCDPort)
        Me.Controls.Add(Me.txtStringData1)
        Me.Controls.Add(Me.lblStringData1)
        Me.Controls.Add(Me.lblUSBPort)
        Me.Controls.Add(Me.comUSBPort)
        Me.Controls.Add(Me.lblComboData1)
        Me.Controls.Add(Me.comComboData1)
        Me.Controls.Add(Me.txtLongData1)
        Me.Controls.Add(Me.lblLongData1)
        Me.Controls.Add(Me.txtIPPort)
        Me.Controls.Add(Me.lblIPPort)
        Me.Controls.Add(Me.lblStopBits)
        Me.Controls.Add(Me.comStopBits)
        Me.Controls.Add(Me.lblDataBits)
        Me.Controls.Add(Me.comDataBits)
        Me.Controls.Add(Me.lblParity)
        Me.Controls.Add(Me.comParity)
        Me.Controls.Add(Me.lblCommsMode)
        Me.Controls.Add(Me.comCommsMode)
        Me.Controls.Add(Me.lblBaudRate)
        Me.Controls.Add(Me.comBaudRate)
        Me.Controls.Add(Me.lblComPort)
        Me.Controls.Add(Me.comSerialPort)
        Me.Controls.Add(Me.txtIPAddress)
        Me.Controls.Add(Me.lblIPAddress)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmExternalDevices"
        Me.OKButtonVisible = True
        Me.Title = "EFT Devices"
        Me.WantDeleteConfirmation = False
        Me.Controls.SetChildIndex(Me.lblIPAddress, 0)
        Me.Controls.SetChildIndex(Me.txtIPAddress, 0)
        Me.Controls.SetChildIndex(Me.comSerialPort, 0)
        Me.Controls.SetChildIndex(Me.lblComPort, 0)
        Me.Controls.SetChildIndex(Me.comBaudRate, 0)
        Me.Controls.SetChildIndex(Me.lblBaudRate, 0)
        Me.Controls.SetChildIndex(Me.comCommsMode, 0)
        Me.Controls.SetChildIndex(Me.lblCommsMode, 0)
        Me.Controls.SetChildIndex(Me.comParity, 0)
        Me.Controls.SetChildIndex(Me.lblParity, 0)
        Me.Controls.SetChildIndex(Me.comDataBits, 0)
        Me.Controls.SetChildIndex(Me.lblDataBits, 0)
        Me.Controls.SetChildIndex(Me.comStopBits, 0)
        Me.Controls.SetChildIndex(Me.lblStopBits, 0)
        Me.Controls.SetChildIndex(Me.lblIPPort, 0)
        Me.Controls.SetChildIndex(Me.txtIPPort, 0)
        Me.Controls.SetChildIndex(Me.lblLongData1, 0)
        Me.Controls.SetChildIndex(Me.txtLongData1, 0)
        Me.Controls.SetChildIndex(Me.comComboData1, 0)
        Me.Controls.SetChildIndex(Me.lblComboData1, 0)
        Me.Controls.SetChildIndex(Me.comUSBPort, 0)
        Me.Controls.SetChildIndex(Me.lblUSBPort, 0)
        Me.Controls.SetChildIndex(Me.lblStringData1, 0)
        Me.Controls.SetChildIndex(Me.txtStringData1, 0)
        Me.Controls.SetChildIndex(Me.comCDPort, 0)
        Me.Controls.SetChildIndex(Me.lblCDPort, 0)
        Me.Controls.SetChildIndex(Me.comHandShake, 0)
        Me.Controls.SetChildIndex(Me.lblHandshake, 0)
        Me.Controls.SetChildIndex(Me.chkDtrEnable, 0)
        Me.Controls.SetChildIndex(Me.chkRTSEnable, 0)
        Me.Controls.SetChildIndex(Me.comOPOSPort, 0)
        Me.Controls.SetChildIndex(Me.lblOPOSPort, 0)
        Me.Controls.SetChildIndex(Me.btnTest, 0)
        Me.Controls.SetChildIndex(Me.chkCardTagAsHex, 0)
        Me.Controls.SetChildIndex(Me.comKeyType1, 0)
        Me.Controls.SetChildIndex(Me.lblProx2, 0)
        Me.Controls.SetChildIndex(Me.comKeyNumber1, 0)
        Me.Controls.SetChildIndex(Me.lblProx3, 0)
        Me.Controls.SetChildIndex(Me.lblProx1, 0)
        Me.Controls.SetChildIndex(Me.txtAuthenticationKey, 0)
        Me.Controls.SetChildIndex(Me.lblProx4, 0)
        Me.Controls.SetChildIndex(Me.txtReadBlockNumber1, 0)
        Me.Controls.SetChildIndex(Me.lblProx5, 0)
        Me.Controls.SetChildIndex(Me.txtReadStartPosition, 0)
        Me.Controls.SetChildIndex(Me.lblProx6, 0)
        Me.Controls.SetChildIndex(Me.txtReadLength, 0)
        Me.Controls.SetChildIndex(Me.lblProx7, 0)
        Me.Controls.SetChildIndex(Me.txtSector1, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtIPAddress As CustomControl.InputBox
    Friend WithEvents lblIPAddress As System.Windows.Forms.Label
    Friend WithEvents lblBaudRate As System.Windows.Forms.Label
    Friend WithEvents comBaudRate As CustomControl.ComboBoxEx
    Friend WithEvents lblComPort As System.Windows.Forms.Label
    Friend WithEvents comSerialPort As CustomControl.ComboBoxEx
    Friend WithEvents lblCommsMode As System.Windows.Forms.Label
    Friend WithEvents comCommsMode As CustomControl.ComboBoxEx
    Friend WithEvents lblParity As System.Windows.Forms.Label
    Friend WithEvents comParity As CustomControl.ComboBoxEx
    Friend WithEvents lblDataBits As System.Windows.Forms.Label
    Friend WithEvents comDataBits As CustomControl.ComboBoxEx
    Friend WithEvents lblStopBits As System.Windows.Forms.Label
    Friend WithEvents comStopBits As CustomControl.ComboBoxEx
    Friend WithEvents txtIPPort As CustomControl.InputBox
    Friend WithEvents lblIPPort As System.Windows.Forms.Label
    Friend WithEvents txtLongData1 As CustomControl.InputBox
    Friend WithEvents lblLongData1 As System.Windows.Forms.Label
    Friend WithEvents lblComboData1 As System.Windows.Forms.Label
    Friend WithEvents comComboData1 As CustomControl.ComboBoxEx
    Friend WithEvents lblUSBPort As System.Windows.Forms.Label
    Friend WithEvents comUSBPort As CustomControl.ComboBoxEx
    Friend WithEvents txtStringData1 As CustomControl.InputBox
    Friend WithEvents lblStringData1 As System.Windows.Forms.Label
    Friend WithEvents lblCDPort As System.Windows.Forms.Label
    Friend WithEvents comCDPort As CustomControl.ComboBoxEx
    Friend WithEvents lblHandshake As System.Windows.Forms.Label
    Friend WithEvents comHandShake As CustomControl.ComboBoxEx
    Friend WithEvents chkDtrEnable As System.Windows.Forms.CheckBox
    Friend WithEvents chkRTSEnable As System.Windows.Forms.CheckBox
    Friend WithEvents lblOPOSPort As System.Windows.Forms.Label
    Friend WithEvents comOPOSPort As CustomControl.ComboBoxEx
    Friend WithEvents btnTest As CustomControl.fsButton
    Friend WithEvents chkCardTagAsHex As System.Windows.Forms.CheckBox
    Friend WithEvents lblProx2 As System.Windows.Forms.Label
    Friend WithEvents comKeyType1 As CustomControl.ComboBoxEx
    Friend WithEvents lblProx3 As System.Windows.Forms.Label
    Friend WithEvents comKeyNumber1 As CustomControl.ComboBoxEx
    Friend WithEvents txtAuthenticationKey As CustomControl.InputBox
    Friend WithEvents lblProx1 As System.Windows.Forms.Label
    Friend WithEvents txtReadBlockNumber1 As CustomControl.InputBox
    Friend WithEvents lblProx4 As System.Windows.Forms.Label
    Friend WithEvents txtReadStartPosition As CustomControl.InputBox
    Friend WithEvents lblProx5 As System.Windows.Forms.Label
    Friend WithEvents txtReadLength As CustomControl.InputBox
    Friend WithEvents lblProx6 As System.Windows.Forms.Label
    Friend WithEvents txtSector1 As CustomControl.InputBox
    Friend WithEvents lblProx7 As System.Windows.Forms.Label
End Class
