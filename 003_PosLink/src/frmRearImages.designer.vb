<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRearImages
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
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtDescription = New CustomControl.InputBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.comShowType = New CustomControl.ComboBoxEx()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.chkEnabled = New System.Windows.Forms.CheckBox()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.btnEdit = New CustomControl.fsButton()
        Me.btnMoveUp = New CustomControl.fsButton()
        Me.btnMoveDown = New CustomControl.fsButton()
        Me.btnDeleteDetail = New CustomControl.fsButton()
        Me.btnAdd = New CustomControl.fsButton()
        Me.lstLines = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.btnDeleteTerminalRestriction = New CustomControl.fsButton()
        Me.btnAddTerminalRestriction = New CustomControl.fsButton()
        Me.lstTerminalRestrictions = New System.Windows.Forms.ListView()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.btnDeleteRestriction = New CustomControl.fsButton()
        Me.btnAddNewRestriction = New CustomControl.fsButton()
        Me.lstRestrictions = New System.Windows.Forms.ListView()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.btnDeleteDateRestriction = New CustomControl.fsButton()
        Me.btnAddNewDateRestriction = New CustomControl.fsButton()
        Me.lstDateRestrictions = New System.Windows.Forms.ListView()
        Me.txtOffset = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.TabControl1.SuspendLayout
        Me.TabPage3.SuspendLayout
        Me.TabPage1.SuspendLayout
        Me.TabPage2.SuspendLayout
        Me.TabPage5.SuspendLayout
        Me.TabPage4.SuspendLayout
        Me.SuspendLayout
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(14, 96)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(131, 23)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Description:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDescription
        '
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.Location = New System.Drawing.Point(153, 96)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtDescription.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.Alpha
        Me.txtDescription.Size = New System.Drawing.Size(337, 26)
        Me.txtDescription.TabIndex = 10
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Location = New System.Drawing.Point(13, 130)
        Me.TabControl1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(772, 513)
        Me.TabControl1.TabIndex = 90
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.comShowType)
        Me.TabPage3.Controls.Add(Me.Label4)
        Me.TabPage3.Controls.Add(Me.chkEnabled)
        Me.TabPage3.Location = New System.Drawing.Point(4, 27)
        Me.TabPage3.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(764, 482)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Details"
        Me.TabPage3.UseVisualStyleBackColor = true
        '
        'comShowType
        '
        Me.comShowType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comShowType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comShowType.FormattingEnabled = true
        Me.comShowType.Location = New System.Drawing.Point(204, 55)
        Me.comShowType.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.comShowType.Name = "comShowType"
        Me.comShowType.Size = New System.Drawing.Size(266, 25)
        Me.comShowType.TabIndex = 110
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(26, 55)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(172, 24)
        Me.Label4.TabIndex = 109
        Me.Label4.Text = "Show Type:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkEnabled
        '
        Me.chkEnabled.AutoSize = true
        Me.chkEnabled.Location = New System.Drawing.Point(48, 17)
        Me.chkEnabled.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chkEnabled.Name = "chkEnabled"
        Me.chkEnabled.Size = New System.Drawing.Size(83, 22)
        Me.chkEnabled.TabIndex = 108
        Me.chkEnabled.Text = "Enabled"
        Me.chkEnabled.UseVisualStyleBackColor = true
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.btnEdit)
        Me.TabPage1.Controls.Add(Me.btnMoveUp)
        Me.TabPage1.Controls.Add(Me.btnMoveDown)
        Me.TabPage1.Controls.Add(Me.btnDeleteDetail)
        Me.TabPage1.Controls.Add(Me.btnAdd)
        Me.TabPage1.Controls.Add(Me.lstLines)
        Me.TabPage1.Location = New System.Drawing.Point(4, 27)
        Me.TabPage1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabPage1.Size = New System.Drawing.Size(764, 482)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Design"
        Me.TabPage1.UseVisualStyleBackColor = true
        '
        'btnEdit
        '
        Me.btnEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnEdit.ButtonTheme = CustomControl.fsButton.Themes.Transparent
        Me.btnEdit.Location = New System.Drawing.Point(644, 436)
        Me.btnEdit.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.Size = New System.Drawing.Size(111, 37)
        Me.btnEdit.TabIndex = 172
        Me.btnEdit.Text = "Edit"
        Me.btnEdit.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer))
        '
        'btnMoveUp
        '
        Me.btnMoveUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.btnMoveUp.ButtonTheme = CustomControl.fsButton.Themes.Transparent
        Me.btnMoveUp.Location = New System.Drawing.Point(6, 436)
        Me.btnMoveUp.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnMoveUp.Name = "btnMoveUp"
        Me.btnMoveUp.Size = New System.Drawing.Size(109, 37)
        Me.btnMoveUp.TabIndex = 171
        Me.btnMoveUp.Text = "Move Up"
        Me.btnMoveUp.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer))
        '
        'btnMoveDown
        '
        Me.btnMoveDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.btnMoveDown.ButtonTheme = CustomControl.fsButton.Themes.Transparent
        Me.btnMoveDown.Location = New System.Drawing.Point(123, 435)
        Me.btnMoveDown.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnMoveDown.Name = "btnMoveDown"
        Me.btnMoveDown.Size = New System.Drawing.Size(109, 37)
        Me.btnMoveDown.TabIndex = 169
        Me.btnMoveDown.Text = "Move Down"
        Me.btnMoveDown.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer))
        '
        'btnDeleteDetail
        '
        Me.btnDeleteDetail.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnDeleteDetail.ButtonTheme = CustomControl.fsButton.Themes.Transparent
        Me.btnDeleteDetail.Location = New System.Drawing.Point(404, 435)
        Me.btnDeleteDetail.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnDeleteDetail.Name = "btnDeleteDetail"
        Me.btnDeleteDetail.Size = New System.Drawing.Size(113, 37)
        Me.btnDeleteDetail.TabIndex = 170
        Me.btnDeleteDetail.Text = "Delete"
        Me.btnDeleteDetail.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer))
        '
        'btnAdd
        '
        Me.btnAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnAdd.ButtonTheme = CustomControl.fsButton.Themes.Transparent
        Me.btnAdd.Location = New System.Drawing.Point(525, 435)
        Me.btnAdd.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(111, 37)
        Me.btnAdd.TabIndex = 168
        Me.btnAdd.Text = "Add New"
        Me.btnAdd.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer))
        '
        'lstLines
        '
        Me.lstLines.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.lstLines.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.lstLines.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lstLines.FullRowSelect = true
        Me.lstLines.Location = New System.Drawing.Point(8, 6)
        Me.lstLines.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.lstLines.MultiSelect = false
        Me.lstLines.Name = "lstLines"
        Me.lstLines.Size = New System.Drawing.Size(745, 424)
        Me.lstLines.TabIndex = 163
        Me.lstLines.UseCompatibleStateImageBehavior = false
        Me.lstLines.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Media File"
        Me.ColumnHeader1.Width = 300
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Duration"
        Me.ColumnHeader2.Width = 100
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.btnDeleteTerminalRestriction)
        Me.TabPage2.Controls.Add(Me.btnAddTerminalRestriction)
        Me.TabPage2.Controls.Add(Me.lstTerminalRestrictions)
        Me.TabPage2.Location = New System.Drawing.Point(4, 27)
        Me.TabPage2.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(764, 482)
        Me.TabPage2.TabIndex = 5
        Me.TabPage2.Text = "Terminals"
        Me.TabPage2.UseVisualStyleBackColor = true
        '
        'btnDeleteTerminalRestriction
        '
        Me.btnDeleteTerminalRestriction.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnDeleteTerminalRestriction.ButtonTheme = CustomControl.fsButton.Themes.Transparent
        Me.btnDeleteTerminalRestriction.Location = New System.Drawing.Point(635, 434)
        Me.btnDeleteTerminalRestriction.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnDeleteTerminalRestriction.Name = "btnDeleteTerminalRestriction"
        Me.btnDeleteTerminalRestriction.Size = New System.Drawing.Size(113, 37)
        Me.btnDeleteTerminalRestriction.TabIndex = 98
        Me.btnDeleteTerminalRestriction.Text = "Delete"
        Me.btnDeleteTerminalRestriction.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer))
        '
        'btnAddTerminalRestriction
        '
        Me.btnAddTerminalRestriction.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnAddTerminalRestriction.ButtonTheme = CustomControl.fsButton.Themes.Transparent
        Me.btnAddTerminalRestriction.Location = New System.Drawing.Point(516, 434)
        Me.btnAddTerminalRestriction.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnAddTerminalRestriction.Name = "btnAddTerminalRestriction"
        Me.btnAddTerminalRestriction.Size = New System.Drawing.Size(111, 37)
        Me.btnAddTerminalRestriction.TabIndex = 97
        Me.btnAddTerminalRestriction.Text = "Add New"
        Me.btnAddTerminalRestriction.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer))
        '
        'lstTerminalRestrictions
        '
        Me.lstTerminalRestrictions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.lstTerminalRestrictions.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lstTerminalRestrictions.FullRowSelect = true
        Me.lstTerminalRestrictions.Location = New System.Drawing.Point(13, 10)
        Me.lstTerminalRestrictions.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.lstTerminalRestrictions.MultiSelect = false
        Me.lstTerminalRestrictions.Name = "lstTerminalRestrictions"
        Me.lstTerminalRestrictions.Size = New System.Drawing.Size(734, 419)
        Me.lstTerminalRestrictions.TabIndex = 96
        Me.lstTerminalRestrictions.UseCompatibleStateImageBehavior = false
        Me.lstTerminalRestrictions.View = System.Windows.Forms.View.Details
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.btnDeleteRestriction)
        Me.TabPage5.Controls.Add(Me.btnAddNewRestriction)
        Me.TabPage5.Controls.Add(Me.lstRestrictions)
        Me.TabPage5.Location = New System.Drawing.Point(4, 27)
        Me.TabPage5.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(764, 482)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Times"
        Me.TabPage5.UseVisualStyleBackColor = true
        '
        'btnDeleteRestriction
        '
        Me.btnDeleteRestriction.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnDeleteRestriction.ButtonTheme = CustomControl.fsButton.Themes.Transparent
        Me.btnDeleteRestriction.Location = New System.Drawing.Point(633, 434)
        Me.btnDeleteRestriction.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnDeleteRestriction.Name = "btnDeleteRestriction"
        Me.btnDeleteRestriction.Size = New System.Drawing.Size(113, 37)
        Me.btnDeleteRestriction.TabIndex = 95
        Me.btnDeleteRestriction.Text = "Delete"
        Me.btnDeleteRestriction.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer))
        '
        'btnAddNewRestriction
        '
        Me.btnAddNewRestriction.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnAddNewRestriction.ButtonTheme = CustomControl.fsButton.Themes.Transparent
        Me.btnAddNewRestriction.Location = New System.Drawing.Point(515, 434)
        Me.btnAddNewRestriction.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnAddNewRestriction.Name = "btnAddNewRestriction"
        Me.btnAddNewRestriction.Size = New System.Drawing.Size(111, 37)
        Me.btnAddNewRestriction.TabIndex = 94
        Me.btnAddNewRestriction.Text = "Add New"
        Me.btnAddNewRestriction.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer))
        '
        'lstRestrictions
        '
        Me.lstRestrictions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.lstRestrictions.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lstRestrictions.FullRowSelect = true
        Me.lstRestrictions.Location = New System.Drawing.Point(12, 10)
        Me.lstRestrictions.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.lstRestrictions.MultiSelect = false
        Me.lstRestrictions.Name = "lstRestrictions"
        Me.lstRestrictions.Size = New System.Drawing.Size(734, 419)
        Me.lstRestrictions.TabIndex = 93
        Me.lstRestrictions.UseCompatibleStateImageBehavior = false
        Me.lstRestrictions.View = System.Windows.Forms.View.Details
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.btnDeleteDateRestriction)
        Me.TabPage4.Controls.Add(Me.btnAddNewDateRestriction)
        Me.TabPage4.Controls.Add(Me.lstDateRestrictions)
        Me.TabPage4.Location = New System.Drawing.Point(4, 27)
        Me.TabPage4.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(764, 482)
        Me.TabPage4.TabIndex = 6
        Me.TabPage4.Text = "Dates"
        Me.TabPage4.UseVisualStyleBackColor = true
        '
        'btnDeleteDateRestriction
        '
        Me.btnDeleteDateRestriction.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnDeleteDateRestriction.ButtonTheme = CustomControl.fsButton.Themes.Transparent
        Me.btnDeleteDateRestriction.Location = New System.Drawing.Point(633, 434)
        Me.btnDeleteDateRestriction.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnDeleteDateRestriction.Name = "btnDeleteDateRestriction"
        Me.btnDeleteDateRestriction.Size = New System.Drawing.Size(113, 36)
        Me.btnDeleteDateRestriction.TabIndex = 92
        Me.btnDeleteDateRestriction.Text = "Delete"
        Me.btnDeleteDateRestriction.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer))
        '
        'btnAddNewDateRestriction
        '
        Me.btnAddNewDateRestriction.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnAddNewDateRestriction.ButtonTheme = CustomControl.fsButton.Themes.Transparent
        Me.btnAddNewDateRestriction.Location = New System.Drawing.Point(515, 434)
        Me.btnAddNewDateRestriction.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnAddNewDateRestriction.Name = "btnAddNewDateRestriction"
        Me.btnAddNewDateRestriction.Size = New System.Drawing.Size(111, 36)
        Me.btnAddNewDateRestriction.TabIndex = 91
        Me.btnAddNewDateRestriction.Text = "Add New"
        Me.btnAddNewDateRestriction.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer))
        '
        'lstDateRestrictions
        '
        Me.lstDateRestrictions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.lstDateRestrictions.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lstDateRestrictions.FullRowSelect = true
        Me.lstDateRestrictions.Location = New System.Drawing.Point(12, 10)
        Me.lstDateRestrictions.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.lstDateRestrictions.MultiSelect = false
        Me.lstDateRestrictions.Name = "lstDateRestrictions"
        Me.lstDateRestrictions.Size = New System.Drawing.Size(734, 419)
        Me.lstDateRestrictions.TabIndex = 90
        Me.lstDateRestrictions.UseCompatibleStateImageBehavior = false
        Me.lstDateRestrictions.View = System.Windows.Forms.View.Details
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(153, 65)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = true
        Me.txtOffset.Size = New System.Drawing.Size(106, 24)
        Me.txtOffset.TabIndex = 92
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.Color.Transparent
        Me.Label15.Location = New System.Drawing.Point(37, 65)
        Me.Label15.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(109, 23)
        Me.Label15.TabIndex = 91
        Me.Label15.Text = "Offset:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmRearImages
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9!, 18!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = true
        Me.ClientSize = New System.Drawing.Size(800, 700)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label2)
        Me.KeyPreview = true
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "frmRearImages"
        Me.OKButtonVisible = true
        Me.Title = "Rear Images"
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.Controls.SetChildIndex(Me.Label15, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.TabControl1.ResumeLayout(false)
        Me.TabPage3.ResumeLayout(false)
        Me.TabPage3.PerformLayout
        Me.TabPage1.ResumeLayout(false)
        Me.TabPage2.ResumeLayout(false)
        Me.TabPage5.ResumeLayout(false)
        Me.TabPage4.ResumeLayout(false)
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub

    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents lstLines As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnEdit As CustomControl.fsButton
    Friend WithEvents btnMoveUp As CustomControl.fsButton
    Friend WithEvents btnMoveDown As CustomControl.fsButton
    Friend WithEvents btnDeleteDetail As CustomControl.fsButton
    Friend WithEvents btnAdd As CustomControl.fsButton
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents btnDeleteRestriction As CustomControl.fsButton
    Friend WithEvents btnAddNewRestriction As CustomControl.fsButton
    Friend WithEvents lstRestrictions As System.Windows.Forms.ListView
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents chkEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents btnDeleteTerminalRestriction As CustomControl.fsButton
    Friend WithEvents btnAddTerminalRestriction As CustomControl.fsButton
    Friend WithEvents lstTerminalRestrictions As System.Windows.Forms.ListView
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents btnDeleteDateRestriction As CustomControl.fsButton
    Friend WithEvents btnAddNewDateRestriction As CustomControl.fsButton
    Friend WithEvents lstDateRestrictions As System.Windows.Forms.ListView
    Friend WithEvents comShowType As CustomControl.ComboBoxEx
    Friend WithEvents Label4 As System.Windows.Forms.Label
End Class
