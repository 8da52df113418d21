<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPromptGroups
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
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtOffset = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtDescription = New CustomControl.InputBox()
        Me.btnEdit = New CustomControl.fsButton()
        Me.btnMoveUp = New CustomControl.fsButton()
        Me.btnMoveDown = New CustomControl.fsButton()
        Me.btnDeleteDetail = New CustomControl.fsButton()
        Me.btnAdd = New CustomControl.fsButton()
        Me.lstWatches = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.txtPrompt = New CustomControl.InputBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.FlagsControl1 = New CustomControl.FlagsControl()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.btnDeleteRestriction = New CustomControl.fsButton()
        Me.btnAddNewRestriction = New CustomControl.fsButton()
        Me.lstRestrictions = New System.Windows.Forms.ListView()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(34, 42)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(155, 23)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Prompt Group No:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(203, 42)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(106, 24)
        Me.txtOffset.TabIndex = 76
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(34, 71)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(155, 26)
        Me.Label2.TabIndex = 82
        Me.Label2.Text = "Description:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDescription
        '
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.Location = New System.Drawing.Point(203, 71)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtDescription.Margin = New System.Windows.Forms.Padding(4)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtDescription.Size = New System.Drawing.Size(532, 26)
        Me.txtDescription.TabIndex = 103
        '
        'btnEdit
        '
        Me.btnEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEdit.ButtonTheme = CustomControl.fsButton.Themes.Mint
        Me.btnEdit.Location = New System.Drawing.Point(400, 387)
        Me.btnEdit.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.Size = New System.Drawing.Size(109, 35)
        Me.btnEdit.TabIndex = 109
        Me.btnEdit.Text = "Edit"
        Me.btnEdit.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnMoveUp
        '
        Me.btnMoveUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnMoveUp.ButtonTheme = CustomControl.fsButton.Themes.Mint
        Me.btnMoveUp.Location = New System.Drawing.Point(9, 389)
        Me.btnMoveUp.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnMoveUp.Name = "btnMoveUp"
        Me.btnMoveUp.Size = New System.Drawing.Size(109, 35)
        Me.btnMoveUp.TabIndex = 108
        Me.btnMoveUp.Text = "Move Up"
        Me.btnMoveUp.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnMoveDown
        '
        Me.btnMoveDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnMoveDown.ButtonTheme = CustomControl.fsButton.Themes.Mint
        Me.btnMoveDown.Location = New System.Drawing.Point(126, 388)
        Me.btnMoveDown.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnMoveDown.Name = "btnMoveDown"
        Me.btnMoveDown.Size = New System.Drawing.Size(109, 35)
        Me.btnMoveDown.TabIndex = 106
        Me.btnMoveDown.Text = "Move Down"
        Me.btnMoveDown.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnDeleteDetail
        '
        Me.btnDeleteDetail.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteDetail.ButtonTheme = CustomControl.fsButton.Themes.Mint
        Me.btnDeleteDetail.Location = New System.Drawing.Point(634, 388)
        Me.btnDeleteDetail.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnDeleteDetail.Name = "btnDeleteDetail"
        Me.btnDeleteDetail.Size = New System.Drawing.Size(109, 35)
        Me.btnDeleteDetail.TabIndex = 107
        Me.btnDeleteDetail.Text = "Delete"
        Me.btnDeleteDetail.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnAdd
        '
        Me.btnAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAdd.ButtonTheme = CustomControl.fsButton.Themes.Mint
        Me.btnAdd.Location = New System.Drawing.Point(517, 388)
        Me.btnAdd.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(109, 35)
        Me.btnAdd.TabIndex = 105
        Me.btnAdd.Text = "Add New"
        Me.btnAdd.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'lstWatches
        '
        Me.lstWatches.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstWatches.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
        Me.lstWatches.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstWatches.FullRowSelect = True
        Me.lstWatches.Location = New System.Drawing.Point(10, 6)
        Me.lstWatches.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.lstWatches.MultiSelect = False
        Me.lstWatches.Name = "lstWatches"
        Me.lstWatches.Size = New System.Drawing.Size(732, 375)
        Me.lstWatches.TabIndex = 104
        Me.lstWatches.UseCompatibleStateImageBehavior = False
        Me.lstWatches.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Button Text"
        Me.ColumnHeader1.Width = 255
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Button Type"
        Me.ColumnHeader2.Width = 140
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Offset"
        Me.ColumnHeader3.Width = 150
        '
        'txtPrompt
        '
        Me.txtPrompt.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPrompt.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtPrompt.Location = New System.Drawing.Point(203, 102)
        Me.txtPrompt.LookFeel = CustomControl.InputBox.enumLookAndFeel.Standard
        Me.txtPrompt.Margin = New System.Windows.Forms.Padding(4)
        Me.txtPrompt.Name = "txtPrompt"
        Me.txtPrompt.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtPrompt.Size = New System.Drawing.Size(578, 26)
        Me.txtPrompt.TabIndex = 111
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(34, 102)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(155, 26)
        Me.Label3.TabIndex = 110
        Me.Label3.Text = "Prompt:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(21, 148)
        Me.TabControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(761, 479)
        Me.TabControl1.TabIndex = 112
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.lstWatches)
        Me.TabPage1.Controls.Add(Me.btnAdd)
        Me.TabPage1.Controls.Add(Me.btnDeleteDetail)
        Me.TabPage1.Controls.Add(Me.btnEdit)
        Me.TabPage1.Controls.Add(Me.btnMoveDown)
        Me.TabPage1.Controls.Add(Me.btnMoveUp)
        Me.TabPage1.Location = New System.Drawing.Point(4, 27)
        Me.TabPage1.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(4)
        Me.TabPage1.Size = New System.Drawing.Size(753, 448)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Prompts"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.FlagsControl1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 27)
        Me.TabPage2.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(4)
        Me.TabPage2.Size = New System.Drawing.Size(753, 448)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Flags"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'FlagsControl1
        '
        Me.FlagsControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlagsControl1.Flag = CType(0, Long)
        Me.FlagsControl1.Location = New System.Drawing.Point(13, 10)
        Me.FlagsControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.FlagsControl1.Name = "FlagsControl1"
        Me.FlagsControl1.SingleColMode = False
        Me.FlagsControl1.Size = New System.Drawing.Size(706, 460)
        Me.FlagsControl1.TabIndex = 0
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.btnDeleteRestriction)
        Me.TabPage3.Controls.Add(Me.btnAddNewRestriction)
        Me.TabPage3.Controls.Add(Me.lstRestrictions)
        Me.TabPage3.Location = New System.Drawing.Point(4, 27)
        Me.TabPage3.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(753, 448)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Time Restrictions"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'btnDeleteRestriction
        '
        Me.btnDeleteRestriction.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteRestriction.ButtonTheme = CustomControl.fsButton.Themes.Mint
        Me.btnDeleteRestriction.Location = New System.Drawing.Point(633, 400)
        Me.btnDeleteRestriction.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnDeleteRestriction.Name = "btnDeleteRestriction"
        Me.btnDeleteRestriction.Size = New System.Drawing.Size(113, 35)
        Me.btnDeleteRestriction.TabIndex = 89
        Me.btnDeleteRestriction.Text = "Delete"
        Me.btnDeleteRestriction.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnAddNewRestriction
        '
        Me.btnAddNewRestriction.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNewRestriction.ButtonTheme = CustomControl.fsButton.Themes.Mint
        Me.btnAddNewRestriction.Location = New System.Drawing.Point(515, 400)
        Me.btnAddNewRestriction.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnAddNewRestriction.Name = "btnAddNewRestriction"
        Me.btnAddNewRestriction.Size = New System.Drawing.Size(111, 35)
        Me.btnAddNewRestriction.TabIndex = 88
        Me.btnAddNewRestriction.Text = "Add New"
        Me.btnAddNewRestriction.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'lstRestrictions
        '
        Me.lstRestrictions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstRestrictions.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstRestrictions.FullRowSelect = True
        Me.lstRestrictions.Location = New System.Drawing.Point(5, 6)
        Me.lstRestrictions.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.lstRestrictions.MultiSelect = False
        Me.lstRestrictions.Name = "lstRestrictions"
        Me.lstRestrictions.Size = New System.Drawing.Size(741, 386)
        Me.lstRestrictions.TabIndex = 87
        Me.lstRestrictions.UseCompatibleStateImageBehavior = False
        Me.lstRestrictions.View = System.Windows.Forms.View.Details
        '
        'frmPromptGroups
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(800, 700)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.txtPrompt)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "frmPromptGroups"
        Me.OKButtonVisible = True
        Me.Title = "Prompt Groups"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.txtPrompt, 0)
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents btnEdit As CustomControl.fsButton
    Friend WithEvents btnMoveUp As CustomControl.fsButton
    Friend WithEvents btnMoveDown As CustomControl.fsButton
    Friend WithEvents btnDeleteDetail As CustomControl.fsButton
    Friend WithEvents btnAdd As CustomControl.fsButton
    Friend WithEvents lstWatches As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents txtPrompt As CustomControl.InputBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents FlagsControl1 As CustomControl.FlagsControl
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents btnDeleteRestriction As CustomControl.fsButton
    Friend WithEvents btnAddNewRestriction As CustomControl.fsButton
    Friend WithEvents lstRestrictions As System.Windows.Forms.ListView

End Class
