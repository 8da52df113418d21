<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUpSelling
    Inherits frmProgramBase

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
        Me.txtDescription = New CustomControl.InputBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.objTreeApplyTo = New CustomControl.TriStateTreeViewEx()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.objTreeShowItems = New CustomControl.TriStateTreeViewEx()
        Me.txtMaxToShow = New CustomControl.InputBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.chkChangeRule = New System.Windows.Forms.CheckBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.txtItemFontSize = New CustomControl.InputBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtTitleFontSize = New CustomControl.InputBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.btnDeleteRestriction = New CustomControl.fsButton()
        Me.btnAddNewRestriction = New CustomControl.fsButton()
        Me.lstRestrictions = New System.Windows.Forms.ListView()
        Me.txtSecondsToShow = New CustomControl.InputBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(25, 34)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(70, 19)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Rule No:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(100, 34)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(83, 21)
        Me.txtOffset.TabIndex = 76
        '
        'txtDescription
        '
        Me.txtDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDescription.Location = New System.Drawing.Point(100, 60)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.NoMask
        Me.txtDescription.Size = New System.Drawing.Size(585, 22)
        Me.txtDescription.TabIndex = 83
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Location = New System.Drawing.Point(9, 60)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(89, 20)
        Me.Label12.TabIndex = 82
        Me.Label12.Text = "Description:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'objTreeApplyTo
        '
        Me.objTreeApplyTo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.objTreeApplyTo.ColStartPosition = 100
        Me.objTreeApplyTo.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawText
        Me.objTreeApplyTo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.objTreeApplyTo.FullRowSelect = True
        Me.objTreeApplyTo.Location = New System.Drawing.Point(4, 30)
        Me.objTreeApplyTo.Name = "objTreeApplyTo"
        Me.objTreeApplyTo.Size = New System.Drawing.Size(376, 166)
        Me.objTreeApplyTo.TabIndex = 84
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(5, 5)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(87, 20)
        Me.Label2.TabIndex = 85
        Me.Label2.Text = "Applies To:"
        '
        'Label3
        '
        Me.Label3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(383, 5)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(93, 20)
        Me.Label3.TabIndex = 87
        Me.Label3.Text = "Show Items"
        '
        'objTreeShowItems
        '
        Me.objTreeShowItems.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.objTreeShowItems.ColStartPosition = 100
        Me.objTreeShowItems.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawText
        Me.objTreeShowItems.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.objTreeShowItems.FullRowSelect = True
        Me.objTreeShowItems.Location = New System.Drawing.Point(386, 30)
        Me.objTreeShowItems.Name = "objTreeShowItems"
        Me.objTreeShowItems.Size = New System.Drawing.Size(273, 166)
        Me.objTreeShowItems.TabIndex = 86
        '
        'txtMaxToShow
        '
        Me.txtMaxToShow.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtMaxToShow.Location = New System.Drawing.Point(185, 201)
        Me.txtMaxToShow.Name = "txtMaxToShow"
        Me.txtMaxToShow.PopupType = CustomControl.InputBox.MaskOptions.Amount_None
        Me.txtMaxToShow.Size = New System.Drawing.Size(110, 25)
        Me.txtMaxToShow.TabIndex = 89
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(5, 201)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(174, 25)
        Me.Label4.TabIndex = 88
        Me.Label4.Text = "Max Items To Show:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkChangeRule
        '
        Me.chkChangeRule.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkChangeRule.AutoSize = True
        Me.chkChangeRule.Location = New System.Drawing.Point(313, 202)
        Me.chkChangeRule.Name = "chkChangeRule"
        Me.chkChangeRule.Size = New System.Drawing.Size(248, 24)
        Me.chkChangeRule.TabIndex = 92
        Me.chkChangeRule.Text = "Applies When Change Is Given"
        Me.chkChangeRule.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl1.Location = New System.Drawing.Point(12, 88)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(673, 336)
        Me.TabControl1.TabIndex = 93
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.txtSecondsToShow)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.txtItemFontSize)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.txtTitleFontSize)
        Me.TabPage1.Controls.Add(Me.Label7)
        Me.TabPage1.Controls.Add(Me.objTreeShowItems)
        Me.TabPage1.Controls.Add(Me.chkChangeRule)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.objTreeApplyTo)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.txtMaxToShow)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Location = New System.Drawing.Point(4, 29)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(665, 303)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Rule"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'txtItemFontSize
        '
        Me.txtItemFontSize.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtItemFontSize.Location = New System.Drawing.Point(185, 263)
        Me.txtItemFontSize.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.txtItemFontSize.Name = "txtItemFontSize"
        Me.txtItemFontSize.PopupType = CustomControl.InputBox.MaskOptions.Amount_None
        Me.txtItemFontSize.Size = New System.Drawing.Size(110, 25)
        Me.txtItemFontSize.SwipeCardFilterEnabled = True
        Me.txtItemFontSize.TabIndex = 96
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Location = New System.Drawing.Point(19, 263)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(160, 25)
        Me.Label5.TabIndex = 95
        Me.Label5.Text = "Item Font Size:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtTitleFontSize
        '
        Me.txtTitleFontSize.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtTitleFontSize.Location = New System.Drawing.Point(185, 232)
        Me.txtTitleFontSize.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtTitleFontSize.Name = "txtTitleFontSize"
        Me.txtTitleFontSize.PopupType = CustomControl.InputBox.MaskOptions.Amount_None
        Me.txtTitleFontSize.Size = New System.Drawing.Size(110, 25)
        Me.txtTitleFontSize.TabIndex = 94
        '
        'Label7
        '
        Me.Label7.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(18, 232)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(160, 25)
        Me.Label7.TabIndex = 93
        Me.Label7.Text = "Title Font Size:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.btnDeleteRestriction)
        Me.TabPage2.Controls.Add(Me.btnAddNewRestriction)
        Me.TabPage2.Controls.Add(Me.lstRestrictions)
        Me.TabPage2.Location = New System.Drawing.Point(4, 29)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(666, 300)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Time Restriction"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'btnDeleteRestriction
        '
        Me.btnDeleteRestriction.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteRestriction.ButtonTheme = CustomControl.fsButton.Themes.Clear
        Me.btnDeleteRestriction.Location = New System.Drawing.Point(572, 261)
        Me.btnDeleteRestriction.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnDeleteRestriction.Name = "btnDeleteRestriction"
        Me.btnDeleteRestriction.Size = New System.Drawing.Size(88, 32)
        Me.btnDeleteRestriction.TabIndex = 89
        Me.btnDeleteRestriction.Text = "Delete"
        Me.btnDeleteRestriction.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnAddNewRestriction
        '
        Me.btnAddNewRestriction.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNewRestriction.ButtonTheme = CustomControl.fsButton.Themes.Clear
        Me.btnAddNewRestriction.Location = New System.Drawing.Point(480, 261)
        Me.btnAddNewRestriction.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnAddNewRestriction.Name = "btnAddNewRestriction"
        Me.btnAddNewRestriction.Size = New System.Drawing.Size(86, 32)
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
        Me.lstRestrictions.Location = New System.Drawing.Point(3, 5)
        Me.lstRestrictions.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lstRestrictions.MultiSelect = False
        Me.lstRestrictions.Name = "lstRestrictions"
        Me.lstRestrictions.Size = New System.Drawing.Size(657, 248)
        Me.lstRestrictions.TabIndex = 87
        Me.lstRestrictions.UseCompatibleStateImageBehavior = False
        Me.lstRestrictions.View = System.Windows.Forms.View.Details
        '
        'txtSecondsToShow
        '
        Me.txtSecondsToShow.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtSecondsToShow.Location = New System.Drawing.Point(479, 263)
        Me.txtSecondsToShow.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.txtSecondsToShow.Name = "txtSecondsToShow"
        Me.txtSecondsToShow.PopupType = CustomControl.InputBox.MaskOptions.Amount_None
        Me.txtSecondsToShow.Size = New System.Drawing.Size(110, 25)
        Me.txtSecondsToShow.SwipeCardFilterEnabled = True
        Me.txtSecondsToShow.TabIndex = 98
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(313, 263)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(160, 25)
        Me.Label1.TabIndex = 97
        Me.Label1.Text = "Show For (Sec):"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmUpSelling
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(697, 472)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmUpSelling"
        Me.OKButtonVisible = True
        Me.Title = "Up Selling"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label12, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents objTreeApplyTo As CustomControl.TriStateTreeViewEx
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents objTreeShowItems As CustomControl.TriStateTreeViewEx
    Friend WithEvents txtMaxToShow As CustomControl.InputBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents chkChangeRule As System.Windows.Forms.CheckBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents btnDeleteRestriction As CustomControl.fsButton
    Friend WithEvents btnAddNewRestriction As CustomControl.fsButton
    Friend WithEvents lstRestrictions As System.Windows.Forms.ListView
    Friend WithEvents txtTitleFontSize As CustomControl.InputBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtItemFontSize As CustomControl.InputBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtSecondsToShow As CustomControl.InputBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
