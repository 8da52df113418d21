<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLoyaltyCustomerSearch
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
      Me.components = New System.ComponentModel.Container()
      Me.lstCustomers = New CustomControl.RoundedListview()
      Me.comOption = New CustomControl.ComboBoxEx2()
      Me.InputKeyboard1 = New CustomControl.OnScreenKeyboard()
      Me.txtValue = New System.Windows.Forms.TextBox()
      Me.btnexactmatch = New CustomControl.ButtonToggleControl(Me.components)
      Me.Label1 = New System.Windows.Forms.Label()
      Me.SuspendLayout()
      '
      'lstCustomers
      '
      Me.lstCustomers.AllowHilightItem = True
      Me.lstCustomers.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.lstCustomers.BackColor = System.Drawing.Color.Transparent
      Me.lstCustomers.BackGroundColour = System.Drawing.Color.Black
      Me.lstCustomers.BeepDisabled = False
      Me.lstCustomers.CancelButtonText = "ESC"
      Me.lstCustomers.ClearBufferDelay = 3
      Me.lstCustomers.EnableKineticScroll = False
      Me.lstCustomers.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.lstCustomers.HeaderHeight = 30
      Me.lstCustomers.HilightBackColour = System.Drawing.Color.White
      Me.lstCustomers.HilightForeColour = System.Drawing.Color.Black
      Me.lstCustomers.ItemPadding = 0
      Me.lstCustomers.Location = New System.Drawing.Point(12, 69)
      Me.lstCustomers.MultiSelectMode = False
      Me.lstCustomers.MultiToggleMode = False
      Me.lstCustomers.Name = "lstCustomers"
      Me.lstCustomers.NoRecordsText = ""
      Me.lstCustomers.OKButtonText = "OK"
      Me.lstCustomers.SearchCol = 2
      Me.lstCustomers.SelectedIndex = 0
      Me.lstCustomers.ShowFooters = False
      Me.lstCustomers.ShowHeaders = True
      Me.lstCustomers.ShowOkCancelKeys = True
      Me.lstCustomers.ShowScrollKeys = True
      Me.lstCustomers.Size = New System.Drawing.Size(662, 238)
      Me.lstCustomers.TabIndex = 5
      Me.lstCustomers.TopIndex = CType(0, Long)
      Me.lstCustomers.UseFilteredSearch = False
      '
      'comOption
      '
      Me.comOption.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.comOption.Location = New System.Drawing.Point(12, 33)
      Me.comOption.Name = "comOption"
      Me.comOption.Size = New System.Drawing.Size(218, 30)
      Me.comOption.TabIndex = 6
      '
      'InputKeyboard1
      '
      Me.InputKeyboard1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.InputKeyboard1.ArrowKeys = False
      Me.InputKeyboard1.BackColor = System.Drawing.Color.Transparent
      Me.InputKeyboard1.BeepDisabled = False
      Me.InputKeyboard1.ButtonColour = System.Drawing.Color.LightGray
      Me.InputKeyboard1.ButtonTheme = CustomControl.fsButton.Themes.WhiteBlack_AngleGradient
      Me.InputKeyboard1.CapsLock = False
      Me.InputKeyboard1.DontShiftNumbers = False
      Me.InputKeyboard1.FocusControl = Nothing
      Me.InputKeyboard1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.InputKeyboard1.Location = New System.Drawing.Point(12, 314)
      Me.InputKeyboard1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
      Me.InputKeyboard1.MaxChars = 0
      Me.InputKeyboard1.MultiLine = False
      Me.InputKeyboard1.Name = "InputKeyboard1"
      Me.InputKeyboard1.ShowCaps = True
      Me.InputKeyboard1.Size = New System.Drawing.Size(662, 199)
      Me.InputKeyboard1.SuspendPaint = False
      Me.InputKeyboard1.TabIndex = 9
      '
      'txtValue
      '
      Me.txtValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.txtValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!)
      Me.txtValue.Location = New System.Drawing.Point(236, 33)
      Me.txtValue.Name = "txtValue"
      Me.txtValue.Size = New System.Drawing.Size(336, 29)
      Me.txtValue.TabIndex = 10
      '
      'btnexactmatch
      '
      Me.btnexactmatch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.btnexactmatch.Cols = 1
      Me.btnexactmatch.FontName = "Microsoft Sans Serif"
      Me.btnexactmatch.FontSize = 10.0!
      Me.btnexactmatch.FontStyle = System.Drawing.FontStyle.Regular
      Me.btnexactmatch.Location = New System.Drawing.Point(579, 33)
      Me.btnexactmatch.Name = "btnexactmatch"
      Me.btnexactmatch.OffColour = System.Drawing.Color.Red
      Me.btnexactmatch.SelectedItem = Nothing
      Me.btnexactmatch.Size = New System.Drawing.Size(95, 29)
      Me.btnexactmatch.TabIndex = 11
      Me.btnexactmatch.Text = "Exact Match"
      Me.btnexactmatch.Theme = CustomControl.fsButton.Themes.Red_Solid_Border
      '
      'Label1
      '
      Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.Label1.BackColor = System.Drawing.Color.Transparent
      Me.Label1.Location = New System.Drawing.Point(579, 14)
      Me.Label1.Name = "Label1"
      Me.Label1.Size = New System.Drawing.Size(95, 16)
      Me.Label1.TabIndex = 12
      Me.Label1.Text = "Exact Match"
      Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
      '
      'frmLoyaltyCustomerSearch
      '
      Me.BackColor = System.Drawing.SystemColors.Control
      Me.ClientSize = New System.Drawing.Size(686, 526)
      Me.Controls.Add(Me.Label1)
      Me.Controls.Add(Me.btnexactmatch)
      Me.Controls.Add(Me.txtValue)
      Me.Controls.Add(Me.InputKeyboard1)
      Me.Controls.Add(Me.comOption)
      Me.Controls.Add(Me.lstCustomers)
      Me.Margin = New System.Windows.Forms.Padding(2)
      Me.Name = "frmLoyaltyCustomerSearch"
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
      Me.Title = "Select Customer"
      Me.WantExitButton = False
      Me.WantOKButton = False
      Me.Controls.SetChildIndex(Me.lstCustomers, 0)
      Me.Controls.SetChildIndex(Me.comOption, 0)
      Me.Controls.SetChildIndex(Me.InputKeyboard1, 0)
      Me.Controls.SetChildIndex(Me.txtValue, 0)
      Me.Controls.SetChildIndex(Me.btnexactmatch, 0)
      Me.Controls.SetChildIndex(Me.Label1, 0)
      Me.ResumeLayout(False)
      Me.PerformLayout()

   End Sub
   Friend WithEvents lstCustomers As CustomControl.RoundedListview
   Friend WithEvents comOption As CustomControl.ComboBoxEx2
   Friend WithEvents InputKeyboard1 As CustomControl.OnScreenKeyboard
   Friend WithEvents txtValue As System.Windows.Forms.TextBox
   Friend WithEvents btnexactmatch As CustomControl.ButtonToggleControl
   Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
