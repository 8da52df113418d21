<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChangeLoyaltySchemeStamp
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
        Me.comStampCard = New CustomControl.ComboBoxEx()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.SuspendLayout
        '
        'comStampCard
        '
        Me.comStampCard.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.comStampCard.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comStampCard.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comStampCard.FormattingEnabled = true
        Me.comStampCard.Location = New System.Drawing.Point(112, 75)
        Me.comStampCard.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comStampCard.Name = "comStampCard"
        Me.comStampCard.Size = New System.Drawing.Size(292, 22)
        Me.comStampCard.TabIndex = 102
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(12, 76)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(94, 19)
        Me.Label11.TabIndex = 101
        Me.Label11.Text = "Stamp Card:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmChangeLoyaltySchemeStamp
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7!, 15!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = true
        Me.ClientSize = New System.Drawing.Size(419, 174)
        Me.Controls.Add(Me.comStampCard)
        Me.Controls.Add(Me.Label11)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmChangeLoyaltySchemeStamp"
        Me.OKButtonVisible = true
        Me.Title = "Change Loyalty Card Range"
        Me.Controls.SetChildIndex(Me.Label11, 0)
        Me.Controls.SetChildIndex(Me.comStampCard, 0)
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents comStampCard As CustomControl.ComboBoxEx
    Friend WithEvents Label11 As System.Windows.Forms.Label
End Class
