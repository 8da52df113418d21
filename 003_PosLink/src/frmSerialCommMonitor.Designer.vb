<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSerialCommMonitor
    Inherits frmPopupBase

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
        Me.chkRTSEnable = New System.Windows.Forms.CheckBox()
        Me.chkDtrEnable = New System.Windows.Forms.CheckBox()
        Me.lblHandshake = New System.Windows.Forms.Label()
        Me.comHandShake = New CustomControl.ComboBoxEx()
        Me.lblStopBits = New System.Windows.Forms.Label()
        Me.comStopBits = New CustomControl.ComboBoxEx()
        Me.lblDataBits = New System.Windows.Forms.Label()
        Me.comDataBits = New CustomControl.ComboBoxEx()
        Me.lblParity = New System.Windows.Forms.Label()
        Me.comParity = New CustomControl.ComboBoxEx()
        Me.lblBaudRate = New System.Windows.Forms.Label()
        Me.comBaudRate = New CustomControl.ComboBoxEx()
        Me.lblComPort = New System.Windows.Forms.Label()
        Me.comSerialPort = New CustomControl.ComboBoxEx()
        Me.btnOpenPort = New System.Windows.Forms.Button()
        Me.btnClosePort = New System.Windows.Forms.Button()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = DirectCast(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = DirectCast(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = DirectCast(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = DirectCast(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.LedDSR = New CustomControl.Led()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LedCTS = New CustomControl.Led()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Ledopen = New CustomControl.Led()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.LedCDHolding = New CustomControl.Led()
        Me.txtBytes = New System.Windows.Forms.TextBox()
        Me.btnSendBytes = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.txtSendString = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.LedCDHoldingout = New CustomControl.Led()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.LedOpenOut = New CustomControl.Led()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.LedCTSOut = New CustomControl.Led()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.LedDSROut = New CustomControl.Led()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.comSerialPortOut = New CustomControl.ComboBoxEx()
        Me.SuspendLayout()
        '
        'chkRTSEnable
        '
        Me.chkRTSEnable.AutoSize = True
        Me.chkRTSEnable.BackColor = System.Drawing.Color.Transparent
        Me.chkRTSEnable.Location = New System.Drawing.Point(21, 207)
        Me.chkRTSEnable.Name = "chkRTSEnable"
        Me.chkRTSEnable.Size = New System.Drawing.Size(101, 20)
        Me.chkRTSEnable.TabIndex = 122
        Me.chkRTSEnable.Text = "RTS Enable"
        Me.chkRTSEnable.UseVisualStyleBackColor = False
        '
        'chkDtrEnable
        '
        Me.chkDtrEnable.AutoSize = True
        Me.chkDtrEnable.BackColor = System.Drawing.Color.Transparent
        Me.chkDtrEnable.Location = New System.Drawing.Point(128, 207)
        Me.chkDtrEnable.Name = "chkDtrEnable"
        Me.chkDtrEnable.Size = New System.Drawing.Size(102, 20)
        Me.chkDtrEnable.TabIndex = 123
        Me.chkDtrEnable.Text = "DTR Enable"
        Me.chkDtrEnable.UseVisualStyleBackColor = False
        '
        'lblHandshake
        '
        Me.lblHandshake.BackColor = System.Drawing.Color.Transparent
        Me.lblHandshake.Location = New System.Drawing.Point(15, 178)
        Me.lblHandshake.Name = "lblHandshake"
        Me.lblHandshake.Size = New System.Drawing.Size(147, 21)
        Me.lblHandshake.TabIndex = 121
        Me.lblHandshake.Text = "HandShake:"
        Me.lblHandshake.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comHandShake
        '
        Me.comHandShake.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comHandShake.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comHandShake.FormattingEnabled = True
        Me.comHandShake.Location = New System.Drawing.Point(168, 178)
        Me.comHandShake.Name = "comHandShake"
        Me.comHandShake.Size = New System.Drawing.Size(201, 23)
        Me.comHandShake.TabIndex = 120
        Me.comHandShake.Tag = "1"
        '
        'lblStopBits
        '
        Me.lblStopBits.BackColor = System.Drawing.Color.Transparent
        Me.lblStopBits.Location = New System.Drawing.Point(15, 153)
        Me.lblStopBits.Name = "lblStopBits"
        Me.lblStopBits.Size = New System.Drawing.Size(147, 21)
        Me.lblStopBits.TabIndex = 119
        Me.lblStopBits.Text = "Stop Bits:"
        Me.lblStopBits.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comStopBits
        '
        Me.comStopBits.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comStopBits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comStopBits.FormattingEnabled = True
        Me.comStopBits.Location = New System.Drawing.Point(168, 153)
        Me.comStopBits.Name = "comStopBits"
        Me.comStopBits.Size = New System.Drawing.Size(201, 23)
        Me.comStopBits.TabIndex = 118
        Me.comStopBits.Tag = "1"
        '
        'lblDataBits
        '
        Me.lblDataBits.BackColor = System.Drawing.Color.Transparent
        Me.lblDataBits.Location = New System.Drawing.Point(15, 99)
        Me.lblDataBits.Name = "lblDataBits"
        Me.lblDataBits.Size = New System.Drawing.Size(147, 21)
        Me.lblDataBits.TabIndex = 117
        Me.lblDataBits.Text = "Data Bits:"
        Me.lblDataBits.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comDataBits
        '
        Me.comDataBits.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comDataBits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comDataBits.FormattingEnabled = True
        Me.comDataBits.Location = New System.Drawing.Point(168, 99)
        Me.comDataBits.Name = "comDataBits"
        Me.comDataBits.Size = New System.Drawing.Size(201, 23)
        Me.comDataBits.TabIndex = 116
        Me.comDataBits.Tag = "1"
        '
        'lblParity
        '
        Me.lblParity.BackColor = System.Drawing.Color.Transparent
        Me.lblParity.Location = New System.Drawing.Point(15, 126)
        Me.lblParity.Name = "lblParity"
        Me.lblParity.Size = New System.Drawing.Size(147, 21)
        Me.lblParity.TabIndex = 115
        Me.lblParity.Text = "Parity:"
        Me.lblParity.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comParity
        '
        Me.comParity.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comParity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comParity.FormattingEnabled = True
        Me.comParity.Location = New System.Drawing.Point(168, 126)
        Me.comParity.Name = "comParity"
        Me.comParity.Size = New System.Drawing.Size(201, 23)
        Me.comParity.TabIndex = 114
        Me.comParity.Tag = "1"
        '
        'lblBaudRate
        '
        Me.lblBaudRate.BackColor = System.Drawing.Color.Transparent
        Me.lblBaudRate.Location = New System.Drawing.Point(15, 72)
        Me.lblBaudRate.Name = "lblBaudRate"
        Me.lblBaudRate.Size = New System.Drawing.Size(147, 21)
        Me.lblBaudRate.TabIndex = 113
        Me.lblBaudRate.Text = "Baud Rate:"
        Me.lblBaudRate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comBaudRate
        '
        Me.comBaudRate.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comBaudRate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comBaudRate.FormattingEnabled = True
        Me.comBaudRate.Location = New System.Drawing.Point(168, 72)
        Me.comBaudRate.Name = "comBaudRate"
        Me.comBaudRate.Size = New System.Drawing.Size(201, 23)
        Me.comBaudRate.TabIndex = 112
        Me.comBaudRate.Tag = "1"
        '
        'lblComPort
        '
        Me.lblComPort.BackColor = System.Drawing.Color.Transparent
        Me.lblComPort.Location = New System.Drawing.Point(15, 45)
        Me.lblComPort.Name = "lblComPort"
        Me.lblComPort.Size = New System.Drawing.Size(147, 21)
        Me.lblComPort.TabIndex = 111
        Me.lblComPort.Text = "Com Port:"
        Me.lblComPort.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comSerialPort
        '
        Me.comSerialPort.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comSerialPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comSerialPort.FormattingEnabled = True
        Me.comSerialPort.Location = New System.Drawing.Point(168, 45)
        Me.comSerialPort.Name = "comSerialPort"
        Me.comSerialPort.Size = New System.Drawing.Size(201, 23)
        Me.comSerialPort.TabIndex = 110
        Me.comSerialPort.Tag = "1"
        '
        'btnOpenPort
        '
        Me.btnOpenPort.Location = New System.Drawing.Point(16, 264)
        Me.btnOpenPort.Name = "btnOpenPort"
        Me.btnOpenPort.Size = New System.Drawing.Size(116, 23)
        Me.btnOpenPort.TabIndex = 124
        Me.btnOpenPort.Text = "Open Port"
        Me.btnOpenPort.UseVisualStyleBackColor = True
        '
        'btnClosePort
        '
        Me.btnClosePort.Location = New System.Drawing.Point(138, 264)
        Me.btnClosePort.Name = "btnClosePort"
        Me.btnClosePort.Size = New System.Drawing.Size(116, 23)
        Me.btnClosePort.TabIndex = 125
        Me.btnClosePort.Text = "Close Port"
        Me.btnClosePort.UseVisualStyleBackColor = True
        '
        'ListView1
        '
        Me.ListView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4})
        Me.ListView1.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ListView1.Location = New System.Drawing.Point(18, 293)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(777, 123)
        Me.ListView1.TabIndex = 126
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "POS"
        Me.ColumnHeader1.Width = 100
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "CHAR"
        Me.ColumnHeader2.Width = 100
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "ASCII"
        Me.ColumnHeader3.Width = 100
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Time"
        '
        'LedDSR
        '
        Me.LedDSR.Active = True
        Me.LedDSR.BackColor = System.Drawing.Color.Transparent
        Me.LedDSR.ColorOff = System.Drawing.SystemColors.Control
        Me.LedDSR.ColorOn = System.Drawing.Color.Red
        Me.LedDSR.Flash = False
        Me.LedDSR.Location = New System.Drawing.Point(133, 233)
        Me.LedDSR.Name = "LedDSR"
        Me.LedDSR.Size = New System.Drawing.Size(23, 23)
        Me.LedDSR.TabIndex = 127
        Me.LedDSR.Text = "Led1"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(90, 237)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(37, 16)
        Me.Label1.TabIndex = 128
        Me.Label1.Text = "DSR"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(170, 237)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(35, 16)
        Me.Label2.TabIndex = 130
        Me.Label2.Text = "CTS"
        '
        'LedCTS
        '
        Me.LedCTS.Active = True
        Me.LedCTS.BackColor = System.Drawing.Color.Transparent
        Me.LedCTS.ColorOff = System.Drawing.SystemColors.Control
        Me.LedCTS.ColorOn = System.Drawing.Color.Red
        Me.LedCTS.Flash = False
        Me.LedCTS.Location = New System.Drawing.Point(213, 233)
        Me.LedCTS.Name = "LedCTS"
        Me.LedCTS.Size = New System.Drawing.Size(23, 23)
        Me.LedCTS.TabIndex = 129
        Me.LedCTS.Text = "Led1"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(17, 237)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(41, 16)
        Me.Label3.TabIndex = 132
        Me.Label3.Text = "Open"
        '
        'Ledopen
        '
        Me.Ledopen.Active = True
        Me.Ledopen.BackColor = System.Drawing.Color.Transparent
        Me.Ledopen.ColorOff = System.Drawing.SystemColors.Control
        Me.Ledopen.ColorOn = System.Drawing.Color.Red
        Me.Ledopen.Flash = False
        Me.Ledopen.Location = New System.Drawing.Point(60, 233)
        Me.Ledopen.Name = "Ledopen"
        Me.Ledopen.Size = New System.Drawing.Size(23, 23)
        Me.Ledopen.TabIndex = 131
        Me.Ledopen.Text = "Led1"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(249, 237)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(27, 16)
        Me.Label4.TabIndex = 134
        Me.Label4.Text = "CD"
        '
        'LedCDHolding
        '
        Me.LedCDHolding.Active = True
        Me.LedCDHolding.BackColor = System.Drawing.Color.Transparent
        Me.LedCDHolding.ColorOff = System.Drawing.SystemColors.Control
        Me.LedCDHolding.ColorOn = System.Drawing.Color.Red
        Me.LedCDHolding.Flash = False
        Me.LedCDHolding.Location = New System.Drawing.Point(282, 233)
        Me.LedCDHolding.Name = "LedCDHolding"
        Me.LedCDHolding.Size = New System.Drawing.Size(23, 23)
        Me.LedCDHolding.TabIndex = 133
        Me.LedCDHolding.Text = "Led1"
        '
        'txtBytes
        '
        Me.txtBytes.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtBytes.Location = New System.Drawing.Point(18, 423)
        Me.txtBytes.Name = "txtBytes"
        Me.txtBytes.Size = New System.Drawing.Size(310, 22)
        Me.txtBytes.TabIndex = 135
        '
        'btnSendBytes
        '
        Me.btnSendBytes.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnSendBytes.Location = New System.Drawing.Point(334, 422)
        Me.btnSendBytes.Name = "btnSendBytes"
        Me.btnSendBytes.Size = New System.Drawing.Size(116, 23)
        Me.btnSendBytes.TabIndex = 136
        Me.btnSendBytes.Text = "Send Bytes"
        Me.btnSendBytes.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Location = New System.Drawing.Point(456, 425)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(289, 16)
        Me.Label5.TabIndex = 137
        Me.Label5.Text = "bytes IE (02/05/06/163) needs to be HEX values"
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(334, 449)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(116, 23)
        Me.Button1.TabIndex = 139
        Me.Button1.Text = "Send String"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'txtSendString
        '
        Me.txtSendString.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtSendString.Location = New System.Drawing.Point(18, 450)
        Me.txtSendString.Name = "txtSendString"
        Me.txtSendString.Size = New System.Drawing.Size(310, 22)
        Me.txtSendString.TabIndex = 138
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(658, 235)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(27, 16)
        Me.Label6.TabIndex = 161
        Me.Label6.Text = "CD"
        '
        'LedCDHoldingout
        '
        Me.LedCDHoldingout.Active = True
        Me.LedCDHoldingout.BackColor = System.Drawing.Color.Transparent
        Me.LedCDHoldingout.ColorOff = System.Drawing.SystemColors.Control
        Me.LedCDHoldingout.ColorOn = System.Drawing.Color.Red
        Me.LedCDHoldingout.Flash = False
        Me.LedCDHoldingout.Location = New System.Drawing.Point(691, 231)
        Me.LedCDHoldingout.Name = "LedCDHoldingout"
        Me.LedCDHoldingout.Size = New System.Drawing.Size(23, 23)
        Me.LedCDHoldingout.TabIndex = 160
        Me.LedCDHoldingout.Text = "Led1"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(426, 235)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(41, 16)
        Me.Label7.TabIndex = 159
        Me.Label7.Text = "Open"
        '
        'LedOpenOut
        '
        Me.LedOpenOut.Active = True
        Me.LedOpenOut.BackColor = System.Drawing.Color.Transparent
        Me.LedOpenOut.ColorOff = System.Drawing.SystemColors.Control
        Me.LedOpenOut.ColorOn = System.Drawing.Color.Red
        Me.LedOpenOut.Flash = False
        Me.LedOpenOut.Location = New System.Drawing.Point(469, 231)
        Me.LedOpenOut.Name = "LedOpenOut"
        Me.LedOpenOut.Size = New System.Drawing.Size(23, 23)
        Me.LedOpenOut.TabIndex = 158
        Me.LedOpenOut.Text = "LedOpenOut"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Location = New System.Drawing.Point(579, 235)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(35, 16)
        Me.Label8.TabIndex = 157
        Me.Label8.Text = "CTS"
        '
        'LedCTSOut
        '
        Me.LedCTSOut.Active = True
        Me.LedCTSOut.BackColor = System.Drawing.Color.Transparent
        Me.LedCTSOut.ColorOff = System.Drawing.SystemColors.Control
        Me.LedCTSOut.ColorOn = System.Drawing.Color.Red
        Me.LedCTSOut.Flash = False
        Me.LedCTSOut.Location = New System.Drawing.Point(622, 231)
        Me.LedCTSOut.Name = "LedCTSOut"
        Me.LedCTSOut.Size = New System.Drawing.Size(23, 23)
        Me.LedCTSOut.TabIndex = 156
        Me.LedCTSOut.Text = "Led1"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Location = New System.Drawing.Point(499, 235)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(37, 16)
        Me.Label9.TabIndex = 155
        Me.Label9.Text = "DSR"
        '
        'LedDSROut
        '
        Me.LedDSROut.Active = True
        Me.LedDSROut.BackColor = System.Drawing.Color.Transparent
        Me.LedDSROut.ColorOff = System.Drawing.SystemColors.Control
        Me.LedDSROut.ColorOn = System.Drawing.Color.Red
        Me.LedDSROut.Flash = False
        Me.LedDSROut.Location = New System.Drawing.Point(542, 231)
        Me.LedDSROut.Name = "LedDSROut"
        Me.LedDSROut.Size = New System.Drawing.Size(23, 23)
        Me.LedDSROut.TabIndex = 154
        Me.LedDSROut.Text = "Led1"
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.Color.Transparent
        Me.Label15.Location = New System.Drawing.Point(424, 43)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(147, 21)
        Me.Label15.TabIndex = 141
        Me.Label15.Text = "Com Port:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comSerialPortOut
        '
        Me.comSerialPortOut.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comSerialPortOut.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comSerialPortOut.FormattingEnabled = True
        Me.comSerialPortOut.Location = New System.Drawing.Point(577, 43)
        Me.comSerialPortOut.Name = "comSerialPortOut"
        Me.comSerialPortOut.Size = New System.Drawing.Size(201, 23)
        Me.comSerialPortOut.TabIndex = 140
        Me.comSerialPortOut.Tag = "1"
        '
        'frmSerialCommMonitor
        '
        Me.ClientSize = New System.Drawing.Size(810, 492)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.LedCDHoldingout)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.LedOpenOut)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.LedCTSOut)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.LedDSROut)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.comSerialPortOut)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.txtSendString)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.btnSendBytes)
        Me.Controls.Add(Me.txtBytes)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.LedCDHolding)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Ledopen)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.LedCTS)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LedDSR)
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.btnClosePort)
        Me.Controls.Add(Me.btnOpenPort)
        Me.Controls.Add(Me.chkRTSEnable)
        Me.Controls.Add(Me.chkDtrEnable)
        Me.Controls.Add(Me.lblHandshake)
        Me.Controls.Add(Me.comHandShake)
        Me.Controls.Add(Me.lblStopBits)
        Me.Controls.Add(Me.comStopBits)
        Me.Controls.Add(Me.lblDataBits)
        Me.Controls.Add(Me.comDataBits)
        Me.Controls.Add(Me.lblParity)
        Me.Controls.Add(Me.comParity)
        Me.Controls.Add(Me.lblBaudRate)
        Me.Controls.Add(Me.comBaudRate)
        Me.Controls.Add(Me.lblComPort)
        Me.Controls.Add(Me.comSerialPort)
        Me.Margin = New System.Windows.Forms.Padding(8, 10, 8, 10)
        Me.Name = "frmSerialCommMonitor"
        Me.Title = "Serial Port Monitor"
        Me.WantExitButton = False
        Me.Controls.SetChildIndex(Me.comSerialPort, 0)
        Me.Controls.SetChildIndex(Me.lblComPort, 0)
        Me.Controls.SetChildIndex(Me.comBaudRate, 0)
        Me.Controls.SetChildIndex(Me.lblBaudRate, 0)
        Me.Controls.SetChildIndex(Me.comParity, 0)
        Me.Controls.SetChildIndex(Me.lblParity, 0)
        Me.Controls.SetChildIndex(Me.comDataBits, 0)
        Me.Controls.SetChildIndex(Me.lblDataBits, 0)
        Me.Controls.SetChildIndex(Me.comStopBits, 0)
        Me.Controls.SetChildIndex(Me.lblStopBits, 0)
        Me.Controls.SetChildIndex(Me.comHandShake, 0)
        Me.Controls.SetChildIndex(Me.lblHandshake, 0)
        Me.Controls.SetChildIndex(Me.chkDtrEnable, 0)
        Me.Controls.SetChildIndex(Me.chkRTSEnable, 0)
        Me.Controls.SetChildIndex(Me.btnOpenPort, 0)
        Me.Controls.SetChildIndex(Me.btnClosePort, 0)
        Me.Controls.SetChildIndex(Me.ListView1, 0)
        Me.Controls.SetChildIndex(Me.LedDSR, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.LedCTS, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.Ledopen, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.LedCDHolding, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.txtBytes, 0)
        Me.Controls.SetChildIndex(Me.btnSendBytes, 0)
        Me.Controls.SetChildIndex(Me.Label5, 0)
        Me.Controls.SetChildIndex(Me.txtSendString, 0)
        Me.Controls.SetChildIndex(Me.Button1, 0)
        Me.Controls.SetChildIndex(Me.comSerialPortOut, 0)
        Me.Controls.SetChildIndex(Me.Label15, 0)
        Me.Controls.SetChildIndex(Me.LedDSROut, 0)
        Me.Controls.SetChildIndex(Me.Label9, 0)
        Me.Controls.SetChildIndex(Me.LedCTSOut, 0)
        Me.Controls.SetChildIndex(Me.Label8, 0)
        Me.Controls.SetChildIndex(Me.LedOpenOut, 0)
        Me.Controls.SetChildIndex(Me.Label7, 0)
        Me.Controls.SetChildIndex(Me.LedCDHoldingout, 0)
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkRTSEnable As System.Windows.Forms.CheckBox
    Friend WithEvents chkDtrEnable As System.Windows.Forms.CheckBox
    Friend WithEvents lblHandshake As System.Windows.Forms.Label
    Friend WithEvents comHandShake As CustomControl.ComboBoxEx
    Friend WithEvents lblStopBits As System.Windows.Forms.Label
    Friend WithEvents comStopBits As CustomControl.ComboBoxEx
    Friend WithEvents lblDataBits As System.Windows.Forms.Label
    Friend WithEvents comDataBits As CustomControl.ComboBoxEx
    Friend WithEvents lblParity As System.Windows.Forms.Label
    Friend WithEvents comParity As CustomControl.ComboBoxEx
    Friend WithEvents lblBaudRate As System.Windows.Forms.Label
    Friend WithEvents comBaudRate As CustomControl.ComboBoxEx
    Friend WithEvents lblComPort As System.Windows.Forms.Label
    Friend WithEvents comSerialPort As CustomControl.ComboBoxEx
    Friend WithEvents btnOpenPort As System.Windows.Forms.Button
    Friend WithEvents btnClosePort As System.Windows.Forms.Button
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents LedDSR As CustomControl.Led
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LedCTS As CustomControl.Led
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Ledopen As CustomControl.Led
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents LedCDHolding As CustomControl.Led
    Friend WithEvents txtBytes As System.Windows.Forms.TextBox
    Friend WithEvents btnSendBytes As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents txtSendString As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents LedCDHoldingout As CustomControl.Led
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents LedOpenOut As CustomControl.Led
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents LedCTSOut As CustomControl.Led
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents LedDSROut As CustomControl.Led
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents comSerialPortOut As CustomControl.ComboBoxEx
End Class
