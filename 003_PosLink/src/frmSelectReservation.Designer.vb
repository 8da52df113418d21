<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectReservation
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
        Me.KeyPadControl1 = New CustomControl.Keypad()
        Me.btnWalkIn = New CustomControl.fsButton()
        Me.btnMoreInfo = New CustomControl.fsButton()
        Me.btnUnallocate = New CustomControl.fsButton()
        Me.btnShowAllBookings = New CustomControl.fsButton()
        Me.btnAllocate = New CustomControl.fsButton()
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
        Me.RoundedListview1.ButtonTheme = CustomControl.fsButton.Themes.Blue
        Me.RoundedListview1.CancelButtonText = "ESC"
        Me.RoundedListview1.ClearBufferDelay = CType(3, Long)
        Me.RoundedListview1.DefaultFontName = "Microsoft Sans Serif"
        Me.RoundedListview1.DefaultFontSize = 12.0!
        Me.RoundedListview1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RoundedListview1.HeaderHeight = 30
        Me.RoundedListview1.HilightBackColour = System.Drawing.Color.White
        Me.RoundedListview1.HilightForeColour = System.Drawing.Color.Black
        Me.RoundedListview1.ItemPadding = 15
        Me.RoundedListview1.Location = New System.Drawing.Point(13, 54)
        Me.RoundedListview1.MultiSelectMode = False
        Me.RoundedListview1.MultiToggleMode = False
        Me.RoundedListview1.Name = "RoundedListview1"
        Me.RoundedListview1.NoRecordsText = ""
        Me.RoundedListview1.OKButtonText = "OK"
        Me.RoundedListview1.ResizeColNo = 0
        Me.RoundedListview1.SearchCol = 2
        Me.RoundedListview1.SelectedIndex = 0
        Me.RoundedListview1.ShowOkCancelKeys = True
        Me.RoundedListview1.ShowScrollKeys = True
        Me.RoundedListview1.Size = New System.Drawing.Size(758, 393)
        Me.RoundedListview1.TabIndex = 5
        Me.RoundedListview1.Text = "RoundedListview1"
        Me.RoundedListview1.TopIndex = CType(0, Long)
        Me.RoundedListview1.UseFilteredSearch = False
        Me.RoundedListview1.WantGraphicToggle = False
        '
        'KeyPadControl1
        '
        Me.KeyPadControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.KeyPadControl1.BackColor = System.Drawing.Color.Transparent
        Me.KeyPadControl1.BeepDisabled = False
        Me.KeyPadControl1.ButtonTheme = CustomControl.fsButton.Themes.Blue
        Me.KeyPadControl1.Cols = 3
        Me.KeyPadControl1.DecimalPlaces = 0
        Me.KeyPadControl1.DisplayControl = Nothing
        Me.KeyPadControl1.EnableRaisingEvents = True
        Me.KeyPadControl1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.KeyPadControl1.FontName = "Microsoft Sans Serif"
        Me.KeyPadControl1.FontSize = 10.0!
        Me.KeyPadControl1.FontStyle = System.Drawing.FontStyle.Regular
        Me.KeyPadControl1.FreeDecimal = False
        Me.KeyPadControl1.Keygap = 0
        Me.KeyPadControl1.Location = New System.Drawing.Point(145, 277)
        Me.KeyPadControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.KeyPadControl1.Mask = CustomControl.Keypad.eMaskOptions.NoMask
        Me.KeyPadControl1.MaxEntryLength = 0
        Me.KeyPadControl1.MaxValue = 0L
        Me.KeyPadControl1.MinEntryLength = 0
        Me.KeyPadControl1.MouseEventsDisabled = False
        Me.KeyPadControl1.Name = "KeyPadControl1"
        Me.KeyPadControl1.Password = False
        Me.KeyPadControl1.Rows = 3
        Me.KeyPadControl1.Size = New System.Drawing.Size(494, 60)
        Me.KeyPadControl1.SizeToFit = False
        Me.KeyPadControl1.TabIndex = 7
        Me.KeyPadControl1.Value = ""
        Me.KeyPadControl1.Visible = False
        Me.KeyPadControl1.WantABCText = False
        '
        'btnWalkIn
        '
        Me.btnWalkIn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnWalkIn.BackColor = System.Drawing.Color.Transparent
        Me.btnWalkIn.ButtonTheme = CustomControl.fsButton.Themes.Blue
        Me.btnWalkIn.Location = New System.Drawing.Point(13, 463)
        Me.btnWalkIn.Name = "btnWalkIn"
        Me.btnWalkIn.Size = New System.Drawing.Size(105, 79)
        Me.btnWalkIn.TabIndex = 8
        Me.btnWalkIn.Text = "Walk In"
        Me.btnWalkIn.ThemeColor = System.Drawing.SystemColors.Control
        '
        'btnMoreInfo
        '
        Me.btnMoreInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnMoreInfo.BackColor = System.Drawing.Color.Transparent
        Me.btnMoreInfo.ButtonTheme = CustomControl.fsButton.Themes.Blue
        Me.btnMoreInfo.Location = New System.Drawing.Point(124, 463)
        Me.btnMoreInfo.Name = "btnMoreInfo"
        Me.btnMoreInfo.Size = New System.Drawing.Size(105, 79)
        Me.btnMoreInfo.TabIndex = 9
        Me.btnMoreInfo.Text = "More Info"
        Me.btnMoreInfo.ThemeColor = System.Drawing.SystemColors.Control
        '
        'btnUnallocate
        '
        Me.btnUnallocate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnUnallocate.BackColor = System.Drawing.Color.Transparent
        Me.btnUnallocate.ButtonTheme = CustomControl.fsButton.Themes.Blue
        Me.btnUnallocate.Location = New System.Drawing.Point(235, 463)
        Me.btnUnallocate.Name = "btnUnallocate"
        Me.btnUnallocate.Size = New System.Drawing.Size(105, 79)
        Me.btnUnallocate.TabIndex = 10
        Me.btnUnallocate.Text = "Unallocate"
        Me.btnUnallocate.ThemeColor = System.Drawing.SystemColors.Control
        '
        'btnShowAllBookings
        '
        Me.btnShowAllBookings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnShowAllBookings.BackColor = System.Drawing.Color.Transparent
        Me.btnShowAllBookings.ButtonTheme = CustomControl.fsButton.Themes.Blue
        Me.btnShowAllBookings.Location = New System.Drawing.Point(346, 463)
        Me.btnShowAllBookings.Name = "btnShowAllBookings"
        Me.btnShowAllBookings.Size = New System.Drawing.Size(105, 79)
        Me.btnShowAllBookings.TabIndex = 11
        Me.btnShowAllBookings.Text = "Show All Bookings"
        Me.btnShowAllBookings.ThemeColor = System.Drawing.SystemColors.Control
        '
        'btnAllocate
        '
        Me.btnAllocate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAllocate.BackColor = System.Drawing.Color.Transparent
        Me.btnAllocate.ButtonTheme = CustomControl.fsButton.Themes.Blue
        Me.btnAllocate.Location = New System.Drawing.Point(457, 463)
        Me.btnAllocate.Name = "btnAllocate"
        Me.btnAllocate.Size = New System.Drawing.Size(105, 79)
        Me.btnAllocate.TabIndex = 12
        Me.btnAllocate.Text = "Allocate"
        Me.btnAllocate.ThemeColor = System.Drawing.SystemColors.Control
        '
        'frmSelectReservation
        '
        Me.ClientSize = New System.Drawing.Size(783, 554)
        Me.Controls.Add(Me.btnAllocate)
        Me.Controls.Add(Me.btnShowAllBookings)
        Me.Controls.Add(Me.btnUnallocate)
        Me.Controls.Add(Me.btnMoreInfo)
        Me.Controls.Add(Me.btnWalkIn)
        Me.Controls.Add(Me.KeyPadControl1)
        Me.Controls.Add(Me.RoundedListview1)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmSelectReservation"
        Me.WantExitButton = False
        Me.WantOKButton = False
        Me.Controls.SetChildIndex(Me.RoundedListview1, 0)
        Me.Controls.SetChildIndex(Me.KeyPadControl1, 0)
        Me.Controls.SetChildIndex(Me.btnWalkIn, 0)
        Me.Controls.SetChildIndex(Me.btnMoreInfo, 0)
        Me.Controls.SetChildIndex(Me.btnUnallocate, 0)
        Me.Controls.SetChildIndex(Me.btnShowAllBookings, 0)
        Me.Controls.SetChildIndex(Me.btnAllocate, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RoundedListview1 As CustomControl.RoundedListview
    Friend WithEvents KeyPadControl1 As CustomControl.Keypad
    Friend WithEvents btnWalkIn As CustomControl.fsButton
    Friend WithEvents btnMoreInfo As CustomControl.fsButton
    Friend WithEvents btnUnallocate As CustomControl.fsButton
    Friend WithEvents btnShowAllBookings As CustomControl.fsButton
    Friend WithEvents btnAllocate As CustomControl.fsButton
End Class
