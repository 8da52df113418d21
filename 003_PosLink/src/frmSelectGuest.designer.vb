<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectGuest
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
        Me.lstGuests = New CustomControl.RoundedListview()
        Me.KeyPadControl1 = New CustomControl.Keypad()
        Me.SuspendLayout()
        '
        'lstGuests
        '
        Me.lstGuests.AllowHilightItem = True
        Me.lstGuests.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lstGuests.BackColor = System.Drawing.Color.Transparent
        Me.lstGuests.BackGroundColour = System.Drawing.Color.Black
        Me.lstGuests.BeepDisabled = False
        Me.lstGuests.CancelButtonText = "ESC"
        Me.lstGuests.ClearBufferDelay = 3
        Me.lstGuests.EnableKineticScroll = False
        Me.lstGuests.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstGuests.HeaderHeight = 30
        Me.lstGuests.HilightBackColour = System.Drawing.Color.White
        Me.lstGuests.HilightForeColour = System.Drawing.Color.Black
        Me.lstGuests.ItemPadding = 0
        Me.lstGuests.Location = New System.Drawing.Point(12, 60)
        Me.lstGuests.MultiSelectMode = False
        Me.lstGuests.MultiToggleMode = False
        Me.lstGuests.Name = "lstGuests"
        Me.lstGuests.NoRecordsText = ""
        Me.lstGuests.OKButtonText = "OK"
        Me.lstGuests.SearchCol = 2
        Me.lstGuests.SelectedIndex = 0
        Me.lstGuests.ShowFooters = False
        Me.lstGuests.ShowHeaders = False
        Me.lstGuests.ShowOkCancelKeys = False
        Me.lstGuests.ShowScrollKeys = True
        Me.lstGuests.Size = New System.Drawing.Size(613, 401)
        Me.lstGuests.TabIndex = 5
        Me.lstGuests.Text = "RoundedListview1"
        Me.lstGuests.TopIndex = CType(0, Long)
        Me.lstGuests.UseFilteredSearch = False
        '
        'KeyPadControl1
        '
        Me.KeyPadControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.KeyPadControl1.BackColor = System.Drawing.Color.Transparent
        Me.KeyPadControl1.BeepDisabled = False
        Me.KeyPadControl1.ButtonTheme = CustomControl.fsButton.Themes.EposDefault
        Me.KeyPadControl1.Cols = 2
        Me.KeyPadControl1.DecimalPlaces = 0
        Me.KeyPadControl1.DisplayControl = Nothing
        Me.KeyPadControl1.EnableRaisingEvents = True
        Me.KeyPadControl1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.KeyPadControl1.FontName = "Microsoft Sans Serif"
        Me.KeyPadControl1.FontSize = 10.0!
        Me.KeyPadControl1.FontStyle = System.Drawing.FontStyle.Regular
        Me.KeyPadControl1.Location = New System.Drawing.Point(12, 411)
        Me.KeyPadControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.KeyPadControl1.MaxEntryLength = 0
        Me.KeyPadControl1.MaxValue = CType(0, Long)
        Me.KeyPadControl1.MinEntryLength = 0
        Me.KeyPadControl1.MouseEventsDisabled = False
        Me.KeyPadControl1.Name = "KeyPadControl1"
        Me.KeyPadControl1.Password = False
        Me.KeyPadControl1.Rows = 1
        Me.KeyPadControl1.Size = New System.Drawing.Size(613, 60)
        Me.KeyPadControl1.SizeToFit = False
        Me.KeyPadControl1.TabIndex = 7
        Me.KeyPadControl1.Value = ""
        Me.KeyPadControl1.Visible = False
        Me.KeyPadControl1.WantABCText = False
        '
        'frmSelectGuest
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(641, 520)
        Me.Controls.Add(Me.KeyPadControl1)
        Me.Controls.Add(Me.lstGuests)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmSelectGuest"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Title = "Select Guest"
        Me.Controls.SetChildIndex(Me.lstGuests, 0)
        Me.Controls.SetChildIndex(Me.KeyPadControl1, 0)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lstGuests As CustomControl.RoundedListview
    Friend WithEvents KeyPadControl1 As CustomControl.Keypad
End Class
