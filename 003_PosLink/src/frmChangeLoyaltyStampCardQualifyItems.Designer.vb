<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChangeLoyaltyStampCardQualifyItems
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
        Me.comItemType = New CustomControl.ComboBoxEx()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.lstItems = New CustomControl.RoundedListview()
        Me.SuspendLayout
        '
        'comItemType
        '
        Me.comItemType.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.comItemType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comItemType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comItemType.FormattingEnabled = true
        Me.comItemType.Location = New System.Drawing.Point(87, 30)
        Me.comItemType.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comItemType.Name = "comItemType"
        Me.comItemType.Size = New System.Drawing.Size(454, 22)
        Me.comItemType.TabIndex = 100
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(15, 31)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(65, 19)
        Me.Label11.TabIndex = 99
        Me.Label11.Text = "Item Type:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lstItems
        '
        Me.lstItems.AllowHilightItem = true
        Me.lstItems.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right,System.Windows.Forms.AnchorStyles)
        Me.lstItems.BackColor = System.Drawing.Color.Transparent
        Me.lstItems.BackGroundColour = System.Drawing.Color.Black
        Me.lstItems.BeepDisabled = false
        Me.lstItems.ButtonTheme = CustomControl.fsButton.Themes.Theme_Grey
        Me.lstItems.CancelButtonText = "ESC"
        Me.lstItems.ClearBufferDelay = 3
        Me.lstItems.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lstItems.ForeColor = System.Drawing.Color.White
        Me.lstItems.HeaderHeight = 30
        Me.lstItems.HilightBackColour = System.Drawing.Color.White
        Me.lstItems.HilightForeColour = System.Drawing.Color.Black
        Me.lstItems.ItemPadding = 0
        Me.lstItems.Location = New System.Drawing.Point(12, 70)
        Me.lstItems.MultiSelectMode = false
        Me.lstItems.MultiToggleMode = false
        Me.lstItems.Name = "lstItems"
        Me.lstItems.NoRecordsText = ""
        Me.lstItems.OKButtonText = "OK"
        Me.lstItems.ResizeColNo = 0
        Me.lstItems.SearchCol = 2
        Me.lstItems.SelectedIndex = 0
        Me.lstItems.ShowOkCancelKeys = false
        Me.lstItems.ShowScrollKeys = true
        Me.lstItems.Size = New System.Drawing.Size(558, 295)
        Me.lstItems.TabIndex = 101
        Me.lstItems.Text = "RoundedListview1"
        Me.lstItems.TopIndex = CType(0,Long)
        Me.lstItems.UseFilteredSearch = false
        '
        'frmChangeLoyaltyStampCardQualifyItems
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7!, 15!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = true
        Me.ClientSize = New System.Drawing.Size(585, 437)
        Me.Controls.Add(Me.lstItems)
        Me.Controls.Add(Me.comItemType)
        Me.Controls.Add(Me.Label11)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmChangeLoyaltyStampCardQualifyItems"
        Me.OKButtonVisible = true
        Me.Title = "Change Loyalty Card Range"
        Me.Controls.SetChildIndex(Me.Label11, 0)
        Me.Controls.SetChildIndex(Me.comItemType, 0)
        Me.Controls.SetChildIndex(Me.lstItems, 0)
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents comItemType As CustomControl.ComboBoxEx
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents lstItems As CustomControl.RoundedListview
End Class
