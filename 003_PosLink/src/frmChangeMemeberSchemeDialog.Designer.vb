<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChangeMemeberSchemeDialog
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
        Me.comAdjustment = New CustomControl.ComboBoxEx()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtSchemeNo = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.SuspendLayout
        '
        'comAdjustment
        '
        Me.comAdjustment.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comAdjustment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comAdjustment.FormattingEnabled = true
        Me.comAdjustment.Location = New System.Drawing.Point(145, 80)
        Me.comAdjustment.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comAdjustment.Name = "comAdjustment"
        Me.comAdjustment.Size = New System.Drawing.Size(469, 22)
        Me.comAdjustment.TabIndex = 51
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(16, 80)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(119, 22)
        Me.Label3.TabIndex = 50
        Me.Label3.Text = "Adjustment:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSchemeNo
        '
        Me.txtSchemeNo.AcceptsReturn = true
        Me.txtSchemeNo.Location = New System.Drawing.Point(145, 46)
        Me.txtSchemeNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtSchemeNo.Name = "txtSchemeNo"
        Me.txtSchemeNo.ReadOnly = true
        Me.txtSchemeNo.Size = New System.Drawing.Size(102, 21)
        Me.txtSchemeNo.TabIndex = 49
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(12, 46)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(122, 17)
        Me.Label2.TabIndex = 46
        Me.Label2.Text = "Scheme No:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmChangeMemeberSchemeDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7!, 15!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = true
        Me.ClientSize = New System.Drawing.Size(629, 171)
        Me.Controls.Add(Me.comAdjustment)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtSchemeNo)
        Me.Controls.Add(Me.Label2)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmChangeMemeberSchemeDialog"
        Me.OKButtonVisible = true
        Me.Title = "Change Group Button"
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtSchemeNo, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.comAdjustment, 0)
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents comAdjustment As CustomControl.ComboBoxEx
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtSchemeNo As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
