<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFunctions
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtOffset = New System.Windows.Forms.TextBox()
        Me.txtDescription = New CustomControl.InputBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lbComboVal1 = New System.Windows.Forms.Label()
        Me.comDropDown1 = New CustomControl.ComboBoxEx()
        Me.txtDoubleVal1 = New CustomControl.InputBox()
        Me.lblDoubleVal1 = New System.Windows.Forms.Label()
        Me.FlagsControl1 = New CustomControl.FlagsControl()
        Me.lbComboVal2 = New System.Windows.Forms.Label()
        Me.comDropDown2 = New CustomControl.ComboBoxEx()
        Me.txtStringVal1 = New CustomControl.InputBox()
        Me.lblStringVal1 = New System.Windows.Forms.Label()
        Me.lstFunctionType = New CustomControl.RoundedListview()
        Me.txtStringVal2 = New CustomControl.InputBox()
        Me.lblStringVal2 = New System.Windows.Forms.Label()
        Me.txtDoubleVal2 = New CustomControl.InputBox()
        Me.lblDoubleVal2 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(64, 31)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(85, 19)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Function No:"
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
        'txtDescription
        '
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.ClearIsBackSpace = False
        Me.txtDescription.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDescription.Location = New System.Drawing.Point(154, 56)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopUpTitle = ""
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtDescription.Size = New System.Drawing.Size(359, 20)
        Me.txtDescription.TabIndex = 78
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(49, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 20)
        Me.Label2.TabIndex = 77
        Me.Label2.Text = "Description:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(56, 79)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(92, 21)
        Me.Label5.TabIndex = 80
        Me.Label5.Text = "Function Type:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbComboVal1
        '
        Me.lbComboVal1.Location = New System.Drawing.Point(12, 231)
        Me.lbComboVal1.Name = "lbComboVal1"
        Me.lbComboVal1.Size = New System.Drawing.Size(136, 21)
        Me.lbComboVal1.TabIndex = 82
        Me.lbComboVal1.Text = "lbComboVal1"
        Me.lbComboVal1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lbComboVal1.Visible = False
        '
        'comDropDown1
        '
        Me.comDropDown1.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comDropDown1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comDropDown1.FormattingEnabled = True
        Me.comDropDown1.Location = New System.Drawing.Point(154, 230)
        Me.comDropDown1.Name = "comDropDown1"
        Me.comDropDown1.Size = New System.Drawing.Size(267, 22)
        Me.comDropDown1.TabIndex = 81
        Me.comDropDown1.Visible = False
        '
        'txtDoubleVal1
        '
        Me.txtDoubleVal1.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDoubleVal1.ClearIsBackSpace = False
        Me.txtDoubleVal1.DecimalPlaces = 2
        Me.txtDoubleVal1.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDoubleVal1.Location = New System.Drawing.Point(154, 276)
        Me.txtDoubleVal1.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtDoubleVal1.Name = "txtDoubleVal1"
        Me.txtDoubleVal1.PopUpTitle = ""
        Me.txtDoubleVal1.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtDoubleVal1.Size = New System.Drawing.Size(195, 22)
        Me.txtDoubleVal1.TabIndex = 84
        Me.txtDoubleVal1.Visible = False
        '
        'lblDoubleVal1
        '
        Me.lblDoubleVal1.Location = New System.Drawing.Point(12, 279)
        Me.lblDoubleVal1.Name = "lblDoubleVal1"
        Me.lblDoubleVal1.Size = New System.Drawing.Size(136, 19)
        Me.lblDoubleVal1.TabIndex = 83
        Me.lblDoubleVal1.Text = "lblDoubleVal1"
        Me.lblDoubleVal1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblDoubleVal1.Visible = False
        '
        'FlagsControl1
        '
        Me.FlagsControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlagsControl1.Flag = CType(0, Long)
        Me.FlagsControl1.Location = New System.Drawing.Point(12, 373)
        Me.FlagsControl1.Name = "FlagsControl1"
        Me.FlagsControl1.SingleColMode = False
        Me.FlagsControl1.Size = New System.Drawing.Size(776, 195)
        Me.FlagsControl1.TabIndex = 85
        Me.FlagsControl1.Visible = False
        '
        'lbComboVal2
        '
        Me.lbComboVal2.Location = New System.Drawing.Point(12, 253)
        Me.lbComboVal2.Name = "lbComboVal2"
        Me.lbComboVal2.Size = New System.Drawing.Size(136, 22)
        Me.lbComboVal2.TabIndex = 87
        Me.lbComboVal2.Text = "lbComboVal2"
        Me.lbComboVal2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lbComboVal2.Visible = False
        '
        'comDropDown2
        '
        Me.comDropDown2.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comDropDown2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comDropDown2.FormattingEnabled = True
        Me.comDropDown2.Location = New System.Drawing.Point(154, 253)
        Me.comDropDown2.Name = "comDropDown2"
        Me.comDropDown2.Size = New System.Drawing.Size(267, 22)
        Me.comDropDown2.TabIndex = 86
        Me.comDropDown2.Visible = False
        '
        'txtStringVal1
        '
        Me.txtStringVal1.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtStringVal1.ClearIsBackSpace = False
        Me.txtStringVal1.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtStringVal1.Location = New System.Drawing.Point(154, 322)
        Me.txtStringVal1.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtStringVal1.Name = "txtStringVal1"
        Me.txtStringVal1.PopUpTitle = ""
        Me.txtStringVal1.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtStringVal1.Size = New System.Drawing.Size(359, 23)
        Me.txtStringVal1.TabIndex = 89
        Me.txtStringVal1.Visible = False
        '
        'lblStringVal1
        '
        Me.lblStringVal1.Location = New System.Drawing.Point(12, 322)
        Me.lblStringVal1.Name = "lblStringVal1"
        Me.lblStringVal1.Size = New System.Drawing.Size(136, 23)
        Me.lblStringVal1.TabIndex = 88
        Me.lblStringVal1.Text = "lblStringVal1"
        Me.lblStringVal1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblStringVal1.Visible = False
        '
        'lstFunctionType
        '
        Me.lstFunctionType.AllowHilightItem = True
        Me.lstFunctionType.BackGroundColour = System.Drawing.Color.Black
        Me.lstFunctionType.BeepDisabled = False
        Me.lstFunctionType.ButtonTheme = CustomControl.fsButton.Themes.Black
        Me.lstFunctionType.CancelButtonText = "ESC"
        Me.lstFunctionType.ClearBufferDelay = 3
        Me.lstFunctionType.DefaultFontName = "Microsoft Sans Serif"
        Me.lstFunctionType.DefaultFontSize = 12.0!
        Me.lstFunctionType.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstFunctionType.HeaderHeight = 30
        Me.lstFunctionType.HilightBackColour = System.Drawing.Color.White
        Me.lstFunctionType.HilightForeColour = System.Drawing.Color.Black
        Me.lstFunctionType.ItemPadding = 5
        Me.lstFunctionType.Location = New System.Drawing.Point(154, 79)
        Me.lstFunctionType.MultiSelectMode = False
        Me.lstFunctionType.MultiToggleMode = False
        Me.lstFunctionType.Name = "lstFunctionType"
        Me.lstFunctionType.NoRecordsText = ""
        Me.lstFunctionType.OKButtonText = "OK"
        Me.lstFunctionType.ResizeColNo = 0
        Me.lstFunctionType.SearchCol = 2
        Me.lstFunctionType.SelectedIndex = 0
        Me.lstFunctionType.ShowHeaders = True
        Me.lstFunctionType.ShowOkCancelKeys = False
        Me.lstFunctionType.ShowScrollKeys = True
        Me.lstFunctionType.Size = New System.Drawing.Size(359, 147)
        Me.lstFunctionType.TabIndex = 90
        Me.lstFunctionType.Text = "RoundedListview1"
        Me.lstFunctionType.TopIndex = CType(0, Long)
        Me.lstFunctionType.UseFilteredSearch = True
        Me.lstFunctionType.WantGraphicToggle = False
        '
        'txtStringVal2
        '
        Me.txtStringVal2.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtStringVal2.ClearIsBackSpace = False
        Me.txtStringVal2.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtStringVal2.Location = New System.Drawing.Point(154, 345)
        Me.txtStringVal2.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtStringVal2.Name = "txtStringVal2"
        Me.txtStringVal2.PopUpTitle = ""
        Me.txtStringVal2.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtStringVal2.Size = New System.Drawing.Size(359, 23)
        Me.txtStringVal2.TabIndex = 92
        Me.txtStringVal2.Visible = False
        '
        'lblStringVal2
        '
        Me.lblStringVal2.Location = New System.Drawing.Point(12, 345)
        Me.lblStringVal2.Name = "lblStringVal2"
        Me.lblStringVal2.Size = New System.Drawing.Size(136, 23)
        Me.lblStringVal2.TabIndex = 91
        Me.lblStringVal2.Text = "lblStringVal2"
        Me.lblStringVal2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblStringVal2.Visible = False
        '
        'txtDoubleVal2
        '
        Me.txtDoubleVal2.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDoubleVal2.ClearIsBackSpace = False
        Me.txtDoubleVal2.DecimalPlaces = 2
        Me.txtDoubleVal2.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDoubleVal2.Location = New System.Drawing.Point(154, 299)
        Me.txtDoubleVal2.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtDoubleVal2.Name = "txtDoubleVal2"
        Me.txtDoubleVal2.PopUpTitle = ""
        Me.txtDoubleVal2.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtDoubleVal2.Size = New System.Drawing.Size(195, 22)
        Me.txtDoubleVal2.TabIndex = 94
        Me.txtDoubleVal2.Visible = False
        '
        'lblDoubleVal2
        '
        Me.lblDoubleVal2.Location = New System.Drawing.Point(12, 302)
        Me.lblDoubleVal2.Name = "lblDoubleVal2"
        Me.lblDoubleVal2.Size = New System.Drawing.Size(136, 19)
        Me.lblDoubleVal2.TabIndex = 93
        Me.lblDoubleVal2.Text = "lblDoubleVal2"
        Me.lblDoubleVal2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblDoubleVal2.Visible = False
        '
        'frmFunctions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.Color.Gray
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(800, 633)
        Me.Controls.Add(Me.txtDoubleVal2)
        Me.Controls.Add(Me.lblDoubleVal2)
        Me.Controls.Add(Me.txtStringVal2)
        Me.Controls.Add(Me.lblStringVal2)
        Me.Controls.Add(Me.lstFunctionType)
        Me.Controls.Add(Me.txtStringVal1)
        Me.Controls.Add(Me.lblStringVal1)
        Me.Controls.Add(Me.lbComboVal2)
        Me.Controls.Add(Me.comDropDown2)
        Me.Controls.Add(Me.FlagsControl1)
        Me.Controls.Add(Me.txtDoubleVal1)
        Me.Controls.Add(Me.lblDoubleVal1)
        Me.Controls.Add(Me.lbComboVal1)
        Me.Controls.Add(Me.comDropDown1)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmFunctions"
        Me.OKButtonVisible = True
        Me.Title = "Function Keys"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.Label5, 0)
        Me.Controls.SetChildIndex(Me.comDropDown1, 0)
        Me.Controls.SetChildIndex(Me.lbComboVal1, 0)
        Me.Controls.SetChildIndex(Me.lblDoubleVal1, 0)
        Me.Controls.SetChildIndex(Me.txtDoubleVal1, 0)
        Me.Controls.SetChildIndex(Me.FlagsControl1, 0)
        Me.Controls.SetChildIndex(Me.comDropDown2, 0)
        Me.Controls.SetChildIndex(Me.lbComboVal2, 0)
        Me.Controls.SetChildIndex(Me.lblStringVal1, 0)
        Me.Controls.SetChildIndex(Me.txtStringVal1, 0)
        Me.Controls.SetChildIndex(Me.lstFunctionType, 0)
        Me.Controls.SetChildIndex(Me.lblStringVal2, 0)
        Me.Controls.SetChildIndex(Me.txtStringVal2, 0)
        Me.Controls.SetChildIndex(Me.lblDoubleVal2, 0)
        Me.Controls.SetChildIndex(Me.txtDoubleVal2, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lbComboVal1 As System.Windows.Forms.Label
    Friend WithEvents comDropDown1 As CustomControl.ComboBoxEx
    Friend WithEvents txtDoubleVal1 As CustomControl.InputBox
    Friend WithEvents lblDoubleVal1 As System.Windows.Forms.Label
    Friend WithEvents FlagsControl1 As CustomControl.FlagsControl
    Friend WithEvents lbComboVal2 As System.Windows.Forms.Label
    Friend WithEvents comDropDown2 As CustomControl.ComboBoxEx
    Friend WithEvents txtStringVal1 As CustomControl.InputBox
    Friend WithEvents lblStringVal1 As System.Windows.Forms.Label
    Friend WithEvents lstFunctionType As CustomControl.RoundedListview
    Friend WithEvents txtStringVal2 As CustomControl.InputBox
    Friend WithEvents lblStringVal2 As System.Windows.Forms.Label
    Friend WithEvents txtDoubleVal2 As CustomControl.InputBox
    Friend WithEvents lblDoubleVal2 As System.Windows.Forms.Label

End Class
