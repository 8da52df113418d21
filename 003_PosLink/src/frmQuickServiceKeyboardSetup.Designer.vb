<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmQuickServiceKeyboardSetup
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
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.btnAddPage = New CustomControl.fsButton()
        Me.btnRemovePage = New CustomControl.fsButton()
        Me.btnPrevPage = New CustomControl.fsButton()
        Me.btnNextPage = New CustomControl.fsButton()
        Me.btnCopyFromMain = New CustomControl.fsButton()
        Me.btnPasteColour = New CustomControl.fsButton()
        Me.btnCopyColour = New CustomControl.fsButton()
        Me.btnResetAllSizes = New CustomControl.fsButton()
        Me.btnMakeBig = New CustomControl.fsButton()
        Me.btnResetKey = New CustomControl.fsButton()
        Me.btnEditKey = New CustomControl.fsButton()
        Me.comboTypes = New CustomControl.ComboBoxEx()
        Me.lstItems = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.comPriceLevel = New CustomControl.ComboBoxEx()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.comNextKeyboard = New CustomControl.ComboBoxEx()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtDescription = New CustomControl.InputBox()
        Me.comtheme = New CustomControl.ComboBoxEx()
        Me.KeyboardControl1 = New CustomControl.KeyboardControl()
        Me.comImage = New CustomControl.ComboBoxEx()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.comImageScale = New CustomControl.ComboBoxEx()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(4, 38)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(299, 469)
        Me.TabControl1.TabIndex = 31
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.btnAddPage)
        Me.TabPage1.Controls.Add(Me.btnRemovePage)
        Me.TabPage1.Controls.Add(Me.btnPrevPage)
        Me.TabPage1.Controls.Add(Me.btnNextPage)
        Me.TabPage1.Controls.Add(Me.btnCopyFromMain)
        Me.TabPage1.Controls.Add(Me.btnPasteColour)
        Me.TabPage1.Controls.Add(Me.btnCopyColour)
        Me.TabPage1.Controls.Add(Me.btnResetAllSizes)
        Me.TabPage1.Controls.Add(Me.btnMakeBig)
        Me.TabPage1.Controls.Add(Me.btnResetKey)
        Me.TabPage1.Controls.Add(Me.btnEditKey)
        Me.TabPage1.Controls.Add(Me.comboTypes)
        Me.TabPage1.Controls.Add(Me.lstItems)
        Me.TabPage1.Location = New System.Drawing.Point(4, 24)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(291, 441)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Items"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'btnAddPage
        '
        Me.btnAddPage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAddPage.ButtonTheme = CustomControl.fsButton.Themes.Custom
        Me.btnAddPage.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddPage.Location = New System.Drawing.Point(6, 291)
        Me.btnAddPage.Name = "btnAddPage"
        Me.btnAddPage.Size = New System.Drawing.Size(59, 44)
        Me.btnAddPage.TabIndex = 48
        Me.btnAddPage.Text = "Add Page"
        Me.btnAddPage.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnRemovePage
        '
        Me.btnRemovePage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRemovePage.ButtonTheme = CustomControl.fsButton.Themes.Custom
        Me.btnRemovePage.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRemovePage.Location = New System.Drawing.Point(71, 291)
        Me.btnRemovePage.Name = "btnRemovePage"
        Me.btnRemovePage.Size = New System.Drawing.Size(59, 44)
        Me.btnRemovePage.TabIndex = 47
        Me.btnRemovePage.Text = "Remove Page"
        Me.btnRemovePage.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnPrevPage
        '
        Me.btnPrevPage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnPrevPage.ButtonTheme = CustomControl.fsButton.Themes.Custom
        Me.btnPrevPage.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPrevPage.Location = New System.Drawing.Point(136, 290)
        Me.btnPrevPage.Name = "btnPrevPage"
        Me.btnPrevPage.Size = New System.Drawing.Size(59, 44)
        Me.btnPrevPage.TabIndex = 46
        Me.btnPrevPage.Text = "Prev Page"
        Me.btnPrevPage.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnNextPage
        '
        Me.btnNextPage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnNextPage.ButtonTheme = CustomControl.fsButton.Themes.Custom
        Me.btnNextPage.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnNextPage.Location = New System.Drawing.Point(201, 290)
        Me.btnNextPage.Name = "btnNextPage"
        Me.btnNextPage.Size = New System.Drawing.Size(59, 44)
        Me.btnNextPage.TabIndex = 45
        Me.btnNextPage.Text = "Next Page"
        Me.btnNextPage.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnCopyFromMain
        '
        Me.btnCopyFromMain.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCopyFromMain.ButtonTheme = CustomControl.fsButton.Themes.Custom
        Me.btnCopyFromMain.Location = New System.Drawing.Point(201, 340)
        Me.btnCopyFromMain.Name = "btnCopyFromMain"
        Me.btnCopyFromMain.Size = New System.Drawing.Size(59, 44)
        Me.btnCopyFromMain.TabIndex = 44
        Me.btnCopyFromMain.Text = "Copy From Main"
        Me.btnCopyFromMain.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnPasteColour
        '
        Me.btnPasteColour.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnPasteColour.ButtonTheme = CustomControl.fsButton.Themes.Custom
        Me.btnPasteColour.Location = New System.Drawing.Point(136, 389)
        Me.btnPasteColour.Name = "btnPasteColour"
        Me.btnPasteColour.Size = New System.Drawing.Size(59, 44)
        Me.btnPasteColour.TabIndex = 26
        Me.btnPasteColour.Text = "Paste Attributes"
        Me.btnPasteColour.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnCopyColour
        '
        Me.btnCopyColour.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCopyColour.ButtonTheme = CustomControl.fsButton.Themes.Custom
        Me.btnCopyColour.Location = New System.Drawing.Point(136, 341)
        Me.btnCopyColour.Name = "btnCopyColour"
        Me.btnCopyColour.Size = New System.Drawing.Size(59, 44)
        Me.btnCopyColour.TabIndex = 25
        Me.btnCopyColour.Text = "Copy Attributes"
        Me.btnCopyColour.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnResetAllSizes
        '
        Me.btnResetAllSizes.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnResetAllSizes.ButtonTheme = CustomControl.fsButton.Themes.Custom
        Me.btnResetAllSizes.Location = New System.Drawing.Point(71, 389)
        Me.btnResetAllSizes.Name = "btnResetAllSizes"
        Me.btnResetAllSizes.Size = New System.Drawing.Size(59, 44)
        Me.btnResetAllSizes.TabIndex = 24
        Me.btnResetAllSizes.Text = "Reset All Sizes"
        Me.btnResetAllSizes.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnMakeBig
        '
        Me.btnMakeBig.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnMakeBig.ButtonTheme = CustomControl.fsButton.Themes.Custom
        Me.btnMakeBig.Location = New System.Drawing.Point(71, 341)
        Me.btnMakeBig.Name = "btnMakeBig"
        Me.btnMakeBig.Size = New System.Drawing.Size(59, 44)
        Me.btnMakeBig.TabIndex = 23
        Me.btnMakeBig.Text = "Make Big"
        Me.btnMakeBig.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnResetKey
        '
        Me.btnResetKey.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnResetKey.ButtonTheme = CustomControl.fsButton.Themes.Custom
        Me.btnResetKey.Location = New System.Drawing.Point(6, 341)
        Me.btnResetKey.Name = "btnResetKey"
        Me.btnResetKey.Size = New System.Drawing.Size(59, 44)
        Me.btnResetKey.TabIndex = 22
        Me.btnResetKey.Text = "Reset Key"
        Me.btnResetKey.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnEditKey
        '
        Me.btnEditKey.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnEditKey.ButtonTheme = CustomControl.fsButton.Themes.Custom
        Me.btnEditKey.Location = New System.Drawing.Point(6, 389)
        Me.btnEditKey.Name = "btnEditKey"
        Me.btnEditKey.Size = New System.Drawing.Size(59, 44)
        Me.btnEditKey.TabIndex = 21
        Me.btnEditKey.Text = "Edit Key"
        Me.btnEditKey.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'comboTypes
        '
        Me.comboTypes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboTypes.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comboTypes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboTypes.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comboTypes.FormattingEnabled = True
        Me.comboTypes.Location = New System.Drawing.Point(3, 5)
        Me.comboTypes.Name = "comboTypes"
        Me.comboTypes.Size = New System.Drawing.Size(285, 27)
        Me.comboTypes.TabIndex = 20
        '
        'lstItems
        '
        Me.lstItems.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstItems.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.lstItems.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstItems.FullRowSelect = True
        Me.lstItems.Location = New System.Drawing.Point(3, 33)
        Me.lstItems.Name = "lstItems"
        Me.lstItems.Size = New System.Drawing.Size(285, 251)
        Me.lstItems.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lstItems.TabIndex = 19
        Me.lstItems.UseCompatibleStateImageBehavior = False
        Me.lstItems.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "No"
        Me.ColumnHeader1.Width = 75
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Description"
        Me.ColumnHeader2.Width = 200
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.comImageScale)
        Me.TabPage2.Controls.Add(Me.Label9)
        Me.TabPage2.Controls.Add(Me.comImage)
        Me.TabPage2.Controls.Add(Me.Label12)
        Me.TabPage2.Controls.Add(Me.Label8)
        Me.TabPage2.Controls.Add(Me.comPriceLevel)
        Me.TabPage2.Controls.Add(Me.Label6)
        Me.TabPage2.Controls.Add(Me.comNextKeyboard)
        Me.TabPage2.Controls.Add(Me.Label3)
        Me.TabPage2.Controls.Add(Me.Label2)
        Me.TabPage2.Controls.Add(Me.txtDescription)
        Me.TabPage2.Controls.Add(Me.comtheme)
        Me.TabPage2.Location = New System.Drawing.Point(4, 24)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(291, 441)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "General"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(6, 89)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(90, 21)
        Me.Label8.TabIndex = 126
        Me.Label8.Text = "Price Level:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comPriceLevel
        '
        Me.comPriceLevel.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comPriceLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comPriceLevel.FormattingEnabled = True
        Me.comPriceLevel.Location = New System.Drawing.Point(102, 89)
        Me.comPriceLevel.Name = "comPriceLevel"
        Me.comPriceLevel.Size = New System.Drawing.Size(183, 22)
        Me.comPriceLevel.TabIndex = 125
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(6, 61)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(90, 21)
        Me.Label6.TabIndex = 35
        Me.Label6.Text = "Next Keyboard:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comNextKeyboard
        '
        Me.comNextKeyboard.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comNextKeyboard.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comNextKeyboard.FormattingEnabled = True
        Me.comNextKeyboard.Location = New System.Drawing.Point(102, 61)
        Me.comNextKeyboard.Name = "comNextKeyboard"
        Me.comNextKeyboard.Size = New System.Drawing.Size(183, 22)
        Me.comNextKeyboard.TabIndex = 34
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(6, 33)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(90, 21)
        Me.Label3.TabIndex = 33
        Me.Label3.Text = "Theme:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(6, 6)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(90, 23)
        Me.Label2.TabIndex = 32
        Me.Label2.Text = "Name:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDescription
        '
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.Location = New System.Drawing.Point(102, 6)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.Alphanumeric
        Me.txtDescription.Size = New System.Drawing.Size(183, 21)
        Me.txtDescription.TabIndex = 30
        '
        'comtheme
        '
        Me.comtheme.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comtheme.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comtheme.FormattingEnabled = True
        Me.comtheme.Location = New System.Drawing.Point(102, 33)
        Me.comtheme.Name = "comtheme"
        Me.comtheme.Size = New System.Drawing.Size(183, 22)
        Me.comtheme.TabIndex = 29
        '
        'KeyboardControl1
        '
        Me.KeyboardControl1.AllowDrop = True
        Me.KeyboardControl1.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.KeyboardControl1.BackgroundImageFile = ""
        Me.KeyboardControl1.BeepDisabled = False
        Me.KeyboardControl1.CurrentPage = 0
        Me.KeyboardControl1.DecimalPlaces = 0
        Me.KeyboardControl1.DefaultButtonColor = System.Drawing.Color.LightGray
        Me.KeyboardControl1.DefaultFontColor = System.Drawing.Color.Black
        Me.KeyboardControl1.DefaultFontName = Nothing
        Me.KeyboardControl1.DefaultFontSize = 0!
        Me.KeyboardControl1.DefaultFontStyle = System.Drawing.FontStyle.Regular
        Me.KeyboardControl1.FlashWhenStockQtyBelow = 0
        Me.KeyboardControl1.ScreenMode = CustomControl.KeyboardControl.eScreenMode.PCScreen
        Me.KeyboardControl1.HeaderBackColour = System.Drawing.Color.FromArgb(CType(CType(172, Byte), Integer), CType(CType(168, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.KeyboardControl1.HeaderBitMapImage = Nothing
        Me.KeyboardControl1.HeaderFontName = "Microsoft Sans Serif"
        Me.KeyboardControl1.HeaderFontSize = 9.0!
        Me.KeyboardControl1.HeaderFontStyle = System.Drawing.FontStyle.Regular
        Me.KeyboardControl1.HeaderSize = 40
        Me.KeyboardControl1.HeaderTextColour = System.Drawing.Color.Black
        Me.KeyboardControl1.HilightEnabled = True
        Me.KeyboardControl1.HomeButtonLocation = System.Drawing.StringAlignment.Far
        Me.KeyboardControl1.IgnoreSetStickeyKey = False
        Me.KeyboardControl1.KeyboardGroupsKeyboard = False
        Me.KeyboardControl1.KeyboardTheme = CustomControl.fsButton.Themes.SideGradient
        Me.KeyboardControl1.KeyGap = 0
        Me.KeyboardControl1.KeysAccross = 6
        Me.KeyboardControl1.KeysDown = 5
        Me.KeyboardControl1.Location = New System.Drawing.Point(305, 230)
        Me.KeyboardControl1.MouseEventsDisabled = False
        Me.KeyboardControl1.Name = "KeyboardControl1"
        Me.KeyboardControl1.OutlineStickeyKeys = False
        Me.KeyboardControl1.PaneText1 = ""
        Me.KeyboardControl1.PaneText2 = ""
        Me.KeyboardControl1.Password = False
        Me.KeyboardControl1.PriceLevel = 0
        Me.KeyboardControl1.QtyText = ""
        Me.KeyboardControl1.QuickService = False
        Me.KeyboardControl1.ShowInuseKeys = True
        Me.KeyboardControl1.ShowPageScrollKeys = CustomControl.KeyboardControl.ePageScrollPos.Top
        Me.KeyboardControl1.Size = New System.Drawing.Size(508, 277)
        Me.KeyboardControl1.SmallDevice = False
        Me.KeyboardControl1.SuspendUpdate = False
        Me.KeyboardControl1.TabIndex = 29
        Me.KeyboardControl1.TextPane = False
        Me.KeyboardControl1.Title = ""
        Me.KeyboardControl1.TitleBar = True
        '
        'comImage
        '
        Me.comImage.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comImage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comImage.FormattingEnabled = True
        Me.comImage.Location = New System.Drawing.Point(100, 117)
        Me.comImage.Name = "comImage"
        Me.comImage.Size = New System.Drawing.Size(185, 22)
        Me.comImage.TabIndex = 128
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Location = New System.Drawing.Point(47, 116)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(49, 22)
        Me.Label12.TabIndex = 127
        Me.Label12.Text = "Image:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comImageScale
        '
        Me.comImageScale.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comImageScale.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comImageScale.FormattingEnabled = True
        Me.comImageScale.Location = New System.Drawing.Point(99, 145)
        Me.comImageScale.Name = "comImageScale"
        Me.comImageScale.Size = New System.Drawing.Size(186, 22)
        Me.comImageScale.TabIndex = 130
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Location = New System.Drawing.Point(9, 144)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(84, 22)
        Me.Label9.TabIndex = 129
        Me.Label9.Text = "Image Scale:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmQuickServiceKeyboardSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(817, 558)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.KeyboardControl1)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmQuickServiceKeyboardSetup"
        Me.OKButtonVisible = True
        Me.Title = "Quick Service Keyboard Setup"
        Me.Controls.SetChildIndex(Me.KeyboardControl1, 0)
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents lstItems As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents comtheme As CustomControl.ComboBoxEx
    Friend WithEvents KeyboardControl1 As CustomControl.KeyboardControl
    Friend WithEvents comboTypes As CustomControl.ComboBoxEx
    Friend WithEvents btnEditKey As CustomControl.fsButton
    Friend WithEvents btnMakeBig As CustomControl.fsButton
    Friend WithEvents btnResetKey As CustomControl.fsButton
    Friend WithEvents btnResetAllSizes As CustomControl.fsButton
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents comNextKeyboard As CustomControl.ComboBoxEx
    Friend WithEvents btnPasteColour As CustomControl.fsButton
    Friend WithEvents btnCopyColour As CustomControl.fsButton
    Friend WithEvents btnCopyFromMain As CustomControl.fsButton
    Friend WithEvents btnAddPage As CustomControl.fsButton
    Friend WithEvents btnRemovePage As CustomControl.fsButton
    Friend WithEvents btnPrevPage As CustomControl.fsButton
    Friend WithEvents btnNextPage As CustomControl.fsButton
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents comPriceLevel As CustomControl.ComboBoxEx
    Friend WithEvents comImage As CustomControl.ComboBoxEx
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents comImageScale As CustomControl.ComboBoxEx
    Friend WithEvents Label9 As System.Windows.Forms.Label
End Class
