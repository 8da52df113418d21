<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChangeLoyaltyCardRange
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
        Me.lblCardFrom = New System.Windows.Forms.Label()
        Me.txtCardFrom = New CustomControl.InputBox()
        Me.lblCardTo = New System.Windows.Forms.Label()
        Me.txtCardTo = New CustomControl.InputBox()
        Me.SuspendLayout()
        '
        'lblCardFrom
        '
        Me.lblCardFrom.Location = New System.Drawing.Point(12, 66)
        Me.lblCardFrom.Name = "lblCardFrom"
        Me.lblCardFrom.Size = New System.Drawing.Size(94, 22)
        Me.lblCardFrom.TabIndex = 99
        Me.lblCardFrom.Text = "Card From:"
        Me.lblCardFrom.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCardFrom
        '
        Me.txtCardFrom.Location = New System.Drawing.Point(112, 66)
        Me.txtCardFrom.Name = "txtCardFrom"
        Me.txtCardFrom.PopupType = CustomControl.InputBox.MaskOptions.Numbers_Only
        Me.txtCardFrom.Size = New System.Drawing.Size(200, 22)
        Me.txtCardFrom.TabIndex = 100
        '
        'lblCardTo
        '
        Me.lblCardTo.Location = New System.Drawing.Point(12, 98)
        Me.lblCardTo.Name = "lblCardTo"
        Me.lblCardTo.Size = New System.Drawing.Size(94, 22)
        Me.lblCardTo.TabIndex = 101
        Me.lblCardTo.Text = "Card To:"
        Me.lblCardTo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCardTo
        '
        Me.txtCardTo.Location = New System.Drawing.Point(112, 98)
        Me.txtCardTo.Name = "txtCardTo"
        Me.txtCardTo.PopupType = CustomControl.InputBox.MaskOptions.Numbers_Only
        Me.txtCardTo.Size = New System.Drawing.Size(200, 22)
        Me.txtCardTo.TabIndex = 102
        '
        'frmChangeLoyaltyCardRange
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(419, 174)
        Me.Controls.Add(Me.lblCardFrom)
        Me.Controls.Add(Me.txtCardFrom)
        Me.Controls.Add(Me.lblCardTo)
        Me.Controls.Add(Me.txtCardTo)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmChangeLoyaltyCardRange"
        Me.OKButtonVisible = True
        Me.Title = "Change Loyalty Card Range"
        Me.Controls.SetChildIndex(Me.lblCardFrom, 0)
        Me.Controls.SetChildIndex(Me.txtCardFrom, 0)
        Me.Controls.SetChildIndex(Me.lblCardTo, 0)
        Me.Controls.SetChildIndex(Me.txtCardTo, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblCardFrom As System.Windows.Forms.Label
    Friend WithEvents txtCardFrom As CustomControl.InputBox
    Friend WithEvents lblCardTo As System.Windows.Forms.Label
    Friend WithEvents txtCardTo As CustomControl.InputBox
End Class
