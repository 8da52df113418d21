Imports PosLink
Namespace Global.PosLink
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMembershipSchemes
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
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtOffset = New System.Windows.Forms.TextBox
        Me.txtDescription = New CustomControl.InputBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.lstMemberDiscounts = New System.Windows.Forms.ListView
        Me.Col1Offset = New System.Windows.Forms.ColumnHeader
        Me.Col2Description = New System.Windows.Forms.ColumnHeader
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.btnDeleteDetail = New CustomControl.fsButton
        Me.btnMoveDown = New CustomControl.fsButton
        Me.btnMoveUp = New CustomControl.fsButton
        Me.btnEdit = New CustomControl.fsButton
        Me.btnAdd = New CustomControl.fsButton
        Me.txtschemeCode = New CustomControl.InputBox
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(38, 31)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(111, 22)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Scheme No:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(154, 31)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(75, 21)
        Me.txtOffset.TabIndex = 76
        '
        'txtDescription
        '
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.ClearIsBackSpace = False
        Me.txtDescription.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDescription.Location = New System.Drawing.Point(154, 57)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.ModernWithRoundButtons
        Me.txtDescription.MaxLength = 40
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumericCaps
        Me.txtDescription.Size = New System.Drawing.Size(350, 22)
        Me.txtDescription.TabIndex = 78
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(38, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(110, 23)
        Me.Label2.TabIndex = 77
        Me.Label2.Text = "Description:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(38, 83)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(110, 23)
        Me.Label7.TabIndex = 87
        Me.Label7.Text = "Scheme id:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lstMemberDiscounts
        '
        Me.lstMemberDiscounts.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lstMemberDiscounts.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Col1Offset, Me.Col2Description})
        Me.lstMemberDiscounts.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstMemberDiscounts.FullRowSelect = True
        Me.lstMemberDiscounts.HideSelection = False
        Me.lstMemberDiscounts.Location = New System.Drawing.Point(3, 5)
        Me.lstMemberDiscounts.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lstMemberDiscounts.MultiSelect = False
        Me.lstMemberDiscounts.Name = "lstMemberDiscounts"
        Me.lstMemberDiscounts.Size = New System.Drawing.Size(731, 229)
        Me.lstMemberDiscounts.TabIndex = 164
        Me.lstMemberDiscounts.UseCompatibleStateImageBehavior = False
        Me.lstMemberDiscounts.View = System.Windows.Forms.View.Details
        '
        'Col1Offset
        '
        Me.Col1Offset.Text = "Adjustment"
        Me.Col1Offset.Width = 140
        '
        'Col2Description
        '
        Me.Col2Description.Text = "Description"
        Me.Col2Description.Width = 559
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Location = New System.Drawing.Point(15, 130)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(748, 302)
        Me.TabControl1.TabIndex = 165
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.btnDeleteDetail)
        Me.TabPage1.Controls.Add(Me.btnMoveDown)
        Me.TabPage1.Controls.Add(Me.btnMoveUp)
        Me.TabPage1.Controls.Add(Me.btnEdit)
        Me.TabPage1.Controls.Add(Me.btnAdd)
        Me.TabPage1.Controls.Add(Me.lstMemberDiscounts)
        Me.TabPage1.Location = New System.Drawing.Point(4, 24)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(740, 274)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Member Discounts"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'btnDeleteDetail
        '
        Me.btnDeleteDetail.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteDetail.BackColor = System.Drawing.Color.Transparent
        Me.btnDeleteDetail.ButtonTheme = CustomControl.fsButton.Themes.Modern
        Me.btnDeleteDetail.Location = New System.Drawing.Point(649, 238)
        Me.btnDeleteDetail.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnDeleteDetail.Name = "btnDeleteDetail"
        Me.btnDeleteDetail.Size = New System.Drawing.Size(85, 29)
        Me.btnDeleteDetail.TabIndex = 176
        Me.btnDeleteDetail.Text = "Delete"
        Me.btnDeleteDetail.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnMoveDown
        '
        Me.btnMoveDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnMoveDown.BackColor = System.Drawing.Color.Transparent
        Me.btnMoveDown.ButtonTheme = CustomControl.fsButton.Themes.Modern
        Me.btnMoveDown.Location = New System.Drawing.Point(95, 238)
        Me.btnMoveDown.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnMoveDown.Name = "btnMoveDown"
        Me.btnMoveDown.Size = New System.Drawing.Size(85, 29)
        Me.btnMoveDown.TabIndex = 174
        Me.btnMoveDown.Text = "Move Down"
        Me.btnMoveDown.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnMoveUp
        '
        Me.btnMoveUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnMoveUp.BackColor = System.Drawing.Color.Transparent
        Me.btnMoveUp.ButtonTheme = CustomControl.fsButton.Themes.Modern
        Me.btnMoveUp.Location = New System.Drawing.Point(4, 238)
        Me.btnMoveUp.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnMoveUp.Name = "btnMoveUp"
        Me.btnMoveUp.Size = New System.Drawing.Size(85, 29)
        Me.btnMoveUp.TabIndex = 175
        Me.btnMoveUp.Text = "Move Up"
        Me.btnMoveUp.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnEdit
        '
        Me.btnEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEdit.BackColor = System.Drawing.Color.Transparent
        Me.btnEdit.ButtonTheme = CustomControl.fsButton.Themes.Modern
        Me.btnEdit.Location = New System.Drawing.Point(556, 238)
        Me.btnEdit.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.Size = New System.Drawing.Size(85, 31)
        Me.btnEdit.TabIndex = 173
        Me.btnEdit.Text = "Edit"
        Me.btnEdit.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnAdd
        '
        Me.btnAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAdd.BackColor = System.Drawing.Color.Transparent
        Me.btnAdd.ButtonTheme = CustomControl.fsButton.Themes.Modern
        Me.btnAdd.Location = New System.Drawing.Point(464, 238)
        Me.btnAdd.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(85, 31)
        Me.btnAdd.TabIndex = 169
        Me.btnAdd.Text = "Add New"
        Me.btnAdd.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'txtschemeCode
        '
        Me.txtschemeCode.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtschemeCode.ClearIsBackSpace = False
        Me.txtschemeCode.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtschemeCode.Location = New System.Drawing.Point(154, 85)
        Me.txtschemeCode.LookFeel = CustomControl.InputBox.enumLookAndFeel.ModernWithRoundButtons
        Me.txtschemeCode.MaxLength = 40
        Me.txtschemeCode.Name = "txtschemeCode"
        Me.txtschemeCode.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumericCaps
        Me.txtschemeCode.Size = New System.Drawing.Size(246, 22)
        Me.txtschemeCode.TabIndex = 166
        '
        'frmMembershipSchemes
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(775, 500)
        Me.Controls.Add(Me.txtschemeCode)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmMembershipSchemes"
        Me.OKButtonVisible = True
        Me.Title = "Membership Schemes"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.Label7, 0)
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.Controls.SetChildIndex(Me.txtschemeCode, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lstMemberDiscounts As System.Windows.Forms.ListView
    Friend WithEvents Col1Offset As System.Windows.Forms.ColumnHeader
    Friend WithEvents Col2Description As System.Windows.Forms.ColumnHeader
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents btnAdd As CustomControl.fsButton
    Friend WithEvents btnEdit As CustomControl.fsButton
    Friend WithEvents txtschemeCode As CustomControl.InputBox
    Friend WithEvents btnMoveDown As CustomControl.fsButton
    Friend WithEvents btnMoveUp As CustomControl.fsButton
    Friend WithEvents btnDeleteDetail As CustomControl.fsButton
End Class
End Namespace
