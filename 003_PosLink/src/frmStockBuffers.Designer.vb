<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStockBuffers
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
        Me.btnaddRule = New CustomControl.fsButton
        Me.btnDeleteVariants = New CustomControl.fsButton
        Me.btnAddNewVariants = New CustomControl.fsButton
        Me.lstVariants = New System.Windows.Forms.ListView
        Me.SuspendLayout()
        '
        'btnaddRule
        '
        Me.btnaddRule.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnaddRule.BackColor = System.Drawing.Color.Transparent
        Me.btnaddRule.ButtonTheme = CustomControl.fsButton.Themes.fsButtonTheme4
        Me.btnaddRule.DisableClick = False
        Me.btnaddRule.ImagePosition = CustomControl.Theme.ImagePosition.ImageOnTheFarLeft
        Me.btnaddRule.Location = New System.Drawing.Point(-133, 397)
        Me.btnaddRule.Name = "btnaddRule"
        Me.btnaddRule.Size = New System.Drawing.Size(103, 33)
        Me.btnaddRule.TabIndex = 83
        Me.btnaddRule.Text = "Add Rule"
        Me.btnaddRule.TextPosition = CustomControl.Theme.TextAlignment.TextIsLeft
        Me.btnaddRule.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnDeleteVariants
        '
        Me.btnDeleteVariants.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteVariants.BackColor = System.Drawing.Color.Transparent
        Me.btnDeleteVariants.ButtonTheme = CustomControl.fsButton.Themes.fsButtonTheme4
        Me.btnDeleteVariants.DisableClick = False
        Me.btnDeleteVariants.Location = New System.Drawing.Point(706, 375)
        Me.btnDeleteVariants.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnDeleteVariants.Name = "btnDeleteVariants"
        Me.btnDeleteVariants.Size = New System.Drawing.Size(88, 30)
        Me.btnDeleteVariants.TabIndex = 94
        Me.btnDeleteVariants.Text = "Delete Plu"
        Me.btnDeleteVariants.TextPosition = CustomControl.Theme.TextAlignment.TextIsLeft
        Me.btnDeleteVariants.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnAddNewVariants
        '
        Me.btnAddNewVariants.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNewVariants.BackColor = System.Drawing.Color.Transparent
        Me.btnAddNewVariants.ButtonTheme = CustomControl.fsButton.Themes.fsButtonTheme4
        Me.btnAddNewVariants.DisableClick = False
        Me.btnAddNewVariants.Location = New System.Drawing.Point(614, 375)
        Me.btnAddNewVariants.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnAddNewVariants.Name = "btnAddNewVariants"
        Me.btnAddNewVariants.Size = New System.Drawing.Size(86, 30)
        Me.btnAddNewVariants.TabIndex = 93
        Me.btnAddNewVariants.Text = "Add Plu"
        Me.btnAddNewVariants.TextPosition = CustomControl.Theme.TextAlignment.TextIsLeft
        Me.btnAddNewVariants.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'lstVariants
        '
        Me.lstVariants.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstVariants.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstVariants.FullRowSelect = True
        Me.lstVariants.HideSelection = False
        Me.lstVariants.Location = New System.Drawing.Point(12, 41)
        Me.lstVariants.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lstVariants.MultiSelect = False
        Me.lstVariants.Name = "lstVariants"
        Me.lstVariants.Size = New System.Drawing.Size(782, 326)
        Me.lstVariants.TabIndex = 92
        Me.lstVariants.UseCompatibleStateImageBehavior = False
        Me.lstVariants.View = System.Windows.Forms.View.Details
        '
        'frmStockBuffers
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(806, 470)
        Me.Controls.Add(Me.btnDeleteVariants)
        Me.Controls.Add(Me.btnAddNewVariants)
        Me.Controls.Add(Me.lstVariants)
        Me.Controls.Add(Me.btnaddRule)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmStockBuffers"
        Me.OKButtonVisible = True
        Me.Title = "Stock Buffers"
        Me.Controls.SetChildIndex(Me.btnaddRule, 0)
        Me.Controls.SetChildIndex(Me.lstVariants, 0)
        Me.Controls.SetChildIndex(Me.btnAddNewVariants, 0)
        Me.Controls.SetChildIndex(Me.btnDeleteVariants, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnaddRule As CustomControl.fsButton
    Friend WithEvents btnDeleteVariants As CustomControl.fsButton
    Friend WithEvents btnAddNewVariants As CustomControl.fsButton
    Friend WithEvents lstVariants As System.Windows.Forms.ListView
End Class
