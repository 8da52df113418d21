<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAddProduct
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
        Me.lstItems = New CustomControl.RoundedListview
        Me.InputKeyboard1 = New CustomControl.OnScreenKeyboard
        Me.SuspendLayout()
        '
        'lstItems
        '
        Me.lstItems.AllowHilightItem = True
        Me.lstItems.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstItems.BackGroundColour = System.Drawing.Color.Black
        Me.lstItems.BeepDisabled = False
        Me.lstItems.ButtonTheme = CustomControl.fsButton.Themes.K_ClubGreen
        Me.lstItems.CancelButtonText = "ESC"
        Me.lstItems.ClearBufferDelay = 1
        Me.lstItems.DefaultFontName = "Microsoft Sans Serif"
        Me.lstItems.DefaultFontSize = 9.75!
        Me.lstItems.HeaderHeight = 30
        Me.lstItems.HilightBackColour = System.Drawing.Color.White
        Me.lstItems.HilightForeColour = System.Drawing.Color.Black
        Me.lstItems.ItemPadding = 0
        Me.lstItems.Location = New System.Drawing.Point(12, 52)
        Me.lstItems.MultiSelectMode = False
        Me.lstItems.MultiToggleMode = False
        Me.lstItems.Name = "lstItems"
        Me.lstItems.NoRecordsText = ""
        Me.lstItems.OKButtonText = "OK"
        Me.lstItems.ResizeColNo = 0
        Me.lstItems.SearchCol = 2
        Me.lstItems.SelectedIndex = 0
        Me.lstItems.ShowOkCancelKeys = True
        Me.lstItems.ShowScrollKeys = True
        Me.lstItems.Size = New System.Drawing.Size(673, 295)
        Me.lstItems.TabIndex = 7
        Me.lstItems.Text = "lstItems"
        Me.lstItems.TopIndex = CType(0, Long)
        Me.lstItems.UseFilteredSearch = False
        Me.lstItems.WantGraphicToggle = False
        '
        'InputKeyboard1
        '
        Me.InputKeyboard1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InputKeyboard1.ArrowKeys = False
        Me.InputKeyboard1.BackColor = System.Drawing.Color.Transparent
        Me.InputKeyboard1.BeepDisabled = False
        Me.InputKeyboard1.ButtonColour = System.Drawing.Color.LightGray
        Me.InputKeyboard1.ButtonTheme = CustomControl.fsButton.Themes.K_ClubGreen
        Me.InputKeyboard1.CapsLock = False
        Me.InputKeyboard1.DontShiftNumbers = False
        Me.InputKeyboard1.FocusControl = Nothing
        Me.InputKeyboard1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InputKeyboard1.KeyPadding = 0
        Me.InputKeyboard1.Location = New System.Drawing.Point(12, 354)
        Me.InputKeyboard1.MainWindowHandle = 0
        Me.InputKeyboard1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.InputKeyboard1.MaxChars = 0
        Me.InputKeyboard1.MultiLine = False
        Me.InputKeyboard1.Name = "InputKeyboard1"
        Me.InputKeyboard1.ShowCaps = True
        Me.InputKeyboard1.Size = New System.Drawing.Size(673, 201)
        Me.InputKeyboard1.SuspendPaint = False
        Me.InputKeyboard1.TabIndex = 12
        '
        'frmAddProduct
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(700, 568)
        Me.Controls.Add(Me.InputKeyboard1)
        Me.Controls.Add(Me.lstItems)
        Me.DeleteButtonText = "Clear"
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmAddProduct"
        Me.WantExitButton = False
        Me.WantOKButton = False
        Me.Controls.SetChildIndex(Me.lstItems, 0)
        Me.Controls.SetChildIndex(Me.InputKeyboard1, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lstItems As CustomControl.RoundedListview
    Friend WithEvents InputKeyboard1 As CustomControl.OnScreenKeyboard
End Class
