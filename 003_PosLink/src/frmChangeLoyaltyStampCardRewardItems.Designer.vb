<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChangeLoyaltyStampCardRewardItems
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
        Me.Label3 = New System.Windows.Forms.Label()
        Me.comAdjustments = New CustomControl.ComboBoxEx()
        Me.txtRewardPosition = New CustomControl.InputBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.SuspendLayout
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(22, 63)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(127, 22)
        Me.Label3.TabIndex = 151
        Me.Label3.Text = "Adjustment:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comAdjustments
        '
        Me.comAdjustments.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comAdjustments.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comAdjustments.FormattingEnabled = true
        Me.comAdjustments.Location = New System.Drawing.Point(155, 63)
        Me.comAdjustments.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comAdjustments.Name = "comAdjustments"
        Me.comAdjustments.Size = New System.Drawing.Size(258, 22)
        Me.comAdjustments.TabIndex = 150
        '
        'txtRewardPosition
        '
        Me.txtRewardPosition.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtRewardPosition.Location = New System.Drawing.Point(155, 37)
        Me.txtRewardPosition.Name = "txtRewardPosition"
        Me.txtRewardPosition.PopupType = CustomControl.InputBox.MaskOptions.ptINTEGER
        Me.txtRewardPosition.Size = New System.Drawing.Size(121, 22)
        Me.txtRewardPosition.TabIndex = 149
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Location = New System.Drawing.Point(22, 37)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(127, 22)
        Me.Label12.TabIndex = 148
        Me.Label12.Text = "Reward Position:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmChangeLoyaltyStampCardRewardItems
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7!, 15!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = true
        Me.ClientSize = New System.Drawing.Size(428, 165)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.comAdjustments)
        Me.Controls.Add(Me.txtRewardPosition)
        Me.Controls.Add(Me.Label12)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmChangeLoyaltyStampCardRewardItems"
        Me.OKButtonVisible = true
        Me.Title = "Change Loyalty Card Range"
        Me.Controls.SetChildIndex(Me.Label12, 0)
        Me.Controls.SetChildIndex(Me.txtRewardPosition, 0)
        Me.Controls.SetChildIndex(Me.comAdjustments, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents comAdjustments As CustomControl.ComboBoxEx
    Friend WithEvents txtRewardPosition As CustomControl.InputBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
End Class
