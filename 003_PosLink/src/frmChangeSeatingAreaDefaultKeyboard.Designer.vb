<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChangeSeatingAreaDefaultKeyboard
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
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.comKeyboard = New CustomControl.ComboBoxEx()
        Me.txtOffset = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'lblDescription
        '
        Me.lblDescription.BackColor = System.Drawing.Color.Transparent
        Me.lblDescription.Location = New System.Drawing.Point(12, 56)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(89, 22)
        Me.lblDescription.TabIndex = 47
        Me.lblDescription.Text = "Default No:"
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(12, 92)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(89, 22)
        Me.Label1.TabIndex = 48
        Me.Label1.Text = "Keyboard:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKeyboard
        '
        Me.comKeyboard.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKeyboard.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKeyboard.FormattingEnabled = True
        Me.comKeyboard.Location = New System.Drawing.Point(117, 92)
        Me.comKeyboard.Name = "comKeyboard"
        Me.comKeyboard.Size = New System.Drawing.Size(356, 22)
        Me.comKeyboard.TabIndex = 49
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(117, 57)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(83, 21)
        Me.txtOffset.TabIndex = 77
        '
        'frmChangeSeatingAreaDefaultKeyboard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(488, 183)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.comKeyboard)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblDescription)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmChangeSeatingAreaDefaultKeyboard"
        Me.OKButtonVisible = True
        Me.Title = "Change Default Keyboard"
        Me.Controls.SetChildIndex(Me.lblDescription, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.comKeyboard, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents comKeyboard As CustomControl.ComboBoxEx
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
End Class
