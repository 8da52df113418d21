Imports PosLink
Namespace Global.PosLink
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmKitchenVideoNetwork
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
        Me.comOnEcr = New CustomControl.ComboBoxEx()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.comCommPort = New CustomControl.ComboBoxEx()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.comCommsType = New CustomControl.ComboBoxEx()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.comPrintModel = New CustomControl.ComboBoxEx()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.GrpSerial = New System.Windows.Forms.GroupBox()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.txtIPAddress = New CustomControl.InputBox()
        Me.comBaudRate = New CustomControl.ComboBoxEx()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.FlagsControl1 = New CustomControl.FlagsControl()
        Me.comBackupMethod = New CustomControl.ComboBoxEx()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.comBackupDevice = New CustomControl.ComboBoxEx()
        Me.lblBackupDevice = New System.Windows.Forms.Label()
        Me.txtTimeout = New CustomControl.InputBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GrpSerial.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(16, 31)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(76, 19)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "KV No:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(98, 30)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(83, 21)
        Me.txtOffset.TabIndex = 76
        '
        'txtDescription
        '
        Me.txtDescription.BackColor = System.Drawing.Color.Transparent
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.ClearIsBackSpace = False
        Me.txtDescription.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDescription.Location = New System.Drawing.Point(98, 56)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.normal
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.PopupCalculator
        Me.txtDescription.Size = New System.Drawing.Size(262, 23)
        Me.txtDescription.TabIndex = 87
        '
        'comOnEcr
        '
        Me.comOnEcr.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comOnEcr.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comOnEcr.FormattingEnabled = True
        Me.comOnEcr.Location = New System.Drawing.Point(101, 20)
        Me.comOnEcr.Name = "comOnEcr"
        Me.comOnEcr.Size = New System.Drawing.Size(177, 22)
        Me.comOnEcr.TabIndex = 86
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(19, 20)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(80, 20)
        Me.Label7.TabIndex = 85
        Me.Label7.Text = "On Terminal:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCommPort
        '
        Me.comCommPort.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCommPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCommPort.FormattingEnabled = True
        Me.comCommPort.Location = New System.Drawing.Point(101, 44)
        Me.comCommPort.Name = "comCommPort"
        Me.comCommPort.Size = New System.Drawing.Size(124, 22)
        Me.comCommPort.TabIndex = 84
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(10, 44)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(89, 20)
        Me.Label2.TabIndex = 83
        Me.Label2.Text = "Comm Port:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCommsType
        '
        Me.comCommsType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCommsType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCommsType.FormattingEnabled = True
        Me.comCommsType.Location = New System.Drawing.Point(98, 103)
        Me.comCommsType.Name = "comCommsType"
        Me.comCommsType.Size = New System.Drawing.Size(203, 22)
        Me.comCommsType.TabIndex = 81
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(3, 103)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(89, 20)
        Me.Label4.TabIndex = 80
        Me.Label4.Text = "Comms Type:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comPrintModel
        '
        Me.comPrintModel.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comPrintModel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comPrintModel.FormattingEnabled = True
        Me.comPrintModel.Location = New System.Drawing.Point(98, 80)
        Me.comPrintModel.Name = "comPrintModel"
        Me.comPrintModel.Size = New System.Drawing.Size(203, 22)
        Me.comPrintModel.TabIndex = 79
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(3, 80)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(89, 20)
        Me.Label3.TabIndex = 78
        Me.Label3.Text = "KV Model:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Location = New System.Drawing.Point(3, 56)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(89, 20)
        Me.Label8.TabIndex = 77
        Me.Label8.Text = "Description:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GrpSerial
        '
        Me.GrpSerial.Controls.Add(Me.btnSearch)
        Me.GrpSerial.Controls.Add(Me.Button1)
        Me.GrpSerial.Controls.Add(Me.txtIPAddress)
        Me.GrpSerial.Controls.Add(Me.comBaudRate)
        Me.GrpSerial.Controls.Add(Me.Label9)
        Me.GrpSerial.Controls.Add(Me.comCommPort)
        Me.GrpSerial.Controls.Add(Me.Label2)
        Me.GrpSerial.Controls.Add(Me.comOnEcr)
        Me.GrpSerial.Controls.Add(Me.Label7)
        Me.GrpSerial.Location = New System.Drawing.Point(12, 129)
        Me.GrpSerial.Name = "GrpSerial"
        Me.GrpSerial.Size = New System.Drawing.Size(532, 99)
        Me.GrpSerial.TabIndex = 90
        Me.GrpSerial.TabStop = False
        Me.GrpSerial.Text = "Serial Settings"
        '
        'btnSearch
        '
        Me.btnSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSearch.Location = New System.Drawing.Point(458, 20)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(68, 22)
        Me.btnSearch.TabIndex = 101
        Me.btnSearch.Text = "Search"
        Me.btnSearch.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.BackColor = System.Drawing.Color.Transparent
        Me.Button1.Location = New System.Drawing.Point(458, 48)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(68, 40)
        Me.Button1.TabIndex = 100
        Me.Button1.Text = "Test Print"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'txtIPAddress
        '
        Me.txtIPAddress.BackColor = System.Drawing.Color.Transparent
        Me.txtIPAddress.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtIPAddress.ClearIsBackSpace = False
        Me.txtIPAddress.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtIPAddress.Location = New System.Drawing.Point(101, 20)
        Me.txtIPAddress.LookFeel = CustomControl.InputBox.enumLookAndFeel.normal
        Me.txtIPAddress.Name = "txtIPAddress"
        Me.txtIPAddress.PopupType = CustomControl.InputBox.MaskOptions.PopupCalculator
        Me.txtIPAddress.Size = New System.Drawing.Size(183, 22)
        Me.txtIPAddress.TabIndex = 94
        '
        'comBaudRate
        '
        Me.comBaudRate.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comBaudRate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comBaudRate.FormattingEnabled = True
        Me.comBaudRate.Location = New System.Drawing.Point(101, 68)
        Me.comBaudRate.Name = "comBaudRate"
        Me.comBaudRate.Size = New System.Drawing.Size(124, 22)
        Me.comBaudRate.TabIndex = 88
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Location = New System.Drawing.Point(10, 68)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(89, 20)
        Me.Label9.TabIndex = 87
        Me.Label9.Text = "Baud Rate:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'FlagsControl1
        '
        Me.FlagsControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlagsControl1.Flag = CType(0, Long)
        Me.FlagsControl1.Location = New System.Drawing.Point(10, 315)
        Me.FlagsControl1.Name = "FlagsControl1"
        Me.FlagsControl1.SingleColMode = False
        Me.FlagsControl1.Size = New System.Drawing.Size(530, 174)
        Me.FlagsControl1.TabIndex = 93
        '
        'comBackupMethod
        '
        Me.comBackupMethod.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comBackupMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comBackupMethod.FormattingEnabled = True
        Me.comBackupMethod.Location = New System.Drawing.Point(113, 238)
        Me.comBackupMethod.Name = "comBackupMethod"
        Me.comBackupMethod.Size = New System.Drawing.Size(209, 22)
        Me.comBackupMethod.TabIndex = 95
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Location = New System.Drawing.Point(7, 238)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(100, 20)
        Me.Label5.TabIndex = 94
        Me.Label5.Text = "Backup Method:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comBackupDevice
        '
        Me.comBackupDevice.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comBackupDevice.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comBackupDevice.FormattingEnabled = True
        Me.comBackupDevice.Location = New System.Drawing.Point(113, 262)
        Me.comBackupDevice.Name = "comBackupDevice"
        Me.comBackupDevice.Size = New System.Drawing.Size(209, 22)
        Me.comBackupDevice.TabIndex = 97
        '
        'lblBackupDevice
        '
        Me.lblBackupDevice.BackColor = System.Drawing.Color.Transparent
        Me.lblBackupDevice.Location = New System.Drawing.Point(7, 262)
        Me.lblBackupDevice.Name = "lblBackupDevice"
        Me.lblBackupDevice.Size = New System.Drawing.Size(100, 20)
        Me.lblBackupDevice.TabIndex = 96
        Me.lblBackupDevice.Text = "Backup Device:"
        Me.lblBackupDevice.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtTimeout
        '
        Me.txtTimeout.BackColor = System.Drawing.Color.Transparent
        Me.txtTimeout.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtTimeout.ClearIsBackSpace = False
        Me.txtTimeout.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtTimeout.Location = New System.Drawing.Point(113, 285)
        Me.txtTimeout.LookFeel = CustomControl.InputBox.enumLookAndFeel.normal
        Me.txtTimeout.Name = "txtTimeout"
        Me.txtTimeout.PopupType = CustomControl.InputBox.MaskOptions.ShortNumber
        Me.txtTimeout.Size = New System.Drawing.Size(99, 22)
        Me.txtTimeout.TabIndex = 100
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(0, 285)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(111, 20)
        Me.Label1.TabIndex = 99
        Me.Label1.Text = "TimeOut Seconds:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmKitchenVideoNetwork
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(557, 569)
        Me.Controls.Add(Me.txtTimeout)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.comBackupDevice)
        Me.Controls.Add(Me.lblBackupDevice)
        Me.Controls.Add(Me.comBackupMethod)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.FlagsControl1)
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
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmKitchenVideoNetwork"
        Me.OKButtonVisible = True
        Me.Title = "Kitchen Video Network"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label8, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.comPrintModel, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.comCommsType, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.GrpSerial, 0)
        Me.Controls.SetChildIndex(Me.FlagsControl1, 0)
        Me.Controls.SetChildIndex(Me.Label5, 0)
        Me.Controls.SetChildIndex(Me.comBackupMethod, 0)
        Me.Controls.SetChildIndex(Me.lblBackupDevice, 0)
        Me.Controls.SetChildIndex(Me.comBackupDevice, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.txtTimeout, 0)
        Me.GrpSerial.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents comOnEcr As CustomControl.ComboBoxEx
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents comCommPort As CustomControl.ComboBoxEx
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents comCommsType As CustomControl.ComboBoxEx
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents comPrintModel As CustomControl.ComboBoxEx
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents GrpSerial As System.Windows.Forms.GroupBox
    Friend WithEvents comBaudRate As CustomControl.ComboBoxEx
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtIPAddress As CustomControl.InputBox
    Friend WithEvents FlagsControl1 As CustomControl.FlagsControl
    Friend WithEvents comBackupMethod As CustomControl.ComboBoxEx
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents comBackupDevice As CustomControl.ComboBoxEx
    Friend WithEvents lblBackupDevice As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents txtTimeout As CustomControl.InputBox
    Friend WithEvents Label1 As System.Windows.Forms.Label

End Class
End Namespace
