<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMainMenuKeyboardSetup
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
        Me.Label3 = New System.Windows.Forms.Label()
        Me.comtheme = New CustomControl.ComboBoxEx()
        Me.KeyboardControl1 = New CustomControl.KeyboardControl()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtDescription = New CustomControl.InputBox()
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
        Me.TabControl1.Location = New System.Drawing.Point(5, 48)
        Me.TabControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(440, 559)
        Me.TabControl1.TabIndex = 31
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.btnAddPage)
        Me.TabPage1.Controls.Add(Me.btnRemovePage)
        Me.TabPage1.Controls.Add(Me.btnPrevPage)
        Me.TabPage1.Controls.Add(Me.btnNextPage)
        Me.TabPage1.Controls.Add(Me.btnPasteColour)
        Me.TabPage1.Controls.Add(Me.btnCopyColour)
        Me.TabPage1.Controls.Add(Me.btnResetAllSizes)
        Me.TabPage1.Controls.Add(Me.btnMakeBig)
        Me.TabPage1.Controls.Add(Me.btnResetKey)
        Me.TabPage1.Controls.Add(Me.btnEditKey)
        Me.TabPage1.Controls.Add(Me.comboTypes)
        Me.TabPage1.Controls.Add(Me.lstItems)
        Me.TabPage1.Location = New System.Drawing.Point(4, 27)
        Me.TabPage1.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(4)
        Me.TabPage1.Size = New System.Drawing.Size(432, 528)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Items"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'btnAddPage
        '
        Me.btnAddPage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAddPage.ButtonTheme = CustomControl.fsButton.Themes.eShinyWhite
        Me.btnAddPage.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddPage.Location = New System.Drawing.Point(258, 466)
        Me.btnAddPage.Margin = New System.Windows.Forms.Padding(4)
        Me.btnAddPage.Name = "btnAddPage"
        Me.btnAddPage.Size = New System.Drawing.Size(76, 53)
        Me.btnAddPage.TabIndex = 43
        Me.btnAddPage.Text = "Add Page"
        Me.btnAddPage.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnRemovePage
        '
        Me.btnRemovePage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRemovePage.ButtonTheme = CustomControl.fsButton.Themes.eShinyWhite
        Me.btnRemovePage.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRemovePage.Location = New System.Drawing.Point(342, 466)
        Me.btnRemovePage.Margin = New System.Windows.Forms.Padding(4)
        Me.btnRemovePage.Name = "btnRemovePage"
        Me.btnRemovePage.Size = New System.Drawing.Size(76, 53)
        Me.btnRemovePage.TabIndex = 42
        Me.btnRemovePage.Text = "Remove Page"
        Me.btnRemovePage.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnPrevPage
        '
        Me.btnPrevPage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnPrevPage.ButtonTheme = CustomControl.fsButton.Themes.eShinyWhite
        Me.btnPrevPage.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPrevPage.Location = New System.Drawing.Point(258, 406)
        Me.btnPrevPage.Margin = New System.Windows.Forms.Padding(4)
        Me.btnPrevPage.Name = "btnPrevPage"
        Me.btnPrevPage.Size = New System.Drawing.Size(76, 53)
        Me.btnPrevPage.TabIndex = 41
        Me.btnPrevPage.Text = "Prev Page"
        Me.btnPrevPage.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnNextPage
        '
        Me.btnNextPage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnNextPage.ButtonTheme = CustomControl.fsButton.Themes.eShinyWhite
        Me.btnNextPage.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnNextPage.Location = New System.Drawing.Point(342, 406)
        Me.btnNextPage.Margin = New System.Windows.Forms.Padding(4)
        Me.btnNextPage.Name = "btnNextPage"
        Me.btnNextPage.Size = New System.Drawing.Size(76, 53)
        Me.btnNextPage.TabIndex = 40
        Me.btnNextPage.Text = "Next Page"
        Me.btnNextPage.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnPasteColour
        '
        Me.btnPasteColour.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnPasteColour.ButtonTheme = CustomControl.fsButton.Themes.eShinyWhite
        Me.btnPasteColour.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPasteColour.Location = New System.Drawing.Point(175, 463)
        Me.btnPasteColour.Margin = New System.Windows.Forms.Padding(4)
        Me.btnPasteColour.Name = "btnPasteColour"
        Me.btnPasteColour.Size = New System.Drawing.Size(76, 53)
        Me.btnPasteColour.TabIndex = 26
        Me.btnPasteColour.Text = "Paste Attributes"
        Me.btnPasteColour.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnCopyColour
        '
        Me.btnCopyColour.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCopyColour.ButtonTheme = CustomControl.fsButton.Themes.eShinyWhite
        Me.btnCopyColour.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCopyColour.Location = New System.Drawing.Point(175, 406)
        Me.btnCopyColour.Margin = New System.Windows.Forms.Padding(4)
        Me.btnCopyColour.Name = "btnCopyColour"
        Me.btnCopyColour.Size = New System.Drawing.Size(76, 53)
        Me.btnCopyColour.TabIndex = 25
        Me.btnCopyColour.Text = "Copy Attributes"
        Me.btnCopyColour.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnResetAllSizes
        '
        Me.btnResetAllSizes.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnResetAllSizes.ButtonTheme = CustomControl.fsButton.Themes.eShinyWhite
        Me.btnResetAllSizes.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnResetAllSizes.Location = New System.Drawing.Point(91, 463)
        Me.btnResetAllSizes.Margin = New System.Windows.Forms.Padding(4)
        Me.btnResetAllSizes.Name = "btnResetAllSizes"
        Me.btnResetAllSizes.Size = New System.Drawing.Size(76, 53)
        Me.btnResetAllSizes.TabIndex = 24
        Me.btnResetAllSizes.Text = "Reset All Sizes"
        Me.btnResetAllSizes.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnMakeBig
        '
        Me.btnMakeBig.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnMakeBig.ButtonTheme = CustomControl.fsButton.Themes.eShinyWhite
        Me.btnMakeBig.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMakeBig.Location = New System.Drawing.Point(91, 406)
        Me.btnMakeBig.Margin = New System.Windows.Forms.Padding(4)
        Me.btnMakeBig.Name = "btnMakeBig"
        Me.btnMakeBig.Size = New System.Drawing.Size(76, 53)
        Me.btnMakeBig.TabIndex = 23
        Me.btnMakeBig.Text = "Make Big"
        Me.btnMakeBig.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnResetKey
        '
        Me.btnResetKey.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnResetKey.ButtonTheme = CustomControl.fsButton.Themes.eShinyWhite
        Me.btnResetKey.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnResetKey.Location = New System.Drawing.Point(8, 406)
        Me.btnResetKey.Margin = New System.Windows.Forms.Padding(4)
        Me.btnResetKey.Name = "btnResetKey"
        Me.btnResetKey.Size = New System.Drawing.Size(76, 53)
        Me.btnResetKey.TabIndex = 22
        Me.btnResetKey.Text = "Reset Key"
        Me.btnResetKey.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnEditKey
        '
        Me.btnEditKey.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnEditKey.ButtonTheme = CustomControl.fsButton.Themes.eShinyWhite
        Me.btnEditKey.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEditKey.Location = New System.Drawing.Point(8, 463)
        Me.btnEditKey.Margin = New System.Windows.Forms.Padding(4)
        Me.btnEditKey.Name = "btnEditKey"
        Me.btnEditKey.Size = New System.Drawing.Size(76, 53)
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
        Me.comboTypes.Location = New System.Drawing.Point(4, 6)
        Me.comboTypes.Margin = New System.Windows.Forms.Padding(4)
        Me.comboTypes.Name = "comboTypes"
        Me.comboTypes.Size = New System.Drawing.Size(421, 31)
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
        Me.lstItems.Location = New System.Drawing.Point(4, 46)
        Me.lstItems.Margin = New System.Windows.Forms.Padding(4)
        Me.lstItems.Name = "lstItems"
        Me.lstItems.Size = New System.Drawing.Size(421, 351)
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
        Me.ColumnHeader2.Width = 230
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Label2)
        Me.TabPage2.Controls.Add(Me.txtDescription)
        Me.TabPage2.Controls.Add(Me.Label3)
        Me.TabPage2.Controls.Add(Me.comtheme)
        Me.TabPage2.Location = New System.Drawing.Point(4, 27)
        Me.TabPage2.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(4)
        Me.TabPage2.Size = New System.Drawing.Size(432, 528)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "General"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(6, 41)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(116, 25)
        Me.Label3.TabIndex = 33
        Me.Label3.Text = "Theme:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comtheme
        '
        Me.comtheme.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comtheme.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comtheme.FormattingEnabled = True
        Me.comtheme.Location = New System.Drawing.Point(129, 41)
        Me.comtheme.Margin = New System.Windows.Forms.Padding(4)
        Me.comtheme.Name = "comtheme"
        Me.comtheme.Size = New System.Drawing.Size(294, 25)
        Me.comtheme.TabIndex = 29
        '
        'KeyboardControl1
        '
        Me.KeyboardControl1.AllowDrop = True
        Me.KeyboardControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.KeyboardControl1.BackgroundImageFile = ""
        Me.KeyboardControl1.BeepDisabled = False
        Me.KeyboardControl1.CurrentPage = 0
        Me.KeyboardControl1.DecimalPlaces = 0
        Me.KeyboardControl1.DefaultButtonColor = System.Drawing.Color.LightGray
        Me.KeyboardControl1.DefaultFontColor = System.Drawing.Color.Black
        Me.KeyboardControl1.DefaultFontName = Nothing
        Me.KeyboardControl1.DefaultFontSize = 0!
        Me.KeyboardControl1.DefaultFontStyle = System.Drawing.FontStyle.Regular
        Me.KeyboardControl1.EnableDragAwayKey = ""
        Me.KeyboardControl1.FlashWhenStockQtyBelow = 0
        Me.KeyboardControl1.ScreenMode = CustomControl.KeyboardControl.eScreenMode.eScreenMode_Standard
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
        Me.KeyboardControl1.ImageScaleFormat = CustomControl.KeyboardControl.eImageScaleMode.eImageScale_None
        Me.KeyboardControl1.KeyboardGroupsKeyboard = False
        Me.KeyboardControl1.KeyboardTheme = CustomControl.fsButton.Themes.eShinyBlack
        Me.KeyboardControl1.KeyGap = 0
        Me.KeyboardControl1.KeysAccross = 11
        Me.KeyboardControl1.KeysDown = 10
        Me.KeyboardControl1.Location = New System.Drawing.Point(453, 7)
        Me.KeyboardControl1.Margin = New System.Windows.Forms.Padding(4)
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
        Me.KeyboardControl1.ShowPageScrollKeys = CustomControl.KeyboardControl.ePageScrollPos.ePageScrollPos_None
        Me.KeyboardControl1.Size = New System.Drawing.Size(665, 600)
        Me.KeyboardControl1.SmallDevice = False
        Me.KeyboardControl1.SuspendUpdate = False
        Me.KeyboardControl1.TabIndex = 29
        Me.KeyboardControl1.TextPane = False
        Me.KeyboardControl1.Title = ""
        Me.KeyboardControl1.TitleBar = True
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(6, 8)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(116, 28)
        Me.Label2.TabIndex = 35
        Me.Label2.Text = "Name:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDescription
        '
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.Location = New System.Drawing.Point(129, 8)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.eNormal
        Me.txtDescription.Margin = New System.Windows.Forms.Padding(4)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.eShowAllChars
        Me.txtDescription.Size = New System.Drawing.Size(295, 25)
        Me.txtDescription.TabIndex = 34
        '
        'frmMainMenuKeyboardSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(1120, 670)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.KeyboardControl1)
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "frmMainMenuKeyboardSetup"
        Me.OKButtonVisible = True
        Me.Title = "Main Screen Keyboard Setup"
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
    Friend WithEvents comtheme As CustomControl.ComboBoxEx
    Friend WithEvents KeyboardControl1 As CustomControl.KeyboardControl
    Friend WithEvents comboTypes As CustomControl.ComboBoxEx
    Friend WithEvents btnEditKey As CustomControl.fsButton
    Friend WithEvents btnMakeBig As CustomControl.fsButton
    Friend WithEvents btnResetKey As CustomControl.fsButton
    Friend WithEvents btnResetAllSizes As CustomControl.fsButton
    Friend WithEvents btnPasteColour As CustomControl.fsButton
    Friend WithEvents btnCopyColour As CustomControl.fsButton
    Friend WithEvents btnAddPage As CustomControl.fsButton
    Friend WithEvents btnRemovePage As CustomControl.fsButton
    Friend WithEvents btnPrevPage As CustomControl.fsButton
    Friend WithEvents btnNextPage As CustomControl.fsButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtDescription As CustomControl.InputBox
End Class
