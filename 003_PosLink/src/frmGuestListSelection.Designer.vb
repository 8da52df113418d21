<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGuestListSelection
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
        Me.OnScreenKeyboard1 = New CustomControl.OnScreenKeyboard()
        Me.KeyPadControl1 = New CustomControl.Keypad()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.comRoomType = New CustomControl.ComboBoxEx2()
        Me.SuspendLayout()
        '
        'RoundedListview1
        '
        Me.RoundedListview1.AllowHilightItem = True
        Me.RoundedListview1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RoundedListview1.BackColor = System.Drawing.Color.Transparent
        Me.RoundedListview1.BackGroundColour = System.Drawing.Color.Black
        Me.RoundedListview1.BeepDisabled = False
        Me.RoundedListview1.ButtonTheme = CustomControl.fsButton.Themes.Black
        Me.RoundedListview1.CancelButtonText = "ESC"
        Me.RoundedListview1.ClearBufferDelay = 3
        Me.RoundedListview1.DefaultFontName = "Microsoft Sans Serif"
        Me.RoundedListview1.DefaultFontSize = 12.0!
        Me.RoundedListview1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RoundedListview1.ForeColor = System.Drawing.Color.White
        Me.RoundedListview1.HeaderHeight = 30
        Me.RoundedListview1.HilightBackColour = System.Drawing.Color.White
        Me.RoundedListview1.HilightForeColour = System.Drawing.Color.Black
        Me.RoundedListview1.ItemPadding = 0
        Me.RoundedListview1.Location = New System.Drawing.Point(13, 77)
        Me.RoundedListview1.MultiSelectMode = False
        Me.RoundedListview1.MultiToggleMode = False
        Me.RoundedListview1.Name = "RoundedListview1"
        Me.RoundedListview1.NoRecordsText = ""
        Me.RoundedListview1.OKButtonText = "OK"
        Me.RoundedListview1.ResizeColNo = 0
        Me.RoundedListview1.SearchCol = 2
        Me.RoundedListview1.SelectedIndex = 0
        Me.RoundedListview1.ShowHeaders = True
        Me.RoundedListview1.ShowOkCancelKeys = True
        Me.RoundedListview1.ShowScrollKeys = True
        Me.RoundedListview1.Size = New System.Drawing.Size(656, 341)
        Me.RoundedListview1.TabIndex = 3
        Me.RoundedListview1.Text = "RoundedListview1"
        Me.RoundedListview1.TopIndex = CType(0, Long)
        Me.RoundedListview1.UseFilteredSearch = False
        Me.RoundedListview1.WantGraphicToggle = False
        '
        'OnScreenKeyboard1
        '
        Me.OnScreenKeyboard1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OnScreenKeyboard1.ArrowKeys = False
        Me.OnScreenKeyboard1.BackColor = System.Drawing.Color.Transparent
        Me.OnScreenKeyboard1.BeepDisabled = False
        Me.OnScreenKeyboard1.ButtonColour = System.Drawing.Color.LightGray
        Me.OnScreenKeyboard1.ButtonTheme = CustomControl.fsButton.Themes.Black
        Me.OnScreenKeyboard1.CapsLock = False
        Me.OnScreenKeyboard1.DontShiftNumbers = False
        Me.OnScreenKeyboard1.FocusControl = Nothing
        Me.OnScreenKeyboard1.KeyPadding = 0
        Me.OnScreenKeyboard1.Location = New System.Drawing.Point(13, 424)
        Me.OnScreenKeyboard1.MainWindowHandle = CType(0, Long)
        Me.OnScreenKeyboard1.MaxChars = CType(0, Long)
        Me.OnScreenKeyboard1.MultiLine = False
        Me.OnScreenKeyboard1.Name = "OnScreenKeyboard1"
        Me.OnScreenKeyboard1.ShowCaps = True
        Me.OnScreenKeyboard1.Size = New System.Drawing.Size(656, 190)
        Me.OnScreenKeyboard1.SuspendPaint = False
        Me.OnScreenKeyboard1.TabIndex = 6
        Me.OnScreenKeyboard1.Text = "OnScreenKeyboard1"
        '
        'KeyPadControl1
        '
        Me.KeyPadControl1.BeepDisabled = False
        Me.KeyPadControl1.ButtonPadding = 0
        Me.KeyPadControl1.ButtonTheme = CustomControl.fsButton.Themes.Black
        Me.KeyPadControl1.Cols = 3
        Me.KeyPadControl1.DecimalPlaces = 0
        Me.KeyPadControl1.DisplayControl = Nothing
        Me.KeyPadControl1.EnableRaisingEvents = True
        Me.KeyPadControl1.FontName = "Microsoft Sans Serif"
        Me.KeyPadControl1.FontSize = 10.0!
        Me.KeyPadControl1.FontStyle = System.Drawing.FontStyle.Regular
        Me.KeyPadControl1.FreeDecimal = False
        Me.KeyPadControl1.Keygap = 2
        Me.KeyPadControl1.Location = New System.Drawing.Point(0, 0)
        Me.KeyPadControl1.Mask = CustomControl.Keypad.eMaskOptions.None
        Me.KeyPadControl1.MaxEntryLength = 0
        Me.KeyPadControl1.MaxValue = CType(0, Long)
        Me.KeyPadControl1.MinEntryLength = 0
        Me.KeyPadControl1.MouseEventsDisabled = False
        Me.KeyPadControl1.Name = "KeyPadControl1"
        Me.KeyPadControl1.Password = False
        Me.KeyPadControl1.Rows = 3
        Me.KeyPadControl1.Size = New System.Drawing.Size(0, 0)
        Me.KeyPadControl1.SizeToFit = False
        Me.KeyPadControl1.TabIndex = 6
        Me.KeyPadControl1.Value = ""
        Me.KeyPadControl1.WantABCText = False
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label2.Location = New System.Drawing.Point(14, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(120, 31)
        Me.Label2.TabIndex = 21
        Me.Label2.Text = "Booking Type:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comRoomType
        '
        Me.comRoomType.BackgroundColour = System.Drawing.Color.White
        Me.comRoomType.BeepDisabled = False
        Me.comRoomType.ButtonColour = System.Drawing.Color.Empty
        Me.comRoomType.ButtonTextColour = System.Drawing.Color.Empty
        Me.comRoomType.ButtonTheme = CustomControl.fsButton.Themes.White
        Me.comRoomType.Location = New System.Drawing.Point(140, 40)
        Me.comRoomType.MaxDropItems = 10
        Me.comRoomType.Name = "comRoomType"
        Me.comRoomType.SelectedIndex = 0
        Me.comRoomType.SelectedItem = Nothing
        Me.comRoomType.SingleClickSelection = True
        Me.comRoomType.Size = New System.Drawing.Size(295, 31)
        Me.comRoomType.TabIndex = 20
        Me.comRoomType.Text = "ComboBoxEx21"
        '
        'frmGuestListSelection
        '
        Me.ClientSize = New System.Drawing.Size(683, 627)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.comRoomType)
        Me.Controls.Add(Me.KeyPadControl1)
        Me.Controls.Add(Me.OnScreenKeyboard1)
        Me.Controls.Add(Me.RoundedListview1)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmGuestListSelection"
        Me.WantExitButton = False
        Me.WantOKButton = False
        Me.Controls.SetChildIndex(Me.RoundedListview1, 0)
        Me.Controls.SetChildIndex(Me.OnScreenKeyboard1, 0)
        Me.Controls.SetChildIndex(Me.KeyPadControl1, 0)
        Me.Controls.SetChildIndex(Me.comRoomType, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RoundedListview1 As CustomControl.RoundedListview
    Friend WithEvents OnScreenKeyboard1 As CustomControl.OnScreenKeyboard
    Friend WithEvents KeyPadControl1 As CustomControl.Keypad
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents comRoomType As CustomControl.ComboBoxEx2
End Class
