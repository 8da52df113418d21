<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditExchRate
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
        Me.btnGetRate = New CustomControl.fsButton()
        Me.txtExchRate = New CustomControl.InputBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtLastTradeDate = New CustomControl.InputBox()
        Me.SuspendLayout()
        '
        'btnGetRate
        '
        Me.btnGetRate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnGetRate.ButtonTheme = CustomControl.fsButton.Themes.Style10
        Me.btnGetRate.Location = New System.Drawing.Point(12, 143)
        Me.btnGetRate.Name = "btnGetRate"
        Me.btnGetRate.Size = New System.Drawing.Size(106, 33)
        Me.btnGetRate.TabIndex = 99
        Me.btnGetRate.Text = "Get Latest Rate"
        Me.btnGetRate.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'txtExchRate
        '
        Me.txtExchRate.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtExchRate.DecimalPlaces = 2
        Me.txtExchRate.Location = New System.Drawing.Point(144, 64)
        Me.txtExchRate.LookFeel = CustomControl.InputBox.enumLookAndFeel.Flat
        Me.txtExchRate.Name = "txtExchRate"
        Me.txtExchRate.PopupType = CustomControl.InputBox.MaskOptions.NumericPopup
        Me.txtExchRate.Size = New System.Drawing.Size(133, 22)
        Me.txtExchRate.TabIndex = 98
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Location = New System.Drawing.Point(53, 64)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(85, 22)
        Me.Label9.TabIndex = 97
        Me.Label9.Text = "Exch Rate:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Location = New System.Drawing.Point(25, 94)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(113, 22)
        Me.Label10.TabIndex = 100
        Me.Label10.Text = "Last Trade Date:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtLastTradeDate
        '
        Me.txtLastTradeDate.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtLastTradeDate.DecimalPlaces = 2
        Me.txtLastTradeDate.Location = New System.Drawing.Point(144, 94)
        Me.txtLastTradeDate.LookFeel = CustomControl.InputBox.enumLookAndFeel.Flat
        Me.txtLastTradeDate.Name = "txtLastTradeDate"
        Me.txtLastTradeDate.PopupType = CustomControl.InputBox.MaskOptions.DateTimePopup
        Me.txtLastTradeDate.Size = New System.Drawing.Size(222, 22)
        Me.txtLastTradeDate.TabIndex = 101
        '
        'frmEditExchRate
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ClientSize = New System.Drawing.Size(401, 186)
        Me.Controls.Add(Me.txtLastTradeDate)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.btnGetRate)
        Me.Controls.Add(Me.txtExchRate)
        Me.Controls.Add(Me.Label9)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmEditExchRate"
        Me.Title = "Edit Exchange Rate"
        Me.Controls.SetChildIndex(Me.Label9, 0)
        Me.Controls.SetChildIndex(Me.txtExchRate, 0)
        Me.Controls.SetChildIndex(Me.btnGetRate, 0)
        Me.Controls.SetChildIndex(Me.Label10, 0)
        Me.Controls.SetChildIndex(Me.txtLastTradeDate, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnGetRate As CustomControl.fsButton
    Friend WithEvents txtExchRate As CustomControl.InputBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtLastTradeDate As CustomControl.InputBox
End Class
