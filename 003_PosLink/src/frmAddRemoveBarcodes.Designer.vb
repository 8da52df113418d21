<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAddRemoveBarcodes
    Inherits frmPopupBase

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
        Me.components = New System.ComponentModel.Container()
        Me.ListBoxExBarcodes = New CustomControl.ListBoxEx(Me.components)
        Me.SuspendLayout()
        '
        'ListBoxExBarcodes
        '
        Me.ListBoxExBarcodes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListBoxExBarcodes.BackColor = System.Drawing.SystemColors.Window
        Me.ListBoxExBarcodes.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ListBoxExBarcodes.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.ListBoxExBarcodes.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListBoxExBarcodes.FormattingEnabled = True
        Me.ListBoxExBarcodes.HilightForeColour = System.Drawing.Color.White
        Me.ListBoxExBarcodes.LinePadding = 0
        Me.ListBoxExBarcodes.Location = New System.Drawing.Point(12, 59)
        Me.ListBoxExBarcodes.MultiSelectMode = False
        Me.ListBoxExBarcodes.Name = "ListBoxExBarcodes"
        Me.ListBoxExBarcodes.SelectedItemData = Nothing
        Me.ListBoxExBarcodes.Size = New System.Drawing.Size(556, 315)
        Me.ListBoxExBarcodes.TabIndex = 9
        Me.ListBoxExBarcodes.ThemeColour = System.Drawing.Color.Empty
        '
        'frmAddRemoveBarcodes
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(583, 429)
        Me.Controls.Add(Me.ListBoxExBarcodes)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmAddRemoveBarcodes"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Title = "Add/Remove Barcodes"
        Me.WantAddNewButton = True
        Me.WantDeleteButton = True
        Me.Controls.SetChildIndex(Me.ListBoxExBarcodes, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ListBoxExBarcodes As CustomControl.ListBoxEx
End Class
