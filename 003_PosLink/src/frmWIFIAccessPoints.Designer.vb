<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWIFIAccessPoints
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
        Me.txtSSID = New CustomControl.InputBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtPassword = New CustomControl.InputBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtThreshold = New CustomControl.InputBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnGetVerifoneSettings = New CustomControl.fsButton()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.chkConfiguredOnly = New System.Windows.Forms.CheckBox()
        Me.lstAccessPoints = New System.Windows.Forms.ListView()
        Me.tabTestResults = New System.Windows.Forms.TabPage()
        Me.lstTestResults = New System.Windows.Forms.ListView()
        Me.FsButton1 = New CustomControl.fsButton()
        Me.FsButton2 = New CustomControl.fsButton()
        Me.lblPingMs = New System.Windows.Forms.Label()
        Me.Led1 = New CustomControl.Led()
        Me.lblPing = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblLostPackets = New System.Windows.Forms.Label()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.tabTestResults.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(23, 33)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(85, 19)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Offset:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(114, 33)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(83, 21)
        Me.txtOffset.TabIndex = 76
        '
        'txtSSID
        '
        Me.txtSSID.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtSSID.ClearIsBackSpace = False
        Me.txtSSID.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtSSID.Location = New System.Drawing.Point(114, 59)
        Me.txtSSID.LookFeel = CustomControl.InputBox.enumLookAndFeel.OriginalLabel
        Me.txtSSID.MaxLength = 40
        Me.txtSSID.Name = "txtSSID"
        Me.txtSSID.PopupType = CustomControl.InputBox.MaskOptions.TextBox
        Me.txtSSID.Size = New System.Drawing.Size(216, 20)
        Me.txtSSID.TabIndex = 81
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(15, 59)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(93, 20)
        Me.Label7.TabIndex = 77
        Me.Label7.Text = "SSID:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPassword
        '
        Me.txtPassword.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtPassword.ClearIsBackSpace = False
        Me.txtPassword.ISPassword = True
        Me.txtPassword.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtPassword.Location = New System.Drawing.Point(114, 85)
        Me.txtPassword.LookFeel = CustomControl.InputBox.enumLookAndFeel.OriginalLabel
        Me.txtPassword.MaxLength = 40
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PopupType = CustomControl.InputBox.MaskOptions.TextBox
        Me.txtPassword.Size = New System.Drawing.Size(216, 20)
        Me.txtPassword.TabIndex = 83
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(15, 85)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(93, 20)
        Me.Label1.TabIndex = 82
        Me.Label1.Text = "Password:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtThreshold
        '
        Me.txtThreshold.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtThreshold.ClearIsBackSpace = False
        Me.txtThreshold.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtThreshold.Location = New System.Drawing.Point(114, 111)
        Me.txtThreshold.LookFeel = CustomControl.InputBox.enumLookAndFeel.OriginalLabel
        Me.txtThreshold.MaxLength = 40
        Me.txtThreshold.Name = "txtThreshold"
        Me.txtThreshold.PopupType = CustomControl.InputBox.MaskOptions.Numeric0
        Me.txtThreshold.Size = New System.Drawing.Size(128, 20)
        Me.txtThreshold.TabIndex = 85
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(15, 111)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(93, 20)
        Me.Label2.TabIndex = 84
        Me.Label2.Text = "Threshold:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnGetVerifoneSettings
        '
        Me.btnGetVerifoneSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnGetVerifoneSettings.BackColor = System.Drawing.Color.Transparent
        Me.btnGetVerifoneSettings.Location = New System.Drawing.Point(516, 62)
        Me.btnGetVerifoneSettings.Name = "btnGetVerifoneSettings"
        Me.btnGetVerifoneSettings.Size = New System.Drawing.Size(84, 43)
        Me.btnGetVerifoneSettings.TabIndex = 112
        Me.btnGetVerifoneSettings.Text = "Connect"
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.tabTestResults)
        Me.TabControl1.Location = New System.Drawing.Point(12, 156)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(595, 380)
        Me.TabControl1.TabIndex = 114
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.chkConfiguredOnly)
        Me.TabPage1.Controls.Add(Me.lstAccessPoints)
        Me.TabPage1.Location = New System.Drawing.Point(4, 24)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3, 3, 3, 3)
        Me.TabPage1.Size = New System.Drawing.Size(587, 352)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Access Points"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'chkConfiguredOnly
        '
        Me.chkConfiguredOnly.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkConfiguredOnly.AutoSize = True
        Me.chkConfiguredOnly.Location = New System.Drawing.Point(11, 327)
        Me.chkConfiguredOnly.Name = "chkConfiguredOnly"
        Me.chkConfiguredOnly.Size = New System.Drawing.Size(147, 19)
        Me.chkConfiguredOnly.TabIndex = 115
        Me.chkConfiguredOnly.Text = "Show Configured Only"
        Me.chkConfiguredOnly.UseVisualStyleBackColor = True
        '
        'lstAccessPoints
        '
        Me.lstAccessPoints.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstAccessPoints.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lstAccessPoints.HideSelection = False
        Me.lstAccessPoints.Location = New System.Drawing.Point(11, 6)
        Me.lstAccessPoints.Name = "lstAccessPoints"
        Me.lstAccessPoints.Size = New System.Drawing.Size(566, 315)
        Me.lstAccessPoints.TabIndex = 114
        Me.lstAccessPoints.UseCompatibleStateImageBehavior = False
        Me.lstAccessPoints.View = System.Windows.Forms.View.Details
        '
        'tabTestResults
        '
        Me.tabTestResults.Controls.Add(Me.lstTestResults)
        Me.tabTestResults.Location = New System.Drawing.Point(4, 24)
        Me.tabTestResults.Name = "tabTestResults"
        Me.tabTestResults.Padding = New System.Windows.Forms.Padding(3, 3, 3, 3)
        Me.tabTestResults.Size = New System.Drawing.Size(587, 352)
        Me.tabTestResults.TabIndex = 1
        Me.tabTestResults.Text = "Test Results"
        Me.tabTestResults.UseVisualStyleBackColor = True
        '
        'lstTestResults
        '
        Me.lstTestResults.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstTestResults.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lstTestResults.HideSelection = False
        Me.lstTestResults.Location = New System.Drawing.Point(11, 6)
        Me.lstTestResults.Name = "lstTestResults"
        Me.lstTestResults.Size = New System.Drawing.Size(605, 283)
        Me.lstTestResults.TabIndex = 115
        Me.lstTestResults.UseCompatibleStateImageBehavior = False
        Me.lstTestResults.View = System.Windows.Forms.View.Details
        '
        'FsButton1
        '
        Me.FsButton1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FsButton1.BackColor = System.Drawing.Color.Transparent
        Me.FsButton1.Location = New System.Drawing.Point(426, 62)
        Me.FsButton1.Name = "FsButton1"
        Me.FsButton1.Size = New System.Drawing.Size(84, 43)
        Me.FsButton1.TabIndex = 115
        Me.FsButton1.Text = "Delete All Profiles"
        '
        'FsButton2
        '
        Me.FsButton2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FsButton2.BackColor = System.Drawing.Color.Transparent
        Me.FsButton2.Location = New System.Drawing.Point(336, 62)
        Me.FsButton2.Name = "FsButton2"
        Me.FsButton2.Size = New System.Drawing.Size(84, 43)
        Me.FsButton2.TabIndex = 116
        Me.FsButton2.Text = "Disconnect"
        '
        'lblPingMs
        '
        Me.lblPingMs.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPingMs.BackColor = System.Drawing.Color.Transparent
        Me.lblPingMs.Location = New System.Drawing.Point(474, 113)
        Me.lblPingMs.Name = "lblPingMs"
        Me.lblPingMs.Size = New System.Drawing.Size(66, 18)
        Me.lblPingMs.TabIndex = 119
        Me.lblPingMs.Text = "0"
        Me.lblPingMs.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Led1
        '
        Me.Led1.Active = True
        Me.Led1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Led1.BackColor = System.Drawing.Color.Transparent
        Me.Led1.ColorOff = System.Drawing.Color.Red
        Me.Led1.ColorOn = System.Drawing.Color.Lime
        Me.Led1.Flash = False
        Me.Led1.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Led1.Location = New System.Drawing.Point(546, 113)
        Me.Led1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Led1.Name = "Led1"
        Me.Led1.Size = New System.Drawing.Size(19, 18)
        Me.Led1.TabIndex = 118
        '
        'lblPing
        '
        Me.lblPing.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPing.BackColor = System.Drawing.Color.Transparent
        Me.lblPing.Location = New System.Drawing.Point(289, 113)
        Me.lblPing.Name = "lblPing"
        Me.lblPing.Size = New System.Drawing.Size(180, 18)
        Me.lblPing.TabIndex = 117
        Me.lblPing.Text = "Ping"
        Me.lblPing.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(289, 135)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(180, 18)
        Me.Label3.TabIndex = 120
        Me.Label3.Text = "Lost Packets:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblLostPackets
        '
        Me.lblLostPackets.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblLostPackets.BackColor = System.Drawing.Color.Transparent
        Me.lblLostPackets.Location = New System.Drawing.Point(474, 135)
        Me.lblLostPackets.Name = "lblLostPackets"
        Me.lblLostPackets.Size = New System.Drawing.Size(66, 18)
        Me.lblLostPackets.TabIndex = 121
        Me.lblLostPackets.Text = "0"
        Me.lblLostPackets.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmWIFIAccessPoints
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(622, 583)
        Me.Controls.Add(Me.lblLostPackets)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblPingMs)
        Me.Controls.Add(Me.Led1)
        Me.Controls.Add(Me.lblPing)
        Me.Controls.Add(Me.FsButton2)
        Me.Controls.Add(Me.FsButton1)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.btnGetVerifoneSettings)
        Me.Controls.Add(Me.txtThreshold)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtSSID)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Name = "frmWIFIAccessPoints"
        Me.OKButtonVisible = True
        Me.Title = "WIFI Access Points"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label7, 0)
        Me.Controls.SetChildIndex(Me.txtSSID, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.txtPassword, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtThreshold, 0)
        Me.Controls.SetChildIndex(Me.btnGetVerifoneSettings, 0)
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.Controls.SetChildIndex(Me.FsButton1, 0)
        Me.Controls.SetChildIndex(Me.FsButton2, 0)
        Me.Controls.SetChildIndex(Me.lblPing, 0)
        Me.Controls.SetChildIndex(Me.Led1, 0)
        Me.Controls.SetChildIndex(Me.lblPingMs, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.lblLostPackets, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.tabTestResults.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents txtSSID As CustomControl.InputBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtPassword As CustomControl.InputBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtThreshold As CustomControl.InputBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnGetVerifoneSettings As CustomControl.fsButton
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents lstAccessPoints As System.Windows.Forms.ListView
    Friend WithEvents tabTestResults As System.Windows.Forms.TabPage
    Friend WithEvents lstTestResults As System.Windows.Forms.ListView
    Friend WithEvents FsButton1 As CustomControl.fsButton
    Friend WithEvents FsButton2 As CustomControl.fsButton
    Friend WithEvents chkConfiguredOnly As System.Windows.Forms.CheckBox
    Friend WithEvents lblPingMs As System.Windows.Forms.Label
    Friend WithEvents Led1 As CustomControl.Led
    Friend WithEvents lblPing As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblLostPackets As System.Windows.Forms.Label
End Class
