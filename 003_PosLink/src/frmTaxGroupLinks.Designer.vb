<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTaxGroupLinks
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
        Me.treeTaxGroupLinks = New CustomControl.TriStateTreeViewEx()
        Me.btnaddRule = New CustomControl.fsButton()
        Me.btnDeleteRule = New CustomControl.fsButton()
        Me.SuspendLayout()
        '
        'treeTaxGroupLinks
        '
        Me.treeTaxGroupLinks.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.treeTaxGroupLinks.ColStartPosition = 100
        Me.treeTaxGroupLinks.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawText
        Me.treeTaxGroupLinks.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.treeTaxGroupLinks.FullRowSelect = True
        Me.treeTaxGroupLinks.Location = New System.Drawing.Point(6, 36)
        Me.treeTaxGroupLinks.Name = "treeTaxGroupLinks"
        Me.treeTaxGroupLinks.Size = New System.Drawing.Size(585, 384)
        Me.treeTaxGroupLinks.TabIndex = 80
        '
        'btnaddRule
        '
        Me.btnaddRule.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnaddRule.BeepDisabled = False
        Me.btnaddRule.ButtonImage = Nothing
        Me.btnaddRule.ButtonTheme = CustomControl.fsButton.Themes.Silver
        Me.btnaddRule.ImagePosition = CustomControl.Theme.ImagePosition.Right
        Me.btnaddRule.IsButtonDown = False
        Me.btnaddRule.Location = New System.Drawing.Point(6, 427)
        Me.btnaddRule.Name = "btnaddRule"
        Me.btnaddRule.Size = New System.Drawing.Size(103, 33)
        Me.btnaddRule.StickyKey = False
        Me.btnaddRule.TabIndex = 83
        Me.btnaddRule.Text = "Add Rule"
        Me.btnaddRule.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnDeleteRule
        '
        Me.btnDeleteRule.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteRule.BeepDisabled = False
        Me.btnDeleteRule.ButtonImage = Nothing
        Me.btnDeleteRule.ButtonTheme = CustomControl.fsButton.Themes.Silver
        Me.btnDeleteRule.ImagePosition = CustomControl.Theme.ImagePosition.Right
        Me.btnDeleteRule.IsButtonDown = False
        Me.btnDeleteRule.Location = New System.Drawing.Point(115, 427)
        Me.btnDeleteRule.Name = "btnDeleteRule"
        Me.btnDeleteRule.Size = New System.Drawing.Size(103, 33)
        Me.btnDeleteRule.StickyKey = False
        Me.btnDeleteRule.TabIndex = 84
        Me.btnDeleteRule.Text = "Delete Rule"
        Me.btnDeleteRule.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'frmTaxGroupLinks
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(597, 470)
        Me.Controls.Add(Me.btnDeleteRule)
        Me.Controls.Add(Me.btnaddRule)
        Me.Controls.Add(Me.treeTaxGroupLinks)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmTaxGroupLinks"
        Me.OKButtonVisible = True
        Me.Title = "Tax Group Links"
        Me.Controls.SetChildIndex(Me.treeTaxGroupLinks, 0)
        Me.Controls.SetChildIndex(Me.btnaddRule, 0)
        Me.Controls.SetChildIndex(Me.btnDeleteRule, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents treeTaxGroupLinks As CustomControl.TriStateTreeViewEx
    Friend WithEvents btnaddRule As CustomControl.fsButton
    Friend WithEvents btnDeleteRule As CustomControl.fsButton
End Class
