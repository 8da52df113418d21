<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEnterStockCount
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEnterStockCount))
        Me.lstItems = New CustomControl.RoundedListview()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.comSubCategory = New CustomControl.ComboBoxEx2()
        Me.btnSendCount = New CustomControl.fsButton()
        Me.btnEnterCount = New CustomControl.fsButton()
        Me.InputKeyboard1 = New CustomControl.OnScreenKeyboard()
        Me.btnsearchText = New CustomControl.fsButton()
        Me.comType = New CustomControl.ComboBoxEx2()
        Me.lblType = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lstItems
        '
        Me.lstItems.AllowHilightItem = True
        Me.lstItems.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lstItems.BackGroundColour = System.Drawing.Color.Black
        Me.lstItems.BeepDisabled = False
        Me.lstItems.ButtonTheme = CustomControl.fsButton.Themes.eKeyButton_SideSwipeLight
        Me.lstItems.CancelButtonText = "ESC"
        Me.lstItems.ClearBufferDelay = 1
        Me.lstItems.DefaultFontName = "Microsoft Sans Serif"
        Me.lstItems.DefaultFontSize = 9.75!
        Me.lstItems.HeaderHeight = 30
        Me.lstItems.HilightBackColour = System.Drawing.Color.White
        Me.lstItems.HilightForeColour = System.Drawing.Color.Black
        Me.lstItems.ItemPadding = 0
        Me.lstItems.Location = New System.Drawing.Point(19, 74)
        Me.lstItems.MultiSelectMode = False
        Me.lstItems.MultiToggleMode = False
        Me.lstItems.Name = "lstItems"
        Me.lstItems.NoRecordsText = ""
        Me.lstItems.OKButtonText = "OK"
        Me.lstItems.ResizeColNo = 0
        Me.lstItems.SearchCol = 2
        Me.lstItems.SelectedIndex = 0
        Me.lstItems.ShowOkCancelKeys = False
        Me.lstItems.ShowScrollKeys = True
        Me.lstItems.Size = New System.Drawing.Size(927, 269)
        Me.lstItems.TabIndex = 6
        Me.lstItems.Text = "lstItems"
        Me.lstItems.TopIndex = CType(0, Long)
        Me.lstItems.UseFilteredSearch = False
        Me.lstItems.WantGraphicToggle = False
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(564, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(96, 32)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Sub Category:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comSubCategory
        '
        Me.comSubCategory.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comSubCategory.BackgroundColour = System.Drawing.Color.White
        Me.comSubCategory.BeepDisabled = False
        Me.comSubCategory.ButtonColour = System.Drawing.Color.Empty
        Me.comSubCategory.ButtonTextColour = System.Drawing.Color.Empty
        Me.comSubCategory.ButtonTheme = CustomControl.fsButton.Themes.eButton_Flat
        Me.comSubCategory.Location = New System.Drawing.Point(663, 24)
        Me.comSubCategory.MaxDropItems = 10
        Me.comSubCategory.Name = "comSubCategory"
        Me.comSubCategory.SelectedIndex = 0
        Me.comSubCategory.SelectedItem = Nothing
        Me.comSubCategory.SingleClickSelection = True
        Me.comSubCategory.Size = New System.Drawing.Size(283, 32)
        Me.comSubCategory.TabIndex = 8
        Me.comSubCategory.Text = "ComboBoxEx21"
        '
        'btnSendCount
        '
        Me.btnSendCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnSendCount.BackColor = System.Drawing.Color.Transparent
        Me.btnSendCount.ButtonTheme = CustomControl.fsButton.Themes.eKeyButton_SideSwipeLight
        Me.btnSendCount.DisableClick = False
        Me.btnSendCount.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSendCount.ImagePosition = CustomControl.Theme.ImagePosition.eImageAbove
        Me.btnSendCount.Location = New System.Drawing.Point(19, 558)
        Me.btnSendCount.Margin = New System.Windows.Forms.Padding(2)
        Me.btnSendCount.Name = "btnSendCount"
        Me.btnSendCount.Size = New System.Drawing.Size(90, 33)
        Me.btnSendCount.TabIndex = 9
        Me.btnSendCount.TabStop = False
        Me.btnSendCount.Text = "Send Count"
        Me.btnSendCount.TextPosition = CustomControl.Theme.TextAlignment.eTextTopLeft
        Me.btnSendCount.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnEnterCount
        '
        Me.btnEnterCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnEnterCount.BackColor = System.Drawing.Color.Transparent
        Me.btnEnterCount.ButtonTheme = CustomControl.fsButton.Themes.eKeyButton_SideSwipeLight
        Me.btnEnterCount.DisableClick = False
        Me.btnEnterCount.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEnterCount.ImagePosition = CustomControl.Theme.ImagePosition.eImageAbove
        Me.btnEnterCount.Location = New System.Drawing.Point(128, 559)
        Me.btnEnterCount.Margin = New System.Windows.Forms.Padding(2)
        Me.btnEnterCount.Name = "btnEnterCount"
        Me.btnEnterCount.Size = New System.Drawing.Size(90, 33)
        Me.btnEnterCount.TabIndex = 10
        Me.btnEnterCount.TabStop = False
        Me.btnEnterCount.Text = "Enter Count"
        Me.btnEnterCount.TextPosition = CustomControl.Theme.TextAlignment.eTextTopLeft
        Me.btnEnterCount.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'InputKeyboard1
        '
        Me.InputKeyboard1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InputKeyboard1.ArrowKeys = False
        Me.InputKeyboard1.BackColor = System.Drawing.Color.Transparent
        Me.InputKeyboard1.BeepDisabled = False
        Me.InputKeyboard1.ButtonColour = System.Drawing.Color.LightGray
        Me.InputKeyboard1.ButtonTheme = CustomControl.fsButton.Themes.eKeyButton_SideSwipeLight
        Me.InputKeyboard1.CapsLock = False
        Me.InputKeyboard1.DontShiftNumbers = False
        Me.InputKeyboard1.FocusControl = Nothing
        Me.InputKeyboard1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InputKeyboard1.KeyPadding = 0
        Me.InputKeyboard1.Location = New System.Drawing.Point(19, 351)
        Me.InputKeyboard1.MainWindowHandle = CType(0, Long)
        Me.InputKeyboard1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.InputKeyboard1.MaxChars = CType(0, Long)
        Me.InputKeyboard1.MultiLine = False
        Me.InputKeyboard1.Name = "InputKeyboard1"
        Me.InputKeyboard1.ShowCaps = True
        Me.InputKeyboard1.Size = New System.Drawing.Size(927, 200)
        Me.InputKeyboard1.SuspendPaint = False
        Me.InputKeyboard1.TabIndex = 11
        '
        'btnsearchText
        '
        Me.btnsearchText.AllowDrop = True
        Me.btnsearchText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnsearchText.BackColor = System.Drawing.Color.Transparent
        Me.btnsearchText.ButtonImage = CType(resources.GetObject("btnsearchText.ButtonImage"), System.Drawing.Bitmap)
        Me.btnsearchText.DisableClick = True
        Me.btnsearchText.ImagePosition = CustomControl.Theme.ImagePosition.eImageAbove
        Me.btnsearchText.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnsearchText.Location = New System.Drawing.Point(19, 24)
        Me.btnsearchText.Name = "btnsearchText"
        Me.btnsearchText.Size = New System.Drawing.Size(303, 32)
        Me.btnsearchText.TabIndex = 12
        Me.btnsearchText.TextPosition = CustomControl.Theme.TextAlignment.eTextCenterLeft
        Me.btnsearchText.ThemeColor = System.Drawing.SystemColors.Control
        '
        'comType
        '
        Me.comType.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comType.BackgroundColour = System.Drawing.Color.White
        Me.comType.BeepDisabled = False
        Me.comType.ButtonColour = System.Drawing.Color.Empty
        Me.comType.ButtonTextColour = System.Drawing.Color.Empty
        Me.comType.ButtonTheme = CustomControl.fsButton.Themes.eButton_Flat
        Me.comType.Location = New System.Drawing.Point(387, 24)
        Me.comType.MaxDropItems = 10
        Me.comType.Name = "comType"
        Me.comType.SelectedIndex = 0
        Me.comType.SelectedItem = Nothing
        Me.comType.SingleClickSelection = True
        Me.comType.Size = New System.Drawing.Size(169, 32)
        Me.comType.TabIndex = 14
        Me.comType.Text = "ComboBoxEx21"
        '
        'lblType
        '
        Me.lblType.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblType.BackColor = System.Drawing.Color.Transparent
        Me.lblType.Location = New System.Drawing.Point(326, 24)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(57, 32)
        Me.lblType.TabIndex = 13
        Me.lblType.Text = "Type:"
        Me.lblType.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmEnterStockCount
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(966, 602)
        Me.Controls.Add(Me.comType)
        Me.Controls.Add(Me.lblType)
        Me.Controls.Add(Me.btnsearchText)
        Me.Controls.Add(Me.InputKeyboard1)
        Me.Controls.Add(Me.btnEnterCount)
        Me.Controls.Add(Me.btnSendCount)
        Me.Controls.Add(Me.comSubCategory)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lstItems)
        Me.DeleteButtonText = "Clear"
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmEnterStockCount"
        Me.WantDeleteButton = True
        Me.Controls.SetChildIndex(Me.lstItems, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.comSubCategory, 0)
        Me.Controls.SetChildIndex(Me.btnSendCount, 0)
        Me.Controls.SetChildIndex(Me.btnEnterCount, 0)
        Me.Controls.SetChildIndex(Me.InputKeyboard1, 0)
        Me.Controls.SetChildIndex(Me.btnsearchText, 0)
        Me.Controls.SetChildIndex(Me.lblType, 0)
        Me.Controls.SetChildIndex(Me.comType, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lstItems As CustomControl.RoundedListview
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents comSubCategory As CustomControl.ComboBoxEx2
    Friend WithEvents btnSendCount As CustomControl.fsButton
    Friend WithEvents btnEnterCount As CustomControl.fsButton
    Friend WithEvents InputKeyboard1 As CustomControl.OnScreenKeyboard
    Friend WithEvents btnsearchText As CustomControl.fsButton
    Friend WithEvents comType As CustomControl.ComboBoxEx2
    Friend WithEvents lblType As System.Windows.Forms.Label
End Class
