<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPLUOptionsSetup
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
        Me.FsButton5 = New CustomControl.fsButton()
        Me.FsButton4 = New CustomControl.fsButton()
        Me.FsButton3 = New CustomControl.fsButton()
        Me.FsButton2 = New CustomControl.fsButton()
        Me.FsButton1 = New CustomControl.fsButton()
        Me.comSalesGrpFilter = New CustomControl.ComboBoxEx()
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
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtDescription = New CustomControl.InputBox()
        Me.comtheme = New CustomControl.ComboBoxEx()
        Me.ButtonOptionsList1 = New CustomControl.ButtonOptionsList()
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
        Me.TabControl1.Location = New System.Drawing.Point(4, 40)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(342, 456)
        Me.TabControl1.TabIndex = 31
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.FsButton5)
        Me.TabPage1.Controls.Add(Me.FsButton4)
        Me.TabPage1.Controls.Add(Me.FsButton3)
        Me.TabPage1.Controls.Add(Me.FsButton2)
        Me.TabPage1.Controls.Add(Me.FsButton1)
        Me.TabPage1.Controls.Add(Me.comSalesGrpFilter)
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
        'FsButton5
        '
        Me.FsButton5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.FsButton5.ButtonTheme = CustomControl.fsButton.Themes.SoftTouch
        Me.FsButton5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FsButton5.Location = New System.Drawing.Point(266, 376)
        Me.FsButton5.Name = "FsButton5"
        Me.FsButton5.Size = New System.Drawing.Size(59, 44)
        Me.FsButton5.TabIndex = 49
        Me.FsButton5.Text = "Set Default In Group"
        Me.FsButton5.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'FsButton4
        '
        Me.FsButton4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.FsButton4.ButtonTheme = CustomControl.fsButton.Themes.SoftTouch
        Me.FsButton4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FsButton4.Location = New System.Drawing.Point(136, 376)
        Me.FsButton4.Name = "FsButton4"
        Me.FsButton4.Size = New System.Drawing.Size(59, 44)
        Me.FsButton4.TabIndex = 48
        Me.FsButton4.Text = "Add Section"
        Me.FsButton4.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'FsButton3
        '
        Me.FsButton3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.FsButton3.ButtonTheme = CustomControl.fsButton.Themes.SoftTouch
        Me.FsButton3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FsButton3.Location = New System.Drawing.Point(201, 376)
        Me.FsButton3.Name = "FsButton3"
        Me.FsButton3.Size = New System.Drawing.Size(59, 44)
        Me.FsButton3.TabIndex = 47
        Me.FsButton3.Text = "Remove Row"
        Me.FsButton3.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'FsButton2
        '
        Me.FsButton2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.FsButton2.ButtonTheme = CustomControl.fsButton.Themes.SoftTouch
        Me.FsButton2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FsButton2.Location = New System.Drawing.Point(201, 326)
        Me.FsButton2.Name = "FsButton2"
        Me.FsButton2.Size = New System.Drawing.Size(59, 44)
        Me.FsButton2.TabIndex = 46
        Me.FsButton2.Text = "Add Row"
        Me.FsButton2.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'FsButton1
        '
        Me.FsButton1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.FsButton1.ButtonTheme = CustomControl.fsButton.Themes.SoftTouch
        Me.FsButton1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FsButton1.Location = New System.Drawing.Point(266, 327)
        Me.FsButton1.Name = "FsButton1"
        Me.FsButton1.Size = New System.Drawing.Size(59, 44)
        Me.FsButton1.TabIndex = 45
        Me.FsButton1.Text = "Add Group"
        Me.FsButton1.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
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
        'btnResetAllSizes
        '
        Me.btnResetAllSizes.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnResetAllSizes.ButtonTheme = CustomControl.fsButton.Themes.SoftTouch
        Me.btnResetAllSizes.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnResetAllSizes.Location = New System.Drawing.Point(71, 376)
        Me.btnResetAllSizes.Name = "btnResetAllSizes"
        Me.btnResetAllSizes.Size = New System.Drawing.Size(59, 44)
        Me.btnResetAllSizes.TabIndex = 24
        Me.btnResetAllSizes.Text = "Reset All Sizes"
        Me.btnResetAllSizes.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnMakeBig
        '
        Me.btnMakeBig.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnMakeBig.ButtonTheme = CustomControl.fsButton.Themes.SoftTouch
        Me.btnMakeBig.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMakeBig.Location = New System.Drawing.Point(71, 328)
        Me.btnMakeBig.Name = "btnMakeBig"
        Me.btnMakeBig.Size = New System.Drawing.Size(59, 44)
        Me.btnMakeBig.TabIndex = 23
        Me.btnMakeBig.Text = "Make Big"
        Me.btnMakeBig.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnResetKey
        '
        Me.btnResetKey.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnResetKey.ButtonTheme = CustomControl.fsButton.Themes.SoftTouch
        Me.btnResetKey.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnResetKey.Location = New System.Drawing.Point(6, 328)
        Me.btnResetKey.Name = "btnResetKey"
        Me.btnResetKey.Size = New System.Drawing.Size(59, 44)
        Me.btnResetKey.TabIndex = 22
        Me.btnResetKey.Text = "Reset Key"
        Me.btnResetKey.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnEditKey
        '
        Me.btnEditKey.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnEditKey.ButtonTheme = CustomControl.fsButton.Themes.SoftTouch
        Me.btnEditKey.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEditKey.Location = New System.Drawing.Point(6, 376)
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
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(6, 33)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(56, 21)
        Me.Label3.TabIndex = 33
        Me.Label3.Text = "Theme:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(6, 6)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(56, 23)
        Me.Label2.TabIndex = 32
        Me.Label2.Text = "Name:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDescription
        '
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.Location = New System.Drawing.Point(68, 6)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.SoftTouch
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.iAlphaNumeric
        Me.txtDescription.Size = New System.Drawing.Size(260, 21)
        Me.txtDescription.TabIndex = 30
        '
        'comtheme
        '
        Me.comtheme.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comtheme.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comtheme.FormattingEnabled = True
        Me.comtheme.Location = New System.Drawing.Point(68, 33)
        Me.comtheme.Name = "comtheme"
        Me.comtheme.Size = New System.Drawing.Size(260, 22)
        Me.comtheme.TabIndex = 29
        '
        'ButtonOptionsList1
        '
        Me.ButtonOptionsList1.AllowDrop = True
        Me.ButtonOptionsList1.BackGroundColour = System.Drawing.Color.Black
        Me.ButtonOptionsList1.BeepDisabled = False
        Me.ButtonOptionsList1.ButtonColour = System.Drawing.Color.Blue
        Me.ButtonOptionsList1.ButtonTextColour = System.Drawing.Color.White
        Me.ButtonOptionsList1.ButtonTheme = CustomControl.fsButton.Themes.SoftTouch
        Me.ButtonOptionsList1.ButtonWidth = 38
        Me.ButtonOptionsList1.Cols = 10
        Me.ButtonOptionsList1.DefaultFontBold = False
        Me.ButtonOptionsList1.DefaultFontName = ""
        Me.ButtonOptionsList1.DefaultFontSize = 10.0!
        Me.ButtonOptionsList1.HeaderItemHeight = 20.0!
        Me.ButtonOptionsList1.HilightForeColour = System.Drawing.Color.Black
        Me.ButtonOptionsList1.ItemPadding = 0
        Me.ButtonOptionsList1.ListItemHeight = 100.0!
        Me.ButtonOptionsList1.Location = New System.Drawing.Point(353, 64)
        Me.ButtonOptionsList1.Name = "ButtonOptionsList1"
        Me.ButtonOptionsList1.ProgramMode = False
        Me.ButtonOptionsList1.ScrollButtonSize = 80
        Me.ButtonOptionsList1.Size = New System.Drawing.Size(462, 342)
        Me.ButtonOptionsList1.TabIndex = 32
        Me.ButtonOptionsList1.Text = "ButtonOptionsList1"
        Me.ButtonOptionsList1.TopIndex = CType(0, Long)
        '
        'frmPLUOptionsSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(871, 548)
        Me.Controls.Add(Me.ButtonOptionsList1)
        Me.Controls.Add(Me.TabControl1)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmPLUOptionsSetup"
        Me.OKButtonVisible = True
        Me.Title = "PLU Options Setup"
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.Controls.SetChildIndex(Me.ButtonOptionsList1, 0)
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
    Friend WithEvents comboTypes As CustomControl.ComboBoxEx
    Friend WithEvents btnEditKey As CustomControl.fsButton
    Friend WithEvents btnMakeBig As CustomControl.fsButton
    Friend WithEvents btnResetKey As CustomControl.fsButton
    Friend WithEvents btnResetAllSizes As CustomControl.fsButton
    Friend WithEvents comSalesGrpFilter As CustomControl.ComboBoxEx
    Friend WithEvents ButtonOptionsList1 As CustomControl.ButtonOptionsList
    Friend WithEvents FsButton1 As CustomControl.fsButton
    Friend WithEvents FsButton2 As CustomControl.fsButton
    Friend WithEvents FsButton3 As CustomControl.fsButton
    Friend WithEvents FsButton4 As CustomControl.fsButton
    Friend WithEvents FsButton5 As CustomControl.fsButton
End Class
