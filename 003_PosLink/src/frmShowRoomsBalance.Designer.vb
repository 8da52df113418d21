<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmShowRoomsBalance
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
    Me.lstGuests = New CustomControl.RoundedListview
    Me.lblTransactions = New System.Windows.Forms.Label
    Me.lblGuestname = New System.Windows.Forms.Label
    Me.lblGuestBalance = New System.Windows.Forms.Label
    Me.PaymentKeypad = New CustomControl.Keypad
    Me.SuspendLayout()
    '
    'lstGuests
    '
    Me.lstGuests.AllowHilightItem = True
    Me.lstGuests.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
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
    Me.lstGuests.Location = New System.Drawing.Point(12, 218)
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
    Me.lstGuests.Size = New System.Drawing.Size(667, 213)
    Me.lstGuests.TabIndex = 5
    Me.lstGuests.Text = "RoundedListview1"
    Me.lstGuests.TopIndex = CType(0, Long)
    Me.lstGuests.UseFilteredSearch = False
    '
    'lblTransactions
    '
    Me.lblTransactions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblTransactions.BackColor = System.Drawing.Color.Transparent
    Me.lblTransactions.Location = New System.Drawing.Point(12, 176)
    Me.lblTransactions.Name = "lblTransactions"
    Me.lblTransactions.Size = New System.Drawing.Size(664, 37)
    Me.lblTransactions.TabIndex = 6
    Me.lblTransactions.Text = "Transactions"
    '
    'lblGuestname
    '
    Me.lblGuestname.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblGuestname.BackColor = System.Drawing.Color.Transparent
    Me.lblGuestname.Location = New System.Drawing.Point(12, 43)
    Me.lblGuestname.Name = "lblGuestname"
    Me.lblGuestname.Size = New System.Drawing.Size(664, 37)
    Me.lblGuestname.TabIndex = 7
    Me.lblGuestname.Text = "lblGuestname"
    '
    'lblGuestBalance
    '
    Me.lblGuestBalance.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblGuestBalance.BackColor = System.Drawing.Color.Transparent
    Me.lblGuestBalance.Location = New System.Drawing.Point(12, 88)
    Me.lblGuestBalance.Name = "lblGuestBalance"
    Me.lblGuestBalance.Size = New System.Drawing.Size(664, 37)
    Me.lblGuestBalance.TabIndex = 8
    Me.lblGuestBalance.Text = "lblGuestBalance"
    '
    'PaymentKeypad
    '
    Me.PaymentKeypad.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.PaymentKeypad.BackColor = System.Drawing.Color.Transparent
    Me.PaymentKeypad.BeepDisabled = False
    Me.PaymentKeypad.ButtonTheme = CustomControl.fsButton.Themes.Theme9
    Me.PaymentKeypad.Cols = 2
    Me.PaymentKeypad.DecimalPlaces = 0
    Me.PaymentKeypad.DisplayControl = Nothing
    Me.PaymentKeypad.EnableRaisingEvents = True
    Me.PaymentKeypad.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.PaymentKeypad.FontName = "Microsoft Sans Serif"
    Me.PaymentKeypad.FontSize = 10.0!
    Me.PaymentKeypad.FontStyle = System.Drawing.FontStyle.Regular
    Me.PaymentKeypad.Location = New System.Drawing.Point(12, 447)
    Me.PaymentKeypad.Margin = New System.Windows.Forms.Padding(4)
    Me.PaymentKeypad.MaxEntryLength = 0
    Me.PaymentKeypad.MaxValue = CType(0, Long)
    Me.PaymentKeypad.MinEntryLength = 0
    Me.PaymentKeypad.MouseEventsDisabled = False
    Me.PaymentKeypad.Name = "PaymentKeypad"
    Me.PaymentKeypad.Password = False
    Me.PaymentKeypad.Rows = 1
    Me.PaymentKeypad.Size = New System.Drawing.Size(307, 33)
    Me.PaymentKeypad.SizeToFit = False
    Me.PaymentKeypad.TabIndex = 9
    Me.PaymentKeypad.Value = ""
    Me.PaymentKeypad.WantABCText = False
    '
    'frmShowRoomsBalance
    '
    Me.BackColor = System.Drawing.SystemColors.Control
    Me.ClientSize = New System.Drawing.Size(695, 490)
    Me.Controls.Add(Me.PaymentKeypad)
    Me.Controls.Add(Me.lblGuestBalance)
    Me.Controls.Add(Me.lblGuestname)
    Me.Controls.Add(Me.lblTransactions)
    Me.Controls.Add(Me.lstGuests)
    Me.Margin = New System.Windows.Forms.Padding(2)
    Me.Name = "frmShowRoomsBalance"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Title = "Rooms Balance"
    Me.WantExitButton = False
    Me.Controls.SetChildIndex(Me.lstGuests, 0)
    Me.Controls.SetChildIndex(Me.lblTransactions, 0)
    Me.Controls.SetChildIndex(Me.lblGuestname, 0)
    Me.Controls.SetChildIndex(Me.lblGuestBalance, 0)
    Me.Controls.SetChildIndex(Me.PaymentKeypad, 0)
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents lstGuests As CustomControl.RoundedListview
  Friend WithEvents lblTransactions As System.Windows.Forms.Label
  Friend WithEvents lblGuestname As System.Windows.Forms.Label
  Friend WithEvents lblGuestBalance As System.Windows.Forms.Label
  Friend WithEvents PaymentKeypad As CustomControl.Keypad
End Class
