<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReportKeyboardSetup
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
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.comtheme = New CustomControl.ComboBoxEx()
        Me.KeyboardControl1 = New CustomControl.KeyboardControl()
        Me.TabControl1.SuspendLayout
        Me.TabPage1.SuspendLayout
        Me.TabPage2.SuspendLayout
        Me.SuspendLayout
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom)  _
                    Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(4, 38)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(333, 472)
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
        Me.TabPage1.Location = New System.Drawing.Point(4, 24)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(325, 444)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Items"
        Me.TabPage1.UseVisualStyleBackColor = true
        '
        'btnAddPage
        '
        Me.btnAddPage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.btnAddPage.BeepDisabled = false
        Me.btnAddPage.ButtonImage = Nothing
        Me.btnAddPage.ButtonTheme = CType(9,CustomControl.fsButton.Themes)
        Me.btnAddPage.Font = New System.Drawing.Font("Microsoft Sans Serif", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.btnAddPage.ImagePosition = CType(3,CustomControl.Theme.ImagePosition)
        Me.btnAddPage.IsButtonDown = false
        Me.btnAddPage.Location = New System.Drawing.Point(198, 396)
        Me.btnAddPage.Name = "btnAddPage"
        Me.btnAddPage.ShowTextEffects = false
        Me.btnAddPage.Size = New System.Drawing.Size(59, 44)
        Me.btnAddPage.StickyKey = false
        Me.btnAddPage.TabIndex = 57
        Me.btnAddPage.Text = "Add Page"
        Me.btnAddPage.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer))
        '
        'btnRemovePage
        '
        Me.btnRemovePage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.btnRemovePage.BeepDisabled = false
        Me.btnRemovePage.ButtonImage = Nothing
        Me.btnRemovePage.ButtonTheme = CType(9,CustomControl.fsButton.Themes)
        Me.btnRemovePage.Font = New System.Drawing.Font("Microsoft Sans Serif", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.btnRemovePage.ImagePosition = CType(3,CustomControl.Theme.ImagePosition)
        Me.btnRemovePage.IsButtonDown = false
        Me.btnRemovePage.Location = New System.Drawing.Point(263, 396)
        Me.btnRemovePage.Name = "btnRemovePage"
        Me.btnRemovePage.ShowTextEffects = false
        Me.btnRemovePage.Size = New System.Drawing.Size(59, 44)
        Me.btnRemovePage.StickyKey = false
        Me.btnRemovePage.TabIndex = 56
        Me.btnRemovePage.Text = "Remove Page"
        Me.btnRemovePage.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer))
        '
        'btnPrevPage
        '
        Me.btnPrevPage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.btnPrevPage.BeepDisabled = false
        Me.btnPrevPage.ButtonImage = Nothing
        Me.btnPrevPage.ButtonTheme = CType(9,CustomControl.fsButton.Themes)
        Me.btnPrevPage.Font = New System.Drawing.Font("Microsoft Sans Serif", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.btnPrevPage.ImagePosition = CType(3,CustomControl.Theme.ImagePosition)
        Me.btnPrevPage.IsButtonDown = false
        Me.btnPrevPage.Location = New System.Drawing.Point(198, 346)
        Me.btnPrevPage.Name = "btnPrevPage"
        Me.btnPrevPage.ShowTextEffects = false
        Me.btnPrevPage.Size = New System.Drawing.Size(59, 44)
        Me.btnPrevPage.StickyKey = false
        Me.btnPrevPage.TabIndex = 55
        Me.btnPrevPage.Text = "Prev Page"
        Me.btnPrevPage.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer))
        '
        'btnNextPage
        '
        Me.btnNextPage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.btnNextPage.BeepDisabled = false
        Me.btnNextPage.ButtonImage = Nothing
        Me.btnNextPage.ButtonTheme = CType(9,CustomControl.fsButton.Themes)
        Me.btnNextPage.Font = New System.Drawing.Font("Microsoft Sans Serif", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.btnNextPage.ImagePosition = CType(3,CustomControl.Theme.ImagePosition)
        Me.btnNextPage.IsButtonDown = false
        Me.btnNextPage.Location = New System.Drawing.Point(263, 346)
        Me.btnNextPage.Name = "btnNextPage"
        Me.btnNextPage.ShowTextEffects = false
        Me.btnNextPage.Size = New System.Drawing.Size(59, 44)
        Me.btnNextPage.StickyKey = false
        Me.btnNextPage.TabIndex = 54
        Me.btnNextPage.Text = "Next Page"
        Me.btnNextPage.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer))
        '
        'btnPasteColour
        '
        Me.btnPasteColour.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.btnPasteColour.BeepDisabled = false
        Me.btnPasteColour.ButtonImage = Nothing
        Me.btnPasteColour.ButtonTheme = CType(9,CustomControl.fsButton.Themes)
        Me.btnPasteColour.ImagePosition = CType(3,CustomControl.Theme.ImagePosition)
        Me.btnPasteColour.IsButtonDown = false
        Me.btnPasteColour.Location = New System.Drawing.Point(134, 396)
        Me.btnPasteColour.Name = "btnPasteColour"
        Me.btnPasteColour.ShowTextEffects = false
        Me.btnPasteColour.Size = New System.Drawing.Size(59, 44)
        Me.btnPasteColour.StickyKey = false
        Me.btnPasteColour.TabIndex = 53
        Me.btnPasteColour.Text = "Paste Attributes"
        Me.btnPasteColour.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer))
        '
        'btnCopyColour
        '
        Me.btnCopyColour.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.btnCopyColour.BeepDisabled = false
        Me.btnCopyColour.ButtonImage = Nothing
        Me.btnCopyColour.ButtonTheme = CType(9,CustomControl.fsButton.Themes)
        Me.btnCopyColour.ImagePosition = CType(3,CustomControl.Theme.ImagePosition)
        Me.btnCopyColour.IsButtonDown = false
        Me.btnCopyColour.Location = New System.Drawing.Point(134, 348)
        Me.btnCopyColour.Name = "btnCopyColour"
        Me.btnCopyColour.ShowTextEffects = false
        Me.btnCopyColour.Size = New System.Drawing.Size(59, 44)
        Me.btnCopyColour.StickyKey = false
        Me.btnCopyColour.TabIndex = 52
        Me.btnCopyColour.Text = "Copy Attributes"
        Me.btnCopyColour.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer))
        '
        'btnResetAllSizes
        '
        Me.btnResetAllSizes.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.btnResetAllSizes.BeepDisabled = false
        Me.btnResetAllSizes.ButtonImage = Nothing
        Me.btnResetAllSizes.ButtonTheme = CType(9,CustomControl.fsButton.Themes)
        Me.btnResetAllSizes.ImagePosition = CType(3,CustomControl.Theme.ImagePosition)
        Me.btnResetAllSizes.IsButtonDown = false
        Me.btnResetAllSizes.Location = New System.Drawing.Point(69, 396)
        Me.btnResetAllSizes.Name = "btnResetAllSizes"
        Me.btnResetAllSizes.ShowTextEffects = false
        Me.btnResetAllSizes.Size = New System.Drawing.Size(59, 44)
        Me.btnResetAllSizes.StickyKey = false
        Me.btnResetAllSizes.TabIndex = 51
        Me.btnResetAllSizes.Text = "Reset All Sizes"
        Me.btnResetAllSizes.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer))
        '
        'btnMakeBig
        '
        Me.btnMakeBig.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.btnMakeBig.BeepDisabled = false
        Me.btnMakeBig.ButtonImage = Nothing
        Me.btnMakeBig.ButtonTheme = CType(9,CustomControl.fsButton.Themes)
        Me.btnMakeBig.ImagePosition = CType(3,CustomControl.Theme.ImagePosition)
        Me.btnMakeBig.IsButtonDown = false
        Me.btnMakeBig.Location = New System.Drawing.Point(69, 348)
        Me.btnMakeBig.Name = "btnMakeBig"
        Me.btnMakeBig.ShowTextEffects = false
        Me.btnMakeBig.Size = New System.Drawing.Size(59, 44)
        Me.btnMakeBig.StickyKey = false
        Me.btnMakeBig.TabIndex = 50
        Me.btnMakeBig.Text = "Make Big"
        Me.btnMakeBig.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer))
        '
        'btnResetKey
        '
        Me.btnResetKey.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.btnResetKey.BeepDisabled = false
        Me.btnResetKey.ButtonImage = Nothing
        Me.btnResetKey.ButtonTheme = CType(9,CustomControl.fsButton.Themes)
        Me.btnResetKey.ImagePosition = CType(3,CustomControl.Theme.ImagePosition)
        Me.btnResetKey.IsButtonDown = false
        Me.btnResetKey.Location = New System.Drawing.Point(4, 348)
        Me.btnResetKey.Name = "btnResetKey"
        Me.btnResetKey.ShowTextEffects = false
        Me.btnResetKey.Size = New System.Drawing.Size(59, 44)
        Me.btnResetKey.StickyKey = false
        Me.btnResetKey.TabIndex = 49
        Me.btnResetKey.Text = "Reset Key"
        Me.btnResetKey.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer))
        '
        'btnEditKey
        '
        Me.btnEditKey.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.btnEditKey.BeepDisabled = false
        Me.btnEditKey.ButtonImage = Nothing
        Me.btnEditKey.ButtonTheme = CType(9,CustomControl.fsButton.Themes)
        Me.btnEditKey.ImagePosition = CType(3,CustomControl.Theme.ImagePosition)
        Me.btnEditKey.IsButtonDown = false
        Me.btnEditKey.Location = New System.Drawing.Point(4, 396)
        Me.btnEditKey.Name = "btnEditKey"
        Me.btnEditKey.ShowTextEffects = false
        Me.btnEditKey.Size = New System.Drawing.Size(59, 44)
        Me.btnEditKey.StickyKey = false
        Me.btnEditKey.TabIndex = 48
        Me.btnEditKey.Text = "Edit Key"
        Me.btnEditKey.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer))
        '
        'comboTypes
        '
        Me.comboTypes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.comboTypes.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comboTypes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboTypes.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.comboTypes.FormattingEnabled = true
        Me.comboTypes.Location = New System.Drawing.Point(3, 5)
        Me.comboTypes.Name = "comboTypes"
        Me.comboTypes.SelectedItemData = Nothing
        Me.comboTypes.SelectedItemData2 = Nothing
        Me.comboTypes.Size = New System.Drawing.Size(319, 27)
        Me.comboTypes.TabIndex = 37
        '
        'lstItems
        '
        Me.lstItems.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom)  _
                    Or System.Windows.Forms.AnchorStyles.Left)  _
                    Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.lstItems.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.lstItems.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lstItems.FullRowSelect = true
        Me.lstItems.Location = New System.Drawing.Point(3, 38)
        Me.lstItems.Name = "lstItems"
        Me.lstItems.Size = New System.Drawing.Size(319, 304)
        Me.lstItems.TabIndex = 19
        Me.lstItems.UseCompatibleStateImageBehavior = false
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
        Me.TabPage2.Controls.Add(Me.Label3)
        Me.TabPage2.Controls.Add(Me.comtheme)
        Me.TabPage2.Location = New System.Drawing.Point(4, 24)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(325, 444)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "General"
        Me.TabPage2.UseVisualStyleBackColor = true
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(6, 6)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(64, 21)
        Me.Label3.TabIndex = 33
        Me.Label3.Text = "Theme:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comtheme
        '
        Me.comtheme.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comtheme.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comtheme.FormattingEnabled = true
        Me.comtheme.Location = New System.Drawing.Point(76, 6)
        Me.comtheme.Name = "comtheme"
        Me.comtheme.SelectedItemData = Nothing
        Me.comtheme.SelectedItemData2 = Nothing
        Me.comtheme.Size = New System.Drawing.Size(196, 22)
        Me.comtheme.TabIndex = 29
        '
        'KeyboardControl1
        '
        Me.KeyboardControl1.AllowDrop = true
        Me.KeyboardControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom)  _
                    Or System.Windows.Forms.AnchorStyles.Left)  _
                    Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.KeyboardControl1.BeepDisabled = false
        Me.KeyboardControl1.CurrentPage = 0
        Me.KeyboardControl1.DecimalPlaces = 0
        Me.KeyboardControl1.DefaultButtonColor = System.Drawing.Color.LightGray
        Me.KeyboardControl1.DefaultFontColor = System.Drawing.Color.Black
        Me.KeyboardControl1.DefaultFontName = Nothing
        Me.KeyboardControl1.DefaultFontSize = 0!
        Me.KeyboardControl1.DefaultFontStyle = System.Drawing.FontStyle.Regular
        Me.KeyboardControl1.FlashWhenStockQtyBelow = 0
        Me.KeyboardControl1.HeaderBackColour = System.Drawing.Color.FromArgb(CType(CType(172,Byte),Integer), CType(CType(168,Byte),Integer), CType(CType(153,Byte),Integer))
        Me.KeyboardControl1.HeaderBitMapImage = Nothing
        Me.KeyboardControl1.HeaderFontName = "Microsoft Sans Serif"
        Me.KeyboardControl1.HeaderFontSize = 9!
        Me.KeyboardControl1.HeaderFontStyle = System.Drawing.FontStyle.Regular
        Me.KeyboardControl1.HeaderSize = 40
        Me.KeyboardControl1.HeaderTextColour = System.Drawing.Color.Black
        Me.KeyboardControl1.HilightEnabled = true
        Me.KeyboardControl1.HomeButtonLocation = System.Drawing.StringAlignment.Far
        Me.KeyboardControl1.KeyboardGroupsKeyboard = false
        Me.KeyboardControl1.KeyboardTheme = CType(1,CustomControl.fsButton.Themes)
        Me.KeyboardControl1.KeysAccross = 8
        Me.KeyboardControl1.KeysDown = 10
        Me.KeyboardControl1.Location = New System.Drawing.Point(343, 2)
        Me.KeyboardControl1.Name = "KeyboardControl1"
        Me.KeyboardControl1.OutlineStickeyKeys = false
        Me.KeyboardControl1.PaneText1 = ""
        Me.KeyboardControl1.Password = false
        Me.KeyboardControl1.QtyText = ""
        Me.KeyboardControl1.ShowInuseKeys = true
        Me.KeyboardControl1.ShowPageScrollKeys = CType(0,CustomControl.KeyboardControl.ePageScrollPos)
        Me.KeyboardControl1.Size = New System.Drawing.Size(462, 508)
        Me.KeyboardControl1.TabIndex = 29
        Me.KeyboardControl1.TextPane = false
        Me.KeyboardControl1.Title = ""
        Me.KeyboardControl1.TitleBar = true
        '
        'frmReportKeyboardSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7!, 15!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = true
        Me.ClientSize = New System.Drawing.Size(817, 558)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.KeyboardControl1)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmReportKeyboardSetup"
        Me.OKButtonVisible = true
        Me.Title = "Reports Keyboard Setup"
        Me.Controls.SetChildIndex(Me.KeyboardControl1, 0)
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.TabControl1.ResumeLayout(false)
        Me.TabPage1.ResumeLayout(false)
        Me.TabPage2.ResumeLayout(false)
        Me.ResumeLayout(false)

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
    Friend WithEvents btnResetAllSizes As CustomControl.fsButton
    Friend WithEvents btnMakeBig As CustomControl.fsButton
    Friend WithEvents btnResetKey As CustomControl.fsButton
    Friend WithEvents btnEditKey As CustomControl.fsButton
    Friend WithEvents btnPasteColour As CustomControl.fsButton
    Friend WithEvents btnCopyColour As CustomControl.fsButton
    Friend WithEvents btnAddPage As CustomControl.fsButton
    Friend WithEvents btnRemovePage As CustomControl.fsButton
    Friend WithEvents btnPrevPage As CustomControl.fsButton
    Friend WithEvents btnNextPage As CustomControl.fsButton
End Class
