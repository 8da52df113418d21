<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectProgram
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
        Me.RoundedListview1 = New CustomControl.RoundedListview()
        Me.OnScreenKeyboard1 = New CustomControl.OnScreenKeyboard()
        Me.btnFilter = New System.Windows.Forms.Button()
        Me.comFilterField = New CustomControl.ComboBoxEx()
        Me.comFilterValue = New CustomControl.ComboBoxEx()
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
        Me.RoundedListview1.ButtonTheme = CustomControl.fsButton.Themes.WinLiveWhite
        Me.RoundedListview1.CancelButtonText = "ESC"
        Me.RoundedListview1.ClearBufferDelay = 3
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
        Me.RoundedListview1.Size = New System.Drawing.Size(564, 244)
        Me.RoundedListview1.TabIndex = 3
        Me.RoundedListview1.Text = "RoundedListview1"
        Me.RoundedListview1.TopIndex = CType(0, Long)
        Me.RoundedListview1.UseFilteredSearch = False
        '
        'OnScreenKeyboard1
        '
        Me.OnScreenKeyboard1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OnScreenKeyboard1.ArrowKeys = False
        Me.OnScreenKeyboard1.BackColor = System.Drawing.Color.Transparent
        Me.OnScreenKeyboard1.BeepDisabled = False
        Me.OnScreenKeyboard1.ButtonColour = System.Drawing.Color.LightGray
        Me.OnScreenKeyboard1.ButtonTheme = CustomControl.fsButton.Themes.WinLiveWhite
        Me.OnScreenKeyboard1.CapsLock = False
        Me.OnScreenKeyboard1.DontShiftNumbers = False
        Me.OnScreenKeyboard1.FocusControl = Nothing
        Me.OnScreenKeyboard1.Location = New System.Drawing.Point(13, 327)
        Me.OnScreenKeyboard1.MaxChars = CType(0, Long)
        Me.OnScreenKeyboard1.MultiLine = False
        Me.OnScreenKeyboard1.Name = "OnScreenKeyboard1"
        Me.OnScreenKeyboard1.ShowCaps = True
        Me.OnScreenKeyboard1.Size = New System.Drawing.Size(564, 190)
        Me.OnScreenKeyboard1.SuspendPaint = False
        Me.OnScreenKeyboard1.TabIndex = 6
        Me.OnScreenKeyboard1.Text = "OnScreenKeyboard1"
        '
        'btnFilter
        '
        Me.btnFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnFilter.BackColor = System.Drawing.Color.Transparent
        Me.btnFilter.Location = New System.Drawing.Point(504, 39)
        Me.btnFilter.Name = "btnFilter"
        Me.btnFilter.Size = New System.Drawing.Size(73, 27)
        Me.btnFilter.TabIndex = 7
        Me.btnFilter.UseVisualStyleBackColor = False
        '
        'comFilterField
        '
        Me.comFilterField.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comFilterField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comFilterField.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comFilterField.FormattingEnabled = True
        Me.comFilterField.Location = New System.Drawing.Point(12, 39)
        Me.comFilterField.Name = "comFilterField"
        Me.comFilterField.Size = New System.Drawing.Size(240, 27)
        Me.comFilterField.TabIndex = 8
        '
        'comFilterValue
        '
        Me.comFilterValue.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comFilterValue.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comFilterValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comFilterValue.FormattingEnabled = True
        Me.comFilterValue.Location = New System.Drawing.Point(258, 39)
        Me.comFilterValue.Name = "comFilterValue"
        Me.comFilterValue.Size = New System.Drawing.Size(240, 27)
        Me.comFilterValue.TabIndex = 9
        '
        'frmSelectProgram
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(591, 575)
        Me.Controls.Add(Me.comFilterValue)
        Me.Controls.Add(Me.comFilterField)
        Me.Controls.Add(Me.btnFilter)
        Me.Controls.Add(Me.OnScreenKeyboard1)
        Me.Controls.Add(Me.RoundedListview1)
        Me.Margin = New System.Windows.Forms.Padding(8, 10, 8, 10)
        Me.Name = "frmSelectProgram"
        Me.ShowIcon = False
        Me.Title = "Select Program"
        Me.WantExitButton = False
        Me.WantOKButton = False
        Me.Controls.SetChildIndex(Me.RoundedListview1, 0)
        Me.Controls.SetChildIndex(Me.OnScreenKeyboard1, 0)
        Me.Controls.SetChildIndex(Me.btnFilter, 0)
        Me.Controls.SetChildIndex(Me.comFilterField, 0)
        Me.Controls.SetChildIndex(Me.comFilterValue, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RoundedListview1 As CustomControl.RoundedListview
    Friend WithEvents OnScreenKeyboard1 As CustomControl.OnScreenKeyboard
    Friend WithEvents btnFilter As System.Windows.Forms.Button
    Friend WithEvents comFilterField As CustomControl.ComboBoxEx
    Friend WithEvents comFilterValue As CustomControl.ComboBoxEx

End Class
