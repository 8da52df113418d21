Imports PosLink
Namespace Global.PosLink
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMainKeyboardSetup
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
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.comSalesGrpFilter = New CustomControl.ComboBoxEx
        Me.btnAddPage = New CustomControl.fsButton
        Me.btnRemovePage = New CustomControl.fsButton
        Me.btnPrevPage = New CustomControl.fsButton
        Me.btnNextPage = New CustomControl.fsButton
        Me.btnPasteColour = New CustomControl.fsButton
        Me.btnCopyColour = New CustomControl.fsButton
        Me.btnResetAllSizes = New CustomControl.fsButton
        Me.btnMakeBig = New CustomControl.fsButton
        Me.btnResetKey = New CustomControl.fsButton
        Me.btnEditKey = New CustomControl.fsButton
        Me.comboTypes = New CustomControl.ComboBoxEx
        Me.lstItems = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.Label10 = New System.Windows.Forms.Label
        Me.comScreenMode = New CustomControl.ComboBoxEx
        Me.comImageScale = New CustomControl.ComboBoxEx
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.comPriceLevel = New CustomControl.ComboBoxEx
        Me.btnCopyFrom = New CustomControl.fsButton
        Me.comCopyFrom = New CustomControl.ComboBoxEx
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtKioskText = New CustomControl.InputBox
        Me.comImage = New CustomControl.ComboBoxEx
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.comNextKeyboard = New CustomControl.ComboBoxEx
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtDescription = New CustomControl.InputBox
        Me.comtheme = New CustomControl.ComboBoxEx
        Me.TabPage4 = New System.Windows.Forms.TabPage
        Me.chkStayUntilMaxItems = New System.Windows.Forms.CheckBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtMaxItems = New CustomControl.InputBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtMinItems = New CustomControl.InputBox
        Me.KeyboardControl1 = New CustomControl.KeyboardControl
        Me.chkExcludeFromMenuExport = New System.Windows.Forms.CheckBox
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Location = New System.Drawing.Point(4, 40)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(342, 456)
        Me.TabControl1.TabIndex = 31
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.comSalesGrpFilter)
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
        Me.TabPage1.Size = New System.Drawing.Size(334, 428)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Items"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'comSalesGrpFilter
        '
        Me.comSalesGrpFilter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comSalesGrpFilter.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comSalesGrpFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comSalesGrpFilter.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comSalesGrpFilter.FormattingEnabled = True
        Me.comSalesGrpFilter.Location = New System.Drawing.Point(4, 36)
        Me.comSalesGrpFilter.Name = "comSalesGrpFilter"
        Me.comSalesGrpFilter.Size = New System.Drawing.Size(325, 27)
        Me.comSalesGrpFilter.TabIndex = 44
        '
        'btnAddPage
        '
        Me.btnAddPage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAddPage.BackColor = System.Drawing.Color.Transparent
        Me.btnAddPage.ButtonImage = Nothing
        Me.btnAddPage.ButtonTheme = CustomControl.fsButton.Themes.ButtonHighlightColour_Light1Updated
        Me.btnAddPage.DisableClick = False
        Me.btnAddPage.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddPage.Location = New System.Drawing.Point(201, 378)
        Me.btnAddPage.Name = "btnAddPage"
        Me.btnAddPage.Size = New System.Drawing.Size(59, 44)
        Me.btnAddPage.TabIndex = 43
        Me.btnAddPage.Text = "Add Page"
        Me.btnAddPage.TextPosition = CustomControl.Theme.TextAlignment.Left
        Me.btnAddPage.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnRemovePage
        '
        Me.btnRemovePage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRemovePage.BackColor = System.Drawing.Color.Transparent
        Me.btnRemovePage.ButtonImage = Nothing
        Me.btnRemovePage.ButtonTheme = CustomControl.fsButton.Themes.ButtonHighlightColour_Light1Updated
        Me.btnRemovePage.DisableClick = False
        Me.btnRemovePage.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRemovePage.Location = New System.Drawing.Point(266, 378)
        Me.btnRemovePage.Name = "btnRemovePage"
        Me.btnRemovePage.Size = New System.Drawing.Size(59, 44)
        Me.btnRemovePage.TabIndex = 42
        Me.btnRemovePage.Text = "Remove Page"
        Me.btnRemovePage.TextPosition = CustomControl.Theme.TextAlignment.Left
        Me.btnRemovePage.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnPrevPage
        '
        Me.btnPrevPage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnPrevPage.BackColor = System.Drawing.Color.Transparent
        Me.btnPrevPage.ButtonImage = Nothing
        Me.btnPrevPage.ButtonTheme = CustomControl.fsButton.Themes.ButtonHighlightColour_Light1Updated
        Me.btnPrevPage.DisableClick = False
        Me.btnPrevPage.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPrevPage.Location = New System.Drawing.Point(201, 328)
        Me.btnPrevPage.Name = "btnPrevPage"
        Me.btnPrevPage.Size = New System.Drawing.Size(59, 44)
        Me.btnPrevPage.TabIndex = 41
        Me.btnPrevPage.Text = "Prev Page"
        Me.btnPrevPage.TextPosition = CustomControl.Theme.TextAlignment.Left
        Me.btnPrevPage.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnNextPage
        '
        Me.btnNextPage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnNextPage.BackColor = System.Drawing.Color.Transparent
        Me.btnNextPage.ButtonImage = Nothing
        Me.btnNextPage.ButtonTheme = CustomControl.fsButton.Themes.ButtonHighlightColour_Light1Updated
        Me.btnNextPage.DisableClick = False
        Me.btnNextPage.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnNextPage.Location = New System.Drawing.Point(266, 328)
        Me.btnNextPage.Name = "btnNextPage"
        Me.btnNextPage.Size = New System.Drawing.Size(59, 44)
        Me.btnNextPage.TabIndex = 40
        Me.btnNextPage.Text = "Next Page"
        Me.btnNextPage.TextPosition = CustomControl.Theme.TextAlignment.Left
        Me.btnNextPage.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnPasteColour
        '
        Me.btnPasteColour.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnPasteColour.BackColor = System.Drawing.Color.Transparent
        Me.btnPasteColour.ButtonImage = Nothing
        Me.btnPasteColour.ButtonTheme = CustomControl.fsButton.Themes.ButtonHighlightColour_Light1Updated
        Me.btnPasteColour.DisableClick = False
        Me.btnPasteColour.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPasteColour.Location = New System.Drawing.Point(136, 376)
        Me.btnPasteColour.Name = "btnPasteColour"
        Me.btnPasteColour.Size = New System.Drawing.Size(59, 44)
        Me.btnPasteColour.TabIndex = 26
        Me.btnPasteColour.Text = "Paste Attributes"
        Me.btnPasteColour.TextPosition = CustomControl.Theme.TextAlignment.Left
        Me.btnPasteColour.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnCopyColour
        '
        Me.btnCopyColour.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCopyColour.BackColor = System.Drawing.Color.Transparent
        Me.btnCopyColour.ButtonImage = Nothing
        Me.btnCopyColour.ButtonTheme = CustomControl.fsButton.Themes.ButtonHighlightColour_Light1Updated
        Me.btnCopyColour.DisableClick = False
        Me.btnCopyColour.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCopyColour.Location = New System.Drawing.Point(136, 328)
        Me.btnCopyColour.Name = "btnCopyColour"
        Me.btnCopyColour.Size = New System.Drawing.Size(59, 44)
        Me.btnCopyColour.TabIndex = 25
        Me.btnCopyColour.Text = "Copy Attributes"
        Me.btnCopyColour.TextPosition = CustomControl.Theme.TextAlignment.Left
        Me.btnCopyColour.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnResetAllSizes
        '
        Me.btnResetAllSizes.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnResetAllSizes.BackColor = System.Drawing.Color.Transparent
        Me.btnResetAllSizes.ButtonImage = Nothing
        Me.btnResetAllSizes.ButtonTheme = CustomControl.fsButton.Themes.ButtonHighlightColour_Light1Updated
        Me.btnResetAllSizes.DisableClick = False
        Me.btnResetAllSizes.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnResetAllSizes.Location = New System.Drawing.Point(71, 376)
        Me.btnResetAllSizes.Name = "btnResetAllSizes"
        Me.btnResetAllSizes.Size = New System.Drawing.Size(59, 44)
        Me.btnResetAllSizes.TabIndex = 24
        Me.btnResetAllSizes.Text = "Reset All Sizes"
        Me.btnResetAllSizes.TextPosition = CustomControl.Theme.TextAlignment.Left
        Me.btnResetAllSizes.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnMakeBig
        '
        Me.btnMakeBig.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnMakeBig.BackColor = System.Drawing.Color.Transparent
        Me.btnMakeBig.ButtonImage = Nothing
        Me.btnMakeBig.ButtonTheme = CustomControl.fsButton.Themes.ButtonHighlightColour_Light1Updated
        Me.btnMakeBig.DisableClick = False
        Me.btnMakeBig.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMakeBig.Location = New System.Drawing.Point(71, 328)
        Me.btnMakeBig.Name = "btnMakeBig"
        Me.btnMakeBig.Size = New System.Drawing.Size(59, 44)
        Me.btnMakeBig.TabIndex = 23
        Me.btnMakeBig.Text = "Make Big"
        Me.btnMakeBig.TextPosition = CustomControl.Theme.TextAlignment.Left
        Me.btnMakeBig.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnResetKey
        '
        Me.btnResetKey.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnResetKey.BackColor = System.Drawing.Color.Transparent
        Me.btnResetKey.ButtonImage = Nothing
        Me.btnResetKey.ButtonTheme = CustomControl.fsButton.Themes.ButtonHighlightColour_Light1Updated
        Me.btnResetKey.DisableClick = False
        Me.btnResetKey.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnResetKey.Location = New System.Drawing.Point(6, 328)
        Me.btnResetKey.Name = "btnResetKey"
        Me.btnResetKey.Size = New System.Drawing.Size(59, 44)
        Me.btnResetKey.TabIndex = 22
        Me.btnResetKey.Text = "Reset Key"
        Me.btnResetKey.TextPosition = CustomControl.Theme.TextAlignment.Left
        Me.btnResetKey.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnEditKey
        '
        Me.btnEditKey.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnEditKey.BackColor = System.Drawing.Color.Transparent
        Me.btnEditKey.ButtonImage = Nothing
        Me.btnEditKey.ButtonTheme = CustomControl.fsButton.Themes.ButtonHighlightColour_Light1Updated
        Me.btnEditKey.DisableClick = False
        Me.btnEditKey.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEditKey.Location = New System.Drawing.Point(6, 376)
        Me.btnEditKey.Name = "btnEditKey"
        Me.btnEditKey.Size = New System.Drawing.Size(59, 44)
        Me.btnEditKey.TabIndex = 21
        Me.btnEditKey.Text = "Edit Key"
        Me.btnEditKey.TextPosition = CustomControl.Theme.TextAlignment.Left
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
        Me.comboTypes.Location = New System.Drawing.Point(4, 5)
        Me.comboTypes.Name = "comboTypes"
        Me.comboTypes.Size = New System.Drawing.Size(325, 27)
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
        Me.lstItems.Location = New System.Drawing.Point(3, 67)
        Me.lstItems.Name = "lstItems"
        Me.lstItems.Size = New System.Drawing.Size(328, 254)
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
        Me.TabPage2.Controls.Add(Me.chkExcludeFromMenuExport)
        Me.TabPage2.Controls.Add(Me.Label10)
        Me.TabPage2.Controls.Add(Me.comScreenMode)
        Me.TabPage2.Controls.Add(Me.comImageScale)
        Me.TabPage2.Controls.Add(Me.Label9)
        Me.TabPage2.Controls.Add(Me.Label8)
        Me.TabPage2.Controls.Add(Me.comPriceLevel)
        Me.TabPage2.Controls.Add(Me.btnCopyFrom)
        Me.TabPage2.Controls.Add(Me.comCopyFrom)
        Me.TabPage2.Controls.Add(Me.Label7)
        Me.TabPage2.Controls.Add(Me.Label1)
        Me.TabPage2.Controls.Add(Me.txtKioskText)
        Me.TabPage2.Controls.Add(Me.comImage)
        Me.TabPage2.Controls.Add(Me.Label12)
        Me.TabPage2.Controls.Add(Me.Label6)
        Me.TabPage2.Controls.Add(Me.comNextKeyboard)
        Me.TabPage2.Controls.Add(Me.Label3)
        Me.TabPage2.Controls.Add(Me.Label2)
        Me.TabPage2.Controls.Add(Me.txtDescription)
        Me.TabPage2.Controls.Add(Me.comtheme)
        Me.TabPage2.Location = New System.Drawing.Point(4, 24)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(334, 428)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "General"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(6, 229)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(90, 21)
        Me.Label10.TabIndex = 128
        Me.Label10.Text = "Screen Mode:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comScreenMode
        '
        Me.comScreenMode.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comScreenMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comScreenMode.FormattingEnabled = True
        Me.comScreenMode.Location = New System.Drawing.Point(102, 229)
        Me.comScreenMode.Name = "comScreenMode"
        Me.comScreenMode.Size = New System.Drawing.Size(183, 22)
        Me.comScreenMode.TabIndex = 127
        '
        'comImageScale
        '
        Me.comImageScale.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comImageScale.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comImageScale.FormattingEnabled = True
        Me.comImageScale.Location = New System.Drawing.Point(102, 201)
        Me.comImageScale.Name = "comImageScale"
        Me.comImageScale.Size = New System.Drawing.Size(226, 22)
        Me.comImageScale.TabIndex = 126
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Location = New System.Drawing.Point(6, 201)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(90, 22)
        Me.Label9.TabIndex = 125
        Me.Label9.Text = "Image Scale:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(6, 144)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(90, 21)
        Me.Label8.TabIndex = 124
        Me.Label8.Text = "Price Level:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comPriceLevel
        '
        Me.comPriceLevel.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comPriceLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comPriceLevel.FormattingEnabled = True
        Me.comPriceLevel.Location = New System.Drawing.Point(102, 144)
        Me.comPriceLevel.Name = "comPriceLevel"
        Me.comPriceLevel.Size = New System.Drawing.Size(226, 22)
        Me.comPriceLevel.TabIndex = 123
        '
        'btnCopyFrom
        '
        Me.btnCopyFrom.BackColor = System.Drawing.Color.Transparent
        Me.btnCopyFrom.ButtonImage = Nothing
        Me.btnCopyFrom.ButtonTheme = CustomControl.fsButton.Themes.ButtonHighlightColour_Light1Updated
        Me.btnCopyFrom.DisableClick = False
        Me.btnCopyFrom.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCopyFrom.Location = New System.Drawing.Point(275, 172)
        Me.btnCopyFrom.Name = "btnCopyFrom"
        Me.btnCopyFrom.Size = New System.Drawing.Size(53, 22)
        Me.btnCopyFrom.TabIndex = 121
        Me.btnCopyFrom.Text = "COPY"
        Me.btnCopyFrom.TextPosition = CustomControl.Theme.TextAlignment.Left
        Me.btnCopyFrom.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'comCopyFrom
        '
        Me.comCopyFrom.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCopyFrom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCopyFrom.FormattingEnabled = True
        Me.comCopyFrom.Location = New System.Drawing.Point(102, 172)
        Me.comCopyFrom.Name = "comCopyFrom"
        Me.comCopyFrom.Size = New System.Drawing.Size(169, 22)
        Me.comCopyFrom.TabIndex = 120
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(6, 172)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(90, 22)
        Me.Label7.TabIndex = 119
        Me.Label7.Text = "Copy From:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(6, 117)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(90, 23)
        Me.Label1.TabIndex = 118
        Me.Label1.Text = "Kiosk Text:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtKioskText
        '
        Me.txtKioskText.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtKioskText.ClearIsBackSpace = False
        Me.txtKioskText.ItemData = Nothing
        Me.txtKioskText.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtKioskText.Location = New System.Drawing.Point(102, 117)
        Me.txtKioskText.LookFeel = CustomControl.InputBox.enumLookAndFeel.rectangleWithOutTitle
        Me.txtKioskText.MaxLength = 160
        Me.txtKioskText.Name = "txtKioskText"
        Me.txtKioskText.PopUpTitle = ""
        Me.txtKioskText.PopupType = CustomControl.InputBox.MaskOptions.poText
        Me.txtKioskText.Size = New System.Drawing.Size(226, 21)
        Me.txtKioskText.TabIndex = 117
        '
        'comImage
        '
        Me.comImage.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comImage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comImage.FormattingEnabled = True
        Me.comImage.Location = New System.Drawing.Point(102, 89)
        Me.comImage.Name = "comImage"
        Me.comImage.Size = New System.Drawing.Size(226, 22)
        Me.comImage.TabIndex = 116
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Location = New System.Drawing.Point(6, 89)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(90, 22)
        Me.Label12.TabIndex = 115
        Me.Label12.Text = "Image:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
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
        Me.txtDescription.ClearIsBackSpace = False
        Me.txtDescription.ItemData = Nothing
        Me.txtDescription.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDescription.Location = New System.Drawing.Point(102, 6)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.rectangleWithOutTitle
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopUpTitle = ""
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.poText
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
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.chkStayUntilMaxItems)
        Me.TabPage4.Controls.Add(Me.Label4)
        Me.TabPage4.Controls.Add(Me.txtMaxItems)
        Me.TabPage4.Controls.Add(Me.Label5)
        Me.TabPage4.Controls.Add(Me.txtMinItems)
        Me.TabPage4.Location = New System.Drawing.Point(4, 24)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(334, 428)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Condiment Flags"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'chkStayUntilMaxItems
        '
        Me.chkStayUntilMaxItems.AutoSize = True
        Me.chkStayUntilMaxItems.Location = New System.Drawing.Point(10, 41)
        Me.chkStayUntilMaxItems.Name = "chkStayUntilMaxItems"
        Me.chkStayUntilMaxItems.Size = New System.Drawing.Size(178, 19)
        Me.chkStayUntilMaxItems.TabIndex = 11
        Me.chkStayUntilMaxItems.Text = "Stays Down Until Max Items"
        Me.chkStayUntilMaxItems.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(10, 96)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(69, 20)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Max Items"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMaxItems
        '
        Me.txtMaxItems.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMaxItems.ClearIsBackSpace = False
        Me.txtMaxItems.ItemData = Nothing
        Me.txtMaxItems.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtMaxItems.Location = New System.Drawing.Point(85, 96)
        Me.txtMaxItems.LookFeel = CustomControl.InputBox.enumLookAndFeel.rectangleWithOutTitle
        Me.txtMaxItems.Name = "txtMaxItems"
        Me.txtMaxItems.PopUpTitle = ""
        Me.txtMaxItems.PopupType = CustomControl.InputBox.MaskOptions.poNumbers
        Me.txtMaxItems.Size = New System.Drawing.Size(106, 20)
        Me.txtMaxItems.TabIndex = 9
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(10, 70)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(69, 20)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Min Items"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMinItems
        '
        Me.txtMinItems.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMinItems.ClearIsBackSpace = False
        Me.txtMinItems.ItemData = Nothing
        Me.txtMinItems.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtMinItems.Location = New System.Drawing.Point(85, 70)
        Me.txtMinItems.LookFeel = CustomControl.InputBox.enumLookAndFeel.rectangleWithOutTitle
        Me.txtMinItems.Name = "txtMinItems"
        Me.txtMinItems.PopUpTitle = ""
        Me.txtMinItems.PopupType = CustomControl.InputBox.MaskOptions.poNumbers
        Me.txtMinItems.Size = New System.Drawing.Size(106, 20)
        Me.txtMinItems.TabIndex = 7
        '
        'KeyboardControl1
        '
        Me.KeyboardControl1.AddedToHistory = False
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
        Me.KeyboardControl1.HeaderBackColour = System.Drawing.Color.FromArgb(CType(CType(172, Byte), Integer), CType(CType(168, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.KeyboardControl1.HeaderBitMapImage = Nothing
        Me.KeyboardControl1.HeaderFontName = "Microsoft Sans Serif"
        Me.KeyboardControl1.HeaderFontSize = 9.0!
        Me.KeyboardControl1.HeaderFontStyle = System.Drawing.FontStyle.Regular
        Me.KeyboardControl1.HeaderSize = 40
        Me.KeyboardControl1.HeaderTextColour = System.Drawing.Color.Black
        Me.KeyboardControl1.HeaderTheme = CustomControl.fsButton.Themes.ButtonHighlightColour_Light1Updated
        Me.KeyboardControl1.HilightEnabled = True
        Me.KeyboardControl1.HomeButtonLocation = System.Drawing.StringAlignment.Far
        Me.KeyboardControl1.IgnoreSetStickeyKey = False
        Me.KeyboardControl1.ImageScaleFormat = CustomControl.KeyboardControl.eImageScaleMode.eBestFit
        Me.KeyboardControl1.IsDefaultLevel = False
        Me.KeyboardControl1.KeyboardGroupsKeyboard = False
        Me.KeyboardControl1.KeyboardTheme = CustomControl.fsButton.Themes.ButtonHighlightColour_Light1
        Me.KeyboardControl1.KeyGap = 0
        Me.KeyboardControl1.KeysAccross = 6
        Me.KeyboardControl1.KeysDown = 10
        Me.KeyboardControl1.Location = New System.Drawing.Point(352, 8)
        Me.KeyboardControl1.MouseEventsDisabled = False
        Me.KeyboardControl1.Name = "KeyboardControl1"
        Me.KeyboardControl1.OutlineStickeyKeys = False
        Me.KeyboardControl1.PaneText1 = ""
        Me.KeyboardControl1.PaneText2 = ""
        Me.KeyboardControl1.Password = False
        Me.KeyboardControl1.PriceLevel = 0
        Me.KeyboardControl1.QtyText = ""
        Me.KeyboardControl1.QuickService = False
        Me.KeyboardControl1.ResetKeyPadAfterSeconds = 0
        Me.KeyboardControl1.ScreenMode = CustomControl.KeyboardControl.eScreenMode.eNormal
        Me.KeyboardControl1.ShowInuseKeys = True
        Me.KeyboardControl1.ShowPageScrollKeys = CustomControl.KeyboardControl.ePageScrollPos.compositionCollection
        Me.KeyboardControl1.Size = New System.Drawing.Size(507, 484)
        Me.KeyboardControl1.SmallDevice = False
        Me.KeyboardControl1.SuspendUpdate = False
        Me.KeyboardControl1.TabIndex = 29
        Me.KeyboardControl1.TextPane = False
        Me.KeyboardControl1.Title = ""
        Me.KeyboardControl1.TitleBar = True
        '
        'chkExcludeFromMenuExport
        '
        Me.chkExcludeFromMenuExport.AutoSize = True
        Me.chkExcludeFromMenuExport.Location = New System.Drawing.Point(102, 257)
        Me.chkExcludeFromMenuExport.Name = "chkExcludeFromMenuExport"
        Me.chkExcludeFromMenuExport.Size = New System.Drawing.Size(175, 19)
        Me.chkExcludeFromMenuExport.TabIndex = 129
        Me.chkExcludeFromMenuExport.Text = "Exclude From Menu Export"
        Me.chkExcludeFromMenuExport.UseVisualStyleBackColor = True
        '
        'frmMainKeyboardSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(871, 548)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.KeyboardControl1)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmMainKeyboardSetup"
        Me.OKButtonVisible = True
        Me.Title = "Keyboard Setup"
        Me.Controls.SetChildIndex(Me.KeyboardControl1, 0)
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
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
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtMaxItems As CustomControl.InputBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtMinItems As CustomControl.InputBox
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
    Friend WithEvents btnAddPage As CustomControl.fsButton
    Friend WithEvents btnRemovePage As CustomControl.fsButton
    Friend WithEvents btnPrevPage As CustomControl.fsButton
    Friend WithEvents btnNextPage As CustomControl.fsButton
    Friend WithEvents chkStayUntilMaxItems As System.Windows.Forms.CheckBox
    Friend WithEvents comImage As CustomControl.ComboBoxEx
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtKioskText As CustomControl.InputBox
    Friend WithEvents btnCopyFrom As CustomControl.fsButton
    Friend WithEvents comCopyFrom As CustomControl.ComboBoxEx
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents comSalesGrpFilter As CustomControl.ComboBoxEx
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents comPriceLevel As CustomControl.ComboBoxEx
    Friend WithEvents comImageScale As CustomControl.ComboBoxEx
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents comScreenMode As CustomControl.ComboBoxEx
    Friend WithEvents chkExcludeFromMenuExport As System.Windows.Forms.CheckBox

End Class
End Namespace
