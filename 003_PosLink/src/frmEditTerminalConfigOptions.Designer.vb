<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditTerminalConfigOptions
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
        Me.components = New System.ComponentModel.Container
        Me.ButtonToggleControl1 = New CustomControl.ButtonToggleControl(Me.components)
        Me.RoundedListview1 = New CustomControl.RoundedListview
        Me.txtLongValue = New CustomControl.InputBox
        Me.SuspendLayout()
        '
        'ButtonToggleControl1
        '
        Me.ButtonToggleControl1.Cols = 1
        Me.ButtonToggleControl1.FontName = "Microsoft Sans Serif"
        Me.ButtonToggleControl1.FontSize = 10.0!
        Me.ButtonToggleControl1.FontStyle = System.Drawing.FontStyle.Regular
        Me.ButtonToggleControl1.Location = New System.Drawing.Point(28, 59)
        Me.ButtonToggleControl1.Name = "ButtonToggleControl1"
        Me.ButtonToggleControl1.OffColour = System.Drawing.Color.Red
        Me.ButtonToggleControl1.SelectedItem = Nothing
        Me.ButtonToggleControl1.Size = New System.Drawing.Size(495, 70)
        Me.ButtonToggleControl1.TabIndex = 6
        Me.ButtonToggleControl1.Text = "ButtonToggleControl1"
        Me.ButtonToggleControl1.Theme = CustomControl.fsButton.Themes.Grey
        '
        'RoundedListview1
        '
        Me.RoundedListview1.AllowHilightItem = True
        Me.RoundedListview1.BackColor = System.Drawing.Color.Transparent
        Me.RoundedListview1.BackGroundColour = System.Drawing.Color.Black
        Me.RoundedListview1.BeepDisabled = False
        Me.RoundedListview1.CancelButtonText = "ESC"
        Me.RoundedListview1.ClearBufferDelay = 3
        Me.RoundedListview1.EnableKineticScroll = False
        Me.RoundedListview1.HeaderHeight = 30
        Me.RoundedListview1.HilightBackColour = System.Drawing.Color.White
        Me.RoundedListview1.HilightForeColour = System.Drawing.Color.Black
        Me.RoundedListview1.ItemPadding = 0
        Me.RoundedListview1.Location = New System.Drawing.Point(9, 45)
        Me.RoundedListview1.MultiSelectMode = False
        Me.RoundedListview1.MultiToggleMode = False
        Me.RoundedListview1.Name = "RoundedListview1"
        Me.RoundedListview1.NoRecordsText = ""
        Me.RoundedListview1.OKButtonText = "OK"
        Me.RoundedListview1.SearchCol = 2
        Me.RoundedListview1.SelectedIndex = 0
        Me.RoundedListview1.ShowFooters = False
        Me.RoundedListview1.ShowHeaders = False
        Me.RoundedListview1.ShowOkCancelKeys = False
        Me.RoundedListview1.ShowScrollKeys = True
        Me.RoundedListview1.Size = New System.Drawing.Size(536, 268)
        Me.RoundedListview1.TabIndex = 7
        Me.RoundedListview1.Text = "RoundedListview1"
        Me.RoundedListview1.TopIndex = 0
        Me.RoundedListview1.UseFilteredSearch = False
        '
        'txtLongValue
        '
        Me.txtLongValue.BeepDisabled = False
        Me.txtLongValue.DallasFilterEnabled = False
        Me.txtLongValue.DateTimeValue = New Date(CType(0, Long))
        Me.txtLongValue.DecimalPlaces = 0
        Me.txtLongValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLongValue.Location = New System.Drawing.Point(98, 153)
        Me.txtLongValue.MaxLength = 0
        Me.txtLongValue.MultiLine = False
        Me.txtLongValue.Name = "txtLongValue"
        Me.txtLongValue.PopupButtonColour = System.Drawing.Color.Empty
        Me.txtLongValue.PopupColour1 = System.Drawing.Color.Empty
        Me.txtLongValue.PopupColour2 = System.Drawing.Color.Empty
        Me.txtLongValue.PopupFontName = ""
        Me.txtLongValue.PopupFontSize = 0.0!
        Me.txtLongValue.PopupFontStyle = System.Drawing.FontStyle.Regular
        Me.txtLongValue.PopupForeColour = System.Drawing.Color.Empty
        Me.txtLongValue.PopupTheme = CustomControl.fsButton.Themes.Grey
        Me.txtLongValue.PopupType = CustomControl.InputBox.MaskOptions.UserMask
        Me.txtLongValue.Size = New System.Drawing.Size(315, 47)
        Me.txtLongValue.SwipeCardFilterEnabled = False
        Me.txtLongValue.TabIndex = 8
        Me.txtLongValue.Title = ""
        Me.txtLongValue.Visible = False
        Me.txtLongValue.WantButton = True
        '
        'frmEditTerminalConfigOptions
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(561, 368)
        Me.Controls.Add(Me.txtLongValue)
        Me.Controls.Add(Me.RoundedListview1)
        Me.Controls.Add(Me.ButtonToggleControl1)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmEditTerminalConfigOptions"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Controls.SetChildIndex(Me.ButtonToggleControl1, 0)
        Me.Controls.SetChildIndex(Me.RoundedListview1, 0)
        Me.Controls.SetChildIndex(Me.txtLongValue, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButtonToggleControl1 As CustomControl.ButtonToggleControl
    Friend WithEvents RoundedListview1 As CustomControl.RoundedListview
    Friend WithEvents txtLongValue As CustomControl.InputBox
End Class
