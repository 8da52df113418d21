<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAdjustmentGroups
    Inherits PosLink.frmProgramBase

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAdjustmentGroups))
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtOffset = New System.Windows.Forms.TextBox()
        Me.btnToggle = New CustomControl.fsButton()
        Me.TreeItems = New System.Windows.Forms.TreeView()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnRemove = New CustomControl.fsButton()
        Me.btnAdd = New CustomControl.fsButton()
        Me.ExtendedList2 = New CustomControl.ListBoxEx(Me.components)
        Me.Label2 = New System.Windows.Forms.Label()
        Me.comGroupModifier = New CustomControl.ComboBoxEx()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtDescription = New CustomControl.InputBox()
        Me.chkDontAddCondiments = New System.Windows.Forms.CheckBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.btnSetModifier = New CustomControl.fsButton()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.lstProhibPriceLevels = New CustomControl.RoundedListview()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(14, 36)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(161, 19)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Adjustment Group No:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(181, 37)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(83, 21)
        Me.txtOffset.TabIndex = 76
        '
        'btnToggle
        '
        Me.btnToggle.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnToggle.BackColor = System.Drawing.Color.Transparent
        Me.btnToggle.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnToggle.ButtonTheme = CustomControl.fsButton.Themes.ePurpleAmythest
        Me.btnToggle.Location = New System.Drawing.Point(647, 330)
        Me.btnToggle.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnToggle.Name = "btnToggle"
        Me.btnToggle.Size = New System.Drawing.Size(105, 32)
        Me.btnToggle.TabIndex = 83
        Me.btnToggle.Text = "Toggle Exclusion"
        Me.btnToggle.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'TreeItems
        '
        Me.TreeItems.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TreeItems.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeItems.Location = New System.Drawing.Point(6, 5)
        Me.TreeItems.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeItems.Name = "TreeItems"
        Me.TreeItems.Size = New System.Drawing.Size(262, 313)
        Me.TreeItems.TabIndex = 82
        '
        'Label3
        '
        Me.Label3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(3, 330)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(527, 32)
        Me.Label3.TabIndex = 84
        Me.Label3.Text = "Label3"
        '
        'btnRemove
        '
        Me.btnRemove.BackColor = System.Drawing.Color.Transparent
        Me.btnRemove.ButtonImage = CType(resources.GetObject("btnRemove.ButtonImage"), System.Drawing.Bitmap)
        Me.btnRemove.ButtonTheme = CustomControl.fsButton.Themes.ePurpleAmythest
        Me.btnRemove.Location = New System.Drawing.Point(274, 50)
        Me.btnRemove.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(41, 41)
        Me.btnRemove.TabIndex = 81
        Me.btnRemove.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnAdd
        '
        Me.btnAdd.BackColor = System.Drawing.Color.Transparent
        Me.btnAdd.ButtonImage = CType(resources.GetObject("btnAdd.ButtonImage"), System.Drawing.Bitmap)
        Me.btnAdd.ButtonTheme = CustomControl.fsButton.Themes.ePurpleAmythest
        Me.btnAdd.Location = New System.Drawing.Point(274, 5)
        Me.btnAdd.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(41, 41)
        Me.btnAdd.TabIndex = 80
        Me.btnAdd.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'ExtendedList2
        '
        Me.ExtendedList2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExtendedList2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ExtendedList2.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.ExtendedList2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ExtendedList2.FormattingEnabled = True
        Me.ExtendedList2.HilightForeColour = System.Drawing.Color.White
        Me.ExtendedList2.LinePadding = 5
        Me.ExtendedList2.Location = New System.Drawing.Point(321, 5)
        Me.ExtendedList2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ExtendedList2.MultiSelectMode = False
        Me.ExtendedList2.Name = "ExtendedList2"
        Me.ExtendedList2.SelectedItemData = Nothing
        Me.ExtendedList2.Size = New System.Drawing.Size(431, 313)
        Me.ExtendedList2.TabIndex = 79
        Me.ExtendedList2.ThemeColour = System.Drawing.Color.Empty
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(14, 58)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(161, 22)
        Me.Label2.TabIndex = 77
        Me.Label2.Text = "Description:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comGroupModifier
        '
        Me.comGroupModifier.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comGroupModifier.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comGroupModifier.FormattingEnabled = True
        Me.comGroupModifier.Location = New System.Drawing.Point(181, 82)
        Me.comGroupModifier.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comGroupModifier.Name = "comGroupModifier"
        Me.comGroupModifier.Size = New System.Drawing.Size(276, 22)
        Me.comGroupModifier.TabIndex = 98
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(14, 81)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(161, 22)
        Me.Label4.TabIndex = 97
        Me.Label4.Text = "Default Modifier:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDescription
        '
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.ClearIsBackSpace = False
        Me.txtDescription.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDescription.Location = New System.Drawing.Point(181, 59)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.eLookfeelTextBox
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.eOptionTextAnyKey
        Me.txtDescription.Size = New System.Drawing.Size(321, 22)
        Me.txtDescription.TabIndex = 104
        '
        'chkDontAddCondiments
        '
        Me.chkDontAddCondiments.AutoSize = True
        Me.chkDontAddCondiments.Location = New System.Drawing.Point(181, 109)
        Me.chkDontAddCondiments.Name = "chkDontAddCondiments"
        Me.chkDontAddCondiments.Size = New System.Drawing.Size(145, 19)
        Me.chkDontAddCondiments.TabIndex = 105
        Me.chkDontAddCondiments.Text = "Dont Add Condiments"
        Me.chkDontAddCondiments.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(12, 140)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(766, 395)
        Me.TabControl1.TabIndex = 106
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.btnSetModifier)
        Me.TabPage1.Controls.Add(Me.ExtendedList2)
        Me.TabPage1.Controls.Add(Me.btnToggle)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.TreeItems)
        Me.TabPage1.Controls.Add(Me.btnRemove)
        Me.TabPage1.Controls.Add(Me.btnAdd)
        Me.TabPage1.Location = New System.Drawing.Point(4, 24)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(758, 367)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Basket"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'btnSetModifier
        '
        Me.btnSetModifier.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSetModifier.BackColor = System.Drawing.Color.Transparent
        Me.btnSetModifier.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnSetModifier.ButtonTheme = CustomControl.fsButton.Themes.ePurpleAmythest
        Me.btnSetModifier.Location = New System.Drawing.Point(536, 330)
        Me.btnSetModifier.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnSetModifier.Name = "btnSetModifier"
        Me.btnSetModifier.Size = New System.Drawing.Size(105, 32)
        Me.btnSetModifier.TabIndex = 85
        Me.btnSetModifier.Text = "Set Modifier"
        Me.btnSetModifier.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.lstProhibPriceLevels)
        Me.TabPage2.Location = New System.Drawing.Point(4, 24)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(758, 367)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Price Level Restrictions"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'lstProhibPriceLevels
        '
        Me.lstProhibPriceLevels.AllowHilightItem = True
        Me.lstProhibPriceLevels.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstProhibPriceLevels.BackColor = System.Drawing.Color.Transparent
        Me.lstProhibPriceLevels.BackGroundColour = System.Drawing.Color.Black
        Me.lstProhibPriceLevels.BeepDisabled = False
        Me.lstProhibPriceLevels.ButtonTheme = CustomControl.fsButton.Themes.ePurpleAmythest
        Me.lstProhibPriceLevels.CancelButtonText = "ESC"
        Me.lstProhibPriceLevels.ClearBufferDelay = 3
        Me.lstProhibPriceLevels.DefaultFontName = "Microsoft Sans Serif"
        Me.lstProhibPriceLevels.DefaultFontSize = 12.0!
        Me.lstProhibPriceLevels.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstProhibPriceLevels.ForeColor = System.Drawing.Color.White
        Me.lstProhibPriceLevels.HeaderHeight = 30
        Me.lstProhibPriceLevels.HilightBackColour = System.Drawing.Color.White
        Me.lstProhibPriceLevels.HilightForeColour = System.Drawing.Color.Black
        Me.lstProhibPriceLevels.ItemPadding = 0
        Me.lstProhibPriceLevels.Location = New System.Drawing.Point(6, 6)
        Me.lstProhibPriceLevels.MultiSelectMode = False
        Me.lstProhibPriceLevels.MultiToggleMode = False
        Me.lstProhibPriceLevels.Name = "lstProhibPriceLevels"
        Me.lstProhibPriceLevels.NoRecordsText = ""
        Me.lstProhibPriceLevels.OKButtonText = "OK"
        Me.lstProhibPriceLevels.ResizeColNo = 0
        Me.lstProhibPriceLevels.SearchCol = 2
        Me.lstProhibPriceLevels.SelectedIndex = 0
        Me.lstProhibPriceLevels.ShowOkCancelKeys = False
        Me.lstProhibPriceLevels.ShowScrollKeys = True
        Me.lstProhibPriceLevels.Size = New System.Drawing.Size(735, 355)
        Me.lstProhibPriceLevels.TabIndex = 81
        Me.lstProhibPriceLevels.Text = "lstProhibPriceLevels"
        Me.lstProhibPriceLevels.TopIndex = 0
        Me.lstProhibPriceLevels.UseFilteredSearch = False
        Me.lstProhibPriceLevels.WantGraphicToggle = False
        '
        'frmAdjustmentGroups
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(789, 583)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.chkDontAddCondiments)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.comGroupModifier)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmAdjustmentGroups"
        Me.OKButtonVisible = True
        Me.Title = "Adjustment Groups"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.comGroupModifier, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.chkDontAddCondiments, 0)
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents btnToggle As CustomControl.fsButton
    Friend WithEvents TreeItems As System.Windows.Forms.TreeView
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnRemove As CustomControl.fsButton
    Friend WithEvents btnAdd As CustomControl.fsButton
    Friend WithEvents ExtendedList2 As CustomControl.ListBoxEx
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents comGroupModifier As CustomControl.ComboBoxEx
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents chkDontAddCondiments As System.Windows.Forms.CheckBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents lstProhibPriceLevels As CustomControl.RoundedListview
    Friend WithEvents btnSetModifier As CustomControl.fsButton
End Class
