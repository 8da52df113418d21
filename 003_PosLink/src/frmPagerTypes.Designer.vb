<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPagerTypes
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
        Me.Label2 = New System.Windows.Forms.Label()
        Me.comPagerType = New CustomControl.ComboBoxEx()
        Me.txtDescription = New CustomControl.InputBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.comCommsType = New CustomControl.ComboBoxEx()
        Me.lblComPort = New System.Windows.Forms.Label()
        Me.comCOMPort = New CustomControl.ComboBoxEx()
        Me.lblBaudRate = New System.Windows.Forms.Label()
        Me.comBaudRate = New CustomControl.ComboBoxEx()
        Me.lblDataBits = New System.Windows.Forms.Label()
        Me.comDataBits = New CustomControl.ComboBoxEx()
        Me.lblStopBits = New System.Windows.Forms.Label()
        Me.comStopBits = New CustomControl.ComboBoxEx()
        Me.lblParity = New System.Windows.Forms.Label()
        Me.comParity = New CustomControl.ComboBoxEx()
        Me.lblHandshake = New System.Windows.Forms.Label()
        Me.comHandShake = New CustomControl.ComboBoxEx()
        Me.lblAttachedTo = New System.Windows.Forms.Label()
        Me.comAttachedToDevice = New CustomControl.ComboBoxEx()
        Me.chkDTREnable = New System.Windows.Forms.CheckBox()
        Me.chkRTSEnable = New System.Windows.Forms.CheckBox()
        Me.txtIPAddress = New CustomControl.InputBox()
        Me.lblIPAddress = New System.Windows.Forms.Label()
        Me.txtSystemID = New CustomControl.InputBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.comPagerMode = New CustomControl.ComboBoxEx()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(32, 40)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(185, 23)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Pager Type No:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(224, 40)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(106, 24)
        Me.txtOffset.TabIndex = 76
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(12, 101)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(204, 24)
        Me.Label2.TabIndex = 86
        Me.Label2.Text = "Pager Type:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comPagerType
        '
        Me.comPagerType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comPagerType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comPagerType.FormattingEnabled = True
        Me.comPagerType.Location = New System.Drawing.Point(224, 101)
        Me.comPagerType.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.comPagerType.Name = "comPagerType"
        Me.comPagerType.Size = New System.Drawing.Size(269, 25)
        Me.comPagerType.TabIndex = 85
        '
        'txtDescription
        '
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.Location = New System.Drawing.Point(224, 71)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.AlwaysOn
        Me.txtDescription.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtDescription.MaxLength = 40
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.Alphanumeric
        Me.txtDescription.Size = New System.Drawing.Size(350, 24)
        Me.txtDescription.TabIndex = 81
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(12, 71)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(204, 24)
        Me.Label7.TabIndex = 77
        Me.Label7.Text = "Description:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(12, 170)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(204, 24)
        Me.Label1.TabIndex = 88
        Me.Label1.Text = "Comms Type:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCommsType
        '
        Me.comCommsType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCommsType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCommsType.FormattingEnabled = True
        Me.comCommsType.Location = New System.Drawing.Point(224, 170)
        Me.comCommsType.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.comCommsType.Name = "comCommsType"
        Me.comCommsType.Size = New System.Drawing.Size(269, 25)
        Me.comCommsType.TabIndex = 87
        '
        'lblComPort
        '
        Me.lblComPort.BackColor = System.Drawing.Color.Transparent
        Me.lblComPort.Location = New System.Drawing.Point(12, 202)
        Me.lblComPort.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblComPort.Name = "lblComPort"
        Me.lblComPort.Size = New System.Drawing.Size(204, 24)
        Me.lblComPort.TabIndex = 90
        Me.lblComPort.Text = "COM Port:"
        Me.lblComPort.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCOMPort
        '
        Me.comCOMPort.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCOMPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCOMPort.FormattingEnabled = True
        Me.comCOMPort.Location = New System.Drawing.Point(224, 202)
        Me.comCOMPort.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.comCOMPort.Name = "comCOMPort"
        Me.comCOMPort.Size = New System.Drawing.Size(269, 25)
        Me.comCOMPort.TabIndex = 89
        '
        'lblBaudRate
        '
        Me.lblBaudRate.BackColor = System.Drawing.Color.Transparent
        Me.lblBaudRate.Location = New System.Drawing.Point(12, 233)
        Me.lblBaudRate.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblBaudRate.Name = "lblBaudRate"
        Me.lblBaudRate.Size = New System.Drawing.Size(204, 24)
        Me.lblBaudRate.TabIndex = 92
        Me.lblBaudRate.Text = "Baud Rate:"
        Me.lblBaudRate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comBaudRate
        '
        Me.comBaudRate.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comBaudRate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comBaudRate.FormattingEnabled = True
        Me.comBaudRate.Location = New System.Drawing.Point(224, 233)
        Me.comBaudRate.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.comBaudRate.Name = "comBaudRate"
        Me.comBaudRate.Size = New System.Drawing.Size(269, 25)
        Me.comBaudRate.TabIndex = 91
        '
        'lblDataBits
        '
        Me.lblDataBits.BackColor = System.Drawing.Color.Transparent
        Me.lblDataBits.Location = New System.Drawing.Point(12, 264)
        Me.lblDataBits.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblDataBits.Name = "lblDataBits"
        Me.lblDataBits.Size = New System.Drawing.Size(204, 24)
        Me.lblDataBits.TabIndex = 94
        Me.lblDataBits.Text = "Data Bits:"
        Me.lblDataBits.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comDataBits
        '
        Me.comDataBits.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comDataBits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comDataBits.FormattingEnabled = True
        Me.comDataBits.Location = New System.Drawing.Point(224, 264)
        Me.comDataBits.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.comDataBits.Name = "comDataBits"
        Me.comDataBits.Size = New System.Drawing.Size(269, 25)
        Me.comDataBits.TabIndex = 93
        '
        'lblStopBits
        '
        Me.lblStopBits.BackColor = System.Drawing.Color.Transparent
        Me.lblStopBits.Location = New System.Drawing.Point(12, 295)
        Me.lblStopBits.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblStopBits.Name = "lblStopBits"
        Me.lblStopBits.Size = New System.Drawing.Size(204, 24)
        Me.lblStopBits.TabIndex = 96
        Me.lblStopBits.Text = "Stop Bits:"
        Me.lblStopBits.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comStopBits
        '
        Me.comStopBits.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comStopBits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comStopBits.FormattingEnabled = True
        Me.comStopBits.Location = New System.Drawing.Point(224, 295)
        Me.comStopBits.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.comStopBits.Name = "comStopBits"
        Me.comStopBits.Size = New System.Drawing.Size(269, 25)
        Me.comStopBits.TabIndex = 95
        '
        'lblParity
        '
        Me.lblParity.BackColor = System.Drawing.Color.Transparent
        Me.lblParity.Location = New System.Drawing.Point(12, 326)
        Me.lblParity.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblParity.Name = "lblParity"
        Me.lblParity.Size = New System.Drawing.Size(204, 24)
        Me.lblParity.TabIndex = 98
        Me.lblParity.Text = "Parity:"
        Me.lblParity.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comParity
        '
        Me.comParity.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comParity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comParity.FormattingEnabled = True
        Me.comParity.Location = New System.Drawing.Point(224, 326)
        Me.comParity.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.comParity.Name = "comParity"
        Me.comParity.Size = New System.Drawing.Size(269, 25)
        Me.comParity.TabIndex = 97
        '
        'lblHandshake
        '
        Me.lblHandshake.BackColor = System.Drawing.Color.Transparent
        Me.lblHandshake.Location = New System.Drawing.Point(12, 358)
        Me.lblHandshake.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblHandshake.Name = "lblHandshake"
        Me.lblHandshake.Size = New System.Drawing.Size(204, 24)
        Me.lblHandshake.TabIndex = 100
        Me.lblHandshake.Text = "HandShake:"
        Me.lblHandshake.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comHandShake
        '
        Me.comHandShake.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comHandShake.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comHandShake.FormattingEnabled = True
        Me.comHandShake.Location = New System.Drawing.Point(224, 358)
        Me.comHandShake.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.comHandShake.Name = "comHandShake"
        Me.comHandShake.Size = New System.Drawing.Size(269, 25)
        Me.comHandShake.TabIndex = 99
        '
        'lblAttachedTo
        '
        Me.lblAttachedTo.BackColor = System.Drawing.Color.Transparent
        Me.lblAttachedTo.Location = New System.Drawing.Point(12, 132)
        Me.lblAttachedTo.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblAttachedTo.Name = "lblAttachedTo"
        Me.lblAttachedTo.Size = New System.Drawing.Size(204, 24)
        Me.lblAttachedTo.TabIndex = 102
        Me.lblAttachedTo.Text = "Attached To:"
        Me.lblAttachedTo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comAttachedToDevice
        '
        Me.comAttachedToDevice.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comAttachedToDevice.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comAttachedToDevice.FormattingEnabled = True
        Me.comAttachedToDevice.Location = New System.Drawing.Point(224, 132)
        Me.comAttachedToDevice.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.comAttachedToDevice.Name = "comAttachedToDevice"
        Me.comAttachedToDevice.Size = New System.Drawing.Size(269, 25)
        Me.comAttachedToDevice.TabIndex = 101
        '
        'chkDTREnable
        '
        Me.chkDTREnable.AutoSize = True
        Me.chkDTREnable.Location = New System.Drawing.Point(224, 391)
        Me.chkDTREnable.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chkDTREnable.Name = "chkDTREnable"
        Me.chkDTREnable.Size = New System.Drawing.Size(110, 22)
        Me.chkDTREnable.TabIndex = 103
        Me.chkDTREnable.Text = "DTR Enable"
        Me.chkDTREnable.UseVisualStyleBackColor = True
        '
        'chkRTSEnable
        '
        Me.chkRTSEnable.AutoSize = True
        Me.chkRTSEnable.Location = New System.Drawing.Point(381, 390)
        Me.chkRTSEnable.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chkRTSEnable.Name = "chkRTSEnable"
        Me.chkRTSEnable.Size = New System.Drawing.Size(109, 22)
        Me.chkRTSEnable.TabIndex = 104
        Me.chkRTSEnable.Text = "RTS Enable"
        Me.chkRTSEnable.UseVisualStyleBackColor = True
        '
        'txtIPAddress
        '
        Me.txtIPAddress.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtIPAddress.Location = New System.Drawing.Point(224, 204)
        Me.txtIPAddress.LookFeel = CustomControl.InputBox.enumLookAndFeel.AlwaysOn
        Me.txtIPAddress.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtIPAddress.MaxLength = 40
        Me.txtIPAddress.Name = "txtIPAddress"
        Me.txtIPAddress.PopupType = CustomControl.InputBox.MaskOptions.Alphanumeric
        Me.txtIPAddress.Size = New System.Drawing.Size(350, 24)
        Me.txtIPAddress.TabIndex = 106
        '
        'lblIPAddress
        '
        Me.lblIPAddress.BackColor = System.Drawing.Color.Transparent
        Me.lblIPAddress.Location = New System.Drawing.Point(12, 204)
        Me.lblIPAddress.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblIPAddress.Name = "lblIPAddress"
        Me.lblIPAddress.Size = New System.Drawing.Size(204, 24)
        Me.lblIPAddress.TabIndex = 105
        Me.lblIPAddress.Text = "IPAddress:"
        Me.lblIPAddress.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSystemID
        '
        Me.txtSystemID.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtSystemID.Location = New System.Drawing.Point(224, 421)
        Me.txtSystemID.LookFeel = CustomControl.InputBox.enumLookAndFeel.AlwaysOn
        Me.txtSystemID.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtSystemID.MaxLength = 40
        Me.txtSystemID.Name = "txtSystemID"
        Me.txtSystemID.PopupType = CustomControl.InputBox.MaskOptions.Numbers
        Me.txtSystemID.Size = New System.Drawing.Size(157, 24)
        Me.txtSystemID.TabIndex = 112
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(12, 421)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(204, 24)
        Me.Label3.TabIndex = 111
        Me.Label3.Text = "System ID:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(12, 451)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(204, 24)
        Me.Label4.TabIndex = 114
        Me.Label4.Text = "Pager Mode:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comPagerMode
        '
        Me.comPagerMode.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comPagerMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comPagerMode.FormattingEnabled = True
        Me.comPagerMode.Location = New System.Drawing.Point(224, 451)
        Me.comPagerMode.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.comPagerMode.Name = "comPagerMode"
        Me.comPagerMode.Size = New System.Drawing.Size(269, 25)
        Me.comPagerMode.TabIndex = 113
        '
        'btnSearch
        '
        Me.btnSearch.Location = New System.Drawing.Point(581, 202)
        Me.btnSearch.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(118, 26)
        Me.btnSearch.TabIndex = 115
        Me.btnSearch.Text = "Search"
        Me.btnSearch.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(581, 235)
        Me.Button1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(118, 26)
        Me.Button1.TabIndex = 118
        Me.Button1.Text = "Gen Token"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'frmPagerTypes
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(800, 700)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.btnSearch)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.comPagerMode)
        Me.Controls.Add(Me.txtSystemID)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtIPAddress)
        Me.Controls.Add(Me.lblIPAddress)
        Me.Controls.Add(Me.chkRTSEnable)
        Me.Controls.Add(Me.chkDTREnable)
        Me.Controls.Add(Me.lblAttachedTo)
        Me.Controls.Add(Me.comAttachedToDevice)
        Me.Controls.Add(Me.lblHandshake)
        Me.Controls.Add(Me.comHandShake)
        Me.Controls.Add(Me.lblParity)
        Me.Controls.Add(Me.comParity)
        Me.Controls.Add(Me.lblStopBits)
        Me.Controls.Add(Me.comStopBits)
        Me.Controls.Add(Me.lblDataBits)
        Me.Controls.Add(Me.comDataBits)
        Me.Controls.Add(Me.lblBaudRate)
        Me.Controls.Add(Me.comBaudRate)
        Me.Controls.Add(Me.lblComPort)
        Me.Controls.Add(Me.comCOMPort)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.comCommsType)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.comPagerType)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "frmPagerTypes"
        Me.OKButtonVisible = True
        Me.Title = "Pagers"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label7, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.comPagerType, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.comCommsType, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.comCOMPort, 0)
        Me.Controls.SetChildIndex(Me.lblComPort, 0)
        Me.Controls.SetChildIndex(Me.comBaudRate, 0)
        Me.Controls.SetChildIndex(Me.lblBaudRate, 0)
        Me.Controls.SetChildIndex(Me.comDataBits, 0)
        Me.Controls.SetChildIndex(Me.lblDataBits, 0)
        Me.Controls.SetChildIndex(Me.comStopBits, 0)
        Me.Controls.SetChildIndex(Me.lblStopBits, 0)
        Me.Controls.SetChildIndex(Me.comParity, 0)
        Me.Controls.SetChildIndex(Me.lblParity, 0)
        Me.Controls.SetChildIndex(Me.comHandShake, 0)
        Me.Controls.SetChildIndex(Me.lblHandshake, 0)
        Me.Controls.SetChildIndex(Me.comAttachedToDevice, 0)
        Me.Controls.SetChildIndex(Me.lblAttachedTo, 0)
        Me.Controls.SetChildIndex(Me.chkDTREnable, 0)
        Me.Controls.SetChildIndex(Me.chkRTSEnable, 0)
        Me.Controls.SetChildIndex(Me.lblIPAddress, 0)
        Me.Controls.SetChildIndex(Me.txtIPAddress, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.txtSystemID, 0)
        Me.Controls.SetChildIndex(Me.comPagerMode, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.btnSearch, 0)
        Me.Controls.SetChildIndex(Me.Button1, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents comPagerType As CustomControl.ComboBoxEx
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents comCommsType As CustomControl.ComboBoxEx
    Friend WithEvents lblComPort As System.Windows.Forms.Label
    Friend WithEvents comCOMPort As CustomControl.ComboBoxEx
    Friend WithEvents lblBaudRate As System.Windows.Forms.Label
    Friend WithEvents comBaudRate As CustomControl.ComboBoxEx
    Friend WithEvents lblDataBits As System.Windows.Forms.Label
    Friend WithEvents comDataBits As CustomControl.ComboBoxEx
    Friend WithEvents lblStopBits As System.Windows.Forms.Label
    Friend WithEvents comStopBits As CustomControl.ComboBoxEx
    Friend WithEvents lblParity As System.Windows.Forms.Label
    Friend WithEvents comParity As CustomControl.ComboBoxEx
    Friend WithEvents lblHandshake As System.Windows.Forms.Label
    Friend WithEvents comHandShake As CustomControl.ComboBoxEx
    Friend WithEvents lblAttachedTo As System.Windows.Forms.Label
    Friend WithEvents comAttachedToDevice As CustomControl.ComboBoxEx
    Friend WithEvents chkDTREnable As System.Windows.Forms.CheckBox
    Friend WithEvents chkRTSEnable As System.Windows.Forms.CheckBox
    Friend WithEvents txtIPAddress As CustomControl.InputBox
    Friend WithEvents lblIPAddress As System.Windows.Forms.Label
    Friend WithEvents txtSystemID As CustomControl.InputBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents comPagerMode As CustomControl.ComboBoxEx
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
End Class
