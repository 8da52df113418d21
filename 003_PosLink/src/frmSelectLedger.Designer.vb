<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectLedger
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
        Me.RoundedListview1 = New CustomControl.RoundedListview()
        Me.InputKeyboard1 = New CustomControl.OnScreenKeyboard()
        Me.SuspendLayout()
        '
        'RoundedListview1
        '
        Me.RoundedListview1.AllowHilightItem = True
        Me.RoundedListview1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.RoundedListview1.BackColor = System.Drawing.Color.Transparent
        Me.RoundedListview1.BackGroundColour = System.Drawing.Color.Black
        Me.RoundedListview1.BeepDisabled = False
        Me.RoundedListview1.CancelButtonText = "ESC"
        Me.RoundedListview1.ClearBufferDelay = 3
        Me.RoundedListview1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RoundedListview1.ForeColor = System.Drawing.Color.White
        Me.RoundedListview1.HeaderHeight = 30
        Me.RoundedListview1.HilightBackColour = System.Drawing.Color.White
        Me.RoundedListview1.HilightForeColour = System.Drawing.Color.Black
        Me.RoundedListview1.ItemPadding = 5
        Me.RoundedListview1.Location = New System.Drawing.Point(12, 57)
        Me.RoundedListview1.MultiSelectMode = False
        Me.RoundedListview1.MultiToggleMode = False
        Me.RoundedListview1.Name = "RoundedListview1"
        Me.RoundedListview1.OKButtonText = "OK"
        Me.RoundedListview1.SearchCol = 2
        Me.RoundedListview1.SelectedIndex = 0
        Me.RoundedListview1.ShowHeaders = False
        Me.RoundedListview1.ShowOkCancelKeys = True
        Me.RoundedListview1.ShowScrollKeys = True
        Me.RoundedListview1.Size = New System.Drawing.Size(768, 304)
        Me.RoundedListview1.TabIndex = 3
        Me.RoundedListview1.Text = "RoundedListview1"
        Me.RoundedListview1.TopIndex = CType(0, Long)
        '
        'InputKeyboard1
        '
        Me.InputKeyboard1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InputKeyboard1.ArrowKeys = False
        Me.InputKeyboard1.BackColor = System.Drawing.Color.Transparent
        Me.InputKeyboard1.BeepDisabled = False
        Me.InputKeyboard1.ButtonColour = System.Drawing.Color.LightGray
        Me.InputKeyboard1.ButtonTheme = CustomControl.fsButton.Themes.GoldTheme
        Me.InputKeyboard1.CapsLock = False
        Me.InputKeyboard1.DontShiftNumbers = False
        Me.InputKeyboard1.FocusControl = Nothing
        Me.InputKeyboard1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InputKeyboard1.Location = New System.Drawing.Point(12, 368)
        Me.InputKeyboard1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.InputKeyboard1.MaxChars = CType(0, Long)
        Me.InputKeyboard1.MultiLine = False
        Me.InputKeyboard1.Name = "InputKeyboard1"
        Me.InputKeyboard1.ShowCaps = True
        Me.InputKeyboard1.Size = New System.Drawing.Size(768, 201)
        Me.InputKeyboard1.SuspendPaint = False
        Me.InputKeyboard1.TabIndex = 4
        '
        'frmSelectLedger
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(800, 582)
        Me.Controls.Add(Me.InputKeyboard1)
        Me.Controls.Add(Me.RoundedListview1)
        Me.Margin = New System.Windows.Forms.Padding(8, 10, 8, 10)
        Me.Name = "frmSelectLedger"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Title = "Select Ledger Account"
        Me.WantExitButton = False
        Me.WantOKButton = False
        Me.Controls.SetChildIndex(Me.RoundedListview1, 0)
        Me.Controls.SetChildIndex(Me.InputKeyboard1, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RoundedListview1 As CustomControl.RoundedListview
    Friend WithEvents InputKeyboard1 As CustomControl.OnScreenKeyboard
End Class
