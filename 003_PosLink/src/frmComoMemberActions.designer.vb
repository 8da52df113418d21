<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmComoMemberActions
    Inherits PosLink.frmPopupBase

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
        Me.components = New System.ComponentModel.Container()
        Me.Panel1 = New CustomControl.RoundedPanel()
        Me.RoundedPanel3 = New CustomControl.RoundedPanel()
        Me.lblPoints = New CustomControl.LabelEx()
        Me.LabelEx3 = New CustomControl.LabelEx()
        Me.RoundedPanel2 = New CustomControl.RoundedPanel()
        Me.lblCredit = New CustomControl.LabelEx()
        Me.LabelEx4 = New CustomControl.LabelEx()
        Me.RoundedPanel1 = New CustomControl.RoundedPanel()
        Me.lblBirthday = New CustomControl.LabelEx()
        Me.lblStatus = New CustomControl.LabelEx()
        Me.LabelEx2 = New CustomControl.LabelEx()
        Me.LabelEx1 = New CustomControl.LabelEx()
        Me.Panel2 = New CustomControl.RoundedPanel()
        Me.lblAssets = New CustomControl.RoundedListview()
        Me.Panel3 = New CustomControl.RoundedPanel()
        Me.FsButton2 = New CustomControl.fsButton()
        Me.FsButton1 = New CustomControl.fsButton()
        Me.lstVoucherCodes = New CustomControl.RoundedListview()
        Me.lblPhone = New CustomControl.LabelEx()
        Me.lblName = New CustomControl.LabelEx()
        Me.ButtonToggleControl1 = New CustomControl.ButtonToggleControl(Me.components)
        Me.ReportView1 = New CustomControl.ReportView()
        Me.Panel1.SuspendLayout()
        Me.RoundedPanel3.SuspendLayout()
        Me.RoundedPanel2.SuspendLayout()
        Me.RoundedPanel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ReportView1)
        Me.Panel1.Controls.Add(Me.RoundedPanel3)
        Me.Panel1.Controls.Add(Me.RoundedPanel2)
        Me.Panel1.Controls.Add(Me.RoundedPanel1)
        Me.Panel1.Location = New System.Drawing.Point(15, 179)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(782, 284)
        Me.Panel1.TabIndex = 7
        '
        'RoundedPanel3
        '
        Me.RoundedPanel3.Controls.Add(Me.lblPoints)
        Me.RoundedPanel3.Controls.Add(Me.LabelEx3)
        Me.RoundedPanel3.Location = New System.Drawing.Point(204, 133)
        Me.RoundedPanel3.Name = "RoundedPanel3"
        Me.RoundedPanel3.Size = New System.Drawing.Size(177, 100)
        Me.RoundedPanel3.TabIndex = 5
        '
        'lblPoints
        '
        Me.lblPoints.BackColor = System.Drawing.Color.Transparent
        Me.lblPoints.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblPoints.Location = New System.Drawing.Point(26, 60)
        Me.lblPoints.Name = "lblPoints"
        Me.lblPoints.Size = New System.Drawing.Size(125, 23)
        Me.lblPoints.TabIndex = 3
        Me.lblPoints.Text = "lblPoints"
        Me.lblPoints.TextAlign = CustomControl.LabelEx.eContentAlignment.MiddleCenter
        '
        'LabelEx3
        '
        Me.LabelEx3.BackColor = System.Drawing.Color.Transparent
        Me.LabelEx3.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelEx3.Location = New System.Drawing.Point(25, 18)
        Me.LabelEx3.Name = "LabelEx3"
        Me.LabelEx3.Size = New System.Drawing.Size(125, 23)
        Me.LabelEx3.TabIndex = 2
        Me.LabelEx3.Text = "Points"
        Me.LabelEx3.TextAlign = CustomControl.LabelEx.eContentAlignment.MiddleCenter
        '
        'RoundedPanel2
        '
        Me.RoundedPanel2.Controls.Add(Me.lblCredit)
        Me.RoundedPanel2.Controls.Add(Me.LabelEx4)
        Me.RoundedPanel2.Location = New System.Drawing.Point(21, 134)
        Me.RoundedPanel2.Name = "RoundedPanel2"
        Me.RoundedPanel2.Size = New System.Drawing.Size(177, 100)
        Me.RoundedPanel2.TabIndex = 4
        '
        'lblCredit
        '
        Me.lblCredit.BackColor = System.Drawing.Color.Transparent
        Me.lblCredit.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblCredit.Location = New System.Drawing.Point(27, 60)
        Me.lblCredit.Name = "lblCredit"
        Me.lblCredit.Size = New System.Drawing.Size(125, 23)
        Me.lblCredit.TabIndex = 3
        Me.lblCredit.Text = "lblCredit"
        Me.lblCredit.TextAlign = CustomControl.LabelEx.eContentAlignment.MiddleCenter
        '
        'LabelEx4
        '
        Me.LabelEx4.BackColor = System.Drawing.Color.Transparent
        Me.LabelEx4.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelEx4.Location = New System.Drawing.Point(25, 18)
        Me.LabelEx4.Name = "LabelEx4"
        Me.LabelEx4.Size = New System.Drawing.Size(125, 23)
        Me.LabelEx4.TabIndex = 2
        Me.LabelEx4.Text = "Credit"
        Me.LabelEx4.TextAlign = CustomControl.LabelEx.eContentAlignment.MiddleCenter
        '
        'RoundedPanel1
        '
        Me.RoundedPanel1.Controls.Add(Me.lblBirthday)
        Me.RoundedPanel1.Controls.Add(Me.lblStatus)
        Me.RoundedPanel1.Controls.Add(Me.LabelEx2)
        Me.RoundedPanel1.Controls.Add(Me.LabelEx1)
        Me.RoundedPanel1.Location = New System.Drawing.Point(21, 27)
        Me.RoundedPanel1.Name = "RoundedPanel1"
        Me.RoundedPanel1.Size = New System.Drawing.Size(360, 100)
        Me.RoundedPanel1.TabIndex = 3
        '
        'lblBirthday
        '
        Me.lblBirthday.BackColor = System.Drawing.Color.Transparent
        Me.lblBirthday.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblBirthday.Location = New System.Drawing.Point(102, 54)
        Me.lblBirthday.Name = "lblBirthday"
        Me.lblBirthday.Size = New System.Drawing.Size(75, 23)
        Me.lblBirthday.TabIndex = 7
        Me.lblBirthday.Text = "Status:"
        Me.lblBirthday.TextAlign = CustomControl.LabelEx.eContentAlignment.MiddleLeft
        '
        'lblStatus
        '
        Me.lblStatus.BackColor = System.Drawing.Color.Transparent
        Me.lblStatus.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblStatus.Location = New System.Drawing.Point(102, 25)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(75, 23)
        Me.lblStatus.TabIndex = 6
        Me.lblStatus.Text = "Status:"
        Me.lblStatus.TextAlign = CustomControl.LabelEx.eContentAlignment.MiddleLeft
        '
        'LabelEx2
        '
        Me.LabelEx2.BackColor = System.Drawing.Color.Transparent
        Me.LabelEx2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelEx2.Location = New System.Drawing.Point(20, 54)
        Me.LabelEx2.Name = "LabelEx2"
        Me.LabelEx2.Size = New System.Drawing.Size(75, 23)
        Me.LabelEx2.TabIndex = 5
        Me.LabelEx2.Text = "Birthday:"
        Me.LabelEx2.TextAlign = CustomControl.LabelEx.eContentAlignment.MiddleLeft
        '
        'LabelEx1
        '
        Me.LabelEx1.BackColor = System.Drawing.Color.Transparent
        Me.LabelEx1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelEx1.Location = New System.Drawing.Point(21, 25)
        Me.LabelEx1.Name = "LabelEx1"
        Me.LabelEx1.Size = New System.Drawing.Size(75, 23)
        Me.LabelEx1.TabIndex = 4
        Me.LabelEx1.Text = "Status:"
        Me.LabelEx1.TextAlign = CustomControl.LabelEx.eContentAlignment.MiddleLeft
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.lblAssets)
        Me.Panel2.Location = New System.Drawing.Point(36, 469)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(782, 284)
        Me.Panel2.TabIndex = 8
        '
        'lblAssets
        '
        Me.lblAssets.AllowHilightItem = True
        Me.lblAssets.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAssets.BackGroundColour = System.Drawing.Color.Black
        Me.lblAssets.BeepDisabled = False
        Me.lblAssets.ButtonTheme = CustomControl.fsButton.Themes.Squared_Red
        Me.lblAssets.CancelButtonText = "ESC"
        Me.lblAssets.ClearBufferDelay = CType(2, Byte)
        Me.lblAssets.DefaultFontName = "Microsoft Sans Serif"
        Me.lblAssets.DefaultFontSize = 9.75!
        Me.lblAssets.HeaderHeight = 30
        Me.lblAssets.HilightBackColour = System.Drawing.Color.White
        Me.lblAssets.HilightForeColour = System.Drawing.Color.Black
        Me.lblAssets.ItemPadding = 0
        Me.lblAssets.Location = New System.Drawing.Point(19, 19)
        Me.lblAssets.MultiSelectMode = False
        Me.lblAssets.MultiToggleMode = False
        Me.lblAssets.Name = "lblAssets"
        Me.lblAssets.NoRecordsText = ""
        Me.lblAssets.OKButtonText = "OK"
        Me.lblAssets.ResizeColNo = CType(0, Short)
        Me.lblAssets.SearchCol = CType(2, Short)
        Me.lblAssets.SelectedIndex = 0
        Me.lblAssets.ShowOkCancelKeys = False
        Me.lblAssets.ShowScrollKeys = True
        Me.lblAssets.Size = New System.Drawing.Size(744, 243)
        Me.lblAssets.TabIndex = 0
        Me.lblAssets.Text = "RoundedListview1"
        Me.lblAssets.TopIndex = CType(0, Long)
        Me.lblAssets.UseFilteredSearch = False
        Me.lblAssets.WantGraphicToggle = False
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.FsButton2)
        Me.Panel3.Controls.Add(Me.FsButton1)
        Me.Panel3.Controls.Add(Me.lstVoucherCodes)
        Me.Panel3.Location = New System.Drawing.Point(803, 130)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(782, 320)
        Me.Panel3.TabIndex = 10
        '
        'FsButton2
        '
        Me.FsButton2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FsButton2.Location = New System.Drawing.Point(675, 60)
        Me.FsButton2.Name = "FsButton2"
        Me.FsButton2.Size = New System.Drawing.Size(89, 36)
        Me.FsButton2.TabIndex = 3
        Me.FsButton2.Text = "Remove Code"
        '
        'FsButton1
        '
        Me.FsButton1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FsButton1.Location = New System.Drawing.Point(675, 18)
        Me.FsButton1.Name = "FsButton1"
        Me.FsButton1.Size = New System.Drawing.Size(89, 36)
        Me.FsButton1.TabIndex = 2
        Me.FsButton1.Text = "Add Code"
        '
        'lstVoucherCodes
        '
        Me.lstVoucherCodes.AllowHilightItem = True
        Me.lstVoucherCodes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstVoucherCodes.BackGroundColour = System.Drawing.Color.Black
        Me.lstVoucherCodes.BeepDisabled = False
        Me.lstVoucherCodes.ButtonTheme = CustomControl.fsButton.Themes.Squared_Red
        Me.lstVoucherCodes.CancelButtonText = "ESC"
        Me.lstVoucherCodes.ClearBufferDelay = CType(2, Byte)
        Me.lstVoucherCodes.DefaultFontName = "Microsoft Sans Serif"
        Me.lstVoucherCodes.DefaultFontSize = 9.75!
        Me.lstVoucherCodes.HeaderHeight = 30
        Me.lstVoucherCodes.HilightBackColour = System.Drawing.Color.White
        Me.lstVoucherCodes.HilightForeColour = System.Drawing.Color.Black
        Me.lstVoucherCodes.ItemPadding = 0
        Me.lstVoucherCodes.Location = New System.Drawing.Point(19, 21)
        Me.lstVoucherCodes.MultiSelectMode = False
        Me.lstVoucherCodes.MultiToggleMode = False
        Me.lstVoucherCodes.Name = "lstVoucherCodes"
        Me.lstVoucherCodes.NoRecordsText = ""
        Me.lstVoucherCodes.OKButtonText = "OK"
        Me.lstVoucherCodes.ResizeColNo = CType(0, Short)
        Me.lstVoucherCodes.SearchCol = CType(2, Short)
        Me.lstVoucherCodes.SelectedIndex = 0
        Me.lstVoucherCodes.ShowOkCancelKeys = False
        Me.lstVoucherCodes.ShowScrollKeys = True
        Me.lstVoucherCodes.Size = New System.Drawing.Size(643, 274)
        Me.lstVoucherCodes.TabIndex = 1
        Me.lstVoucherCodes.Text = "RoundedListview1"
        Me.lstVoucherCodes.TopIndex = CType(0, Long)
        Me.lstVoucherCodes.UseFilteredSearch = False
        Me.lstVoucherCodes.WantGraphicToggle = False
        '
        'lblPhone
        '
        Me.lblPhone.BackColor = System.Drawing.Color.Transparent
        Me.lblPhone.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblPhone.Location = New System.Drawing.Point(15, 49)
        Me.lblPhone.Name = "lblPhone"
        Me.lblPhone.Size = New System.Drawing.Size(355, 23)
        Me.lblPhone.TabIndex = 12
        Me.lblPhone.Text = "lblPhone"
        Me.lblPhone.TextAlign = CustomControl.LabelEx.eContentAlignment.MiddleLeft
        '
        'lblName
        '
        Me.lblName.BackColor = System.Drawing.Color.Transparent
        Me.lblName.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblName.Location = New System.Drawing.Point(15, 12)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(355, 23)
        Me.lblName.TabIndex = 11
        Me.lblName.Text = "lblName"
        Me.lblName.TextAlign = CustomControl.LabelEx.eContentAlignment.MiddleLeft
        '
        'ButtonToggleControl1
        '
        Me.ButtonToggleControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonToggleControl1.BackColor = System.Drawing.Color.Turquoise
        Me.ButtonToggleControl1.Cols = 1
        Me.ButtonToggleControl1.FontName = "Microsoft Sans Serif"
        Me.ButtonToggleControl1.FontSize = 10.0!
        Me.ButtonToggleControl1.FontStyle = System.Drawing.FontStyle.Regular
        Me.ButtonToggleControl1.Location = New System.Drawing.Point(15, 78)
        Me.ButtonToggleControl1.Name = "ButtonToggleControl1"
        Me.ButtonToggleControl1.OffColour = System.Drawing.Color.Red
        Me.ButtonToggleControl1.OnColour = System.Drawing.Color.Green
        Me.ButtonToggleControl1.SelectedItem = Nothing
        Me.ButtonToggleControl1.Size = New System.Drawing.Size(816, 66)
        Me.ButtonToggleControl1.TabIndex = 6
        Me.ButtonToggleControl1.Text = "ButtonToggleControl1"
        Me.ButtonToggleControl1.Theme = CustomControl.fsButton.Themes.Graphical_Red
        '
        'ReportView1
        '
        Me.ReportView1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReportView1.BeepDisabled = False
        Me.ReportView1.BlockSelectMode = False
        Me.ReportView1.ButtonTheme = CustomControl.fsButton.Themes.Graphical_Blue
        Me.ReportView1.Location = New System.Drawing.Point(400, 23)
        Me.ReportView1.Name = "ReportView1"
        Me.ReportView1.PageKeysTriggerEvents = False
        Me.ReportView1.ReportVisible = True
        Me.ReportView1.ShowScrollKeys = True
        Me.ReportView1.Size = New System.Drawing.Size(350, 223)
        Me.ReportView1.TabIndex = 6
        Me.ReportView1.Text = "ReportView1"
        '
        'frmComoMemberActions
        '
        Me.ClientSize = New System.Drawing.Size(853, 527)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.lblPhone)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.ButtonToggleControl1)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmComoMemberActions"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Controls.SetChildIndex(Me.ButtonToggleControl1, 0)
        Me.Controls.SetChildIndex(Me.lblName, 0)
        Me.Controls.SetChildIndex(Me.lblPhone, 0)
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.Panel3, 0)
        Me.Controls.SetChildIndex(Me.Panel2, 0)
        Me.Panel1.ResumeLayout(False)
        Me.RoundedPanel3.ResumeLayout(False)
        Me.RoundedPanel2.ResumeLayout(False)
        Me.RoundedPanel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButtonToggleControl1 As CustomControl.ButtonToggleControl
    Friend WithEvents Panel1 As CustomControl.RoundedPanel
    Friend WithEvents Panel2 As CustomControl.RoundedPanel
    Friend WithEvents lblAssets As CustomControl.RoundedListview
    Friend WithEvents Panel3 As CustomControl.RoundedPanel
    Friend WithEvents FsButton2 As CustomControl.fsButton
    Friend WithEvents FsButton1 As CustomControl.fsButton
    Friend WithEvents lstVoucherCodes As CustomControl.RoundedListview
    Friend WithEvents lblName As CustomControl.LabelEx
    Friend WithEvents lblPhone As CustomControl.LabelEx
    Friend WithEvents RoundedPanel3 As CustomControl.RoundedPanel
    Friend WithEvents lblPoints As CustomControl.LabelEx
    Friend WithEvents LabelEx3 As CustomControl.LabelEx
    Friend WithEvents RoundedPanel2 As CustomControl.RoundedPanel
    Friend WithEvents lblCredit As CustomControl.LabelEx
    Friend WithEvents LabelEx4 As CustomControl.LabelEx
    Friend WithEvents RoundedPanel1 As CustomControl.RoundedPanel
    Friend WithEvents lblBirthday As CustomControl.LabelEx
    Friend WithEvents lblStatus As CustomControl.LabelEx
    Friend WithEvents LabelEx2 As CustomControl.LabelEx
    Friend WithEvents LabelEx1 As CustomControl.LabelEx
    Friend WithEvents ReportView1 As CustomControl.ReportView
End Class
