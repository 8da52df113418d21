<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChangeTillRestriction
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.comTerminal = New CustomControl.ComboBoxEx()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(41, 78)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(59, 15)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Terminal:"
        '
        'comTerminal
        '
        Me.comTerminal.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTerminal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTerminal.FormattingEnabled = True
        Me.comTerminal.Location = New System.Drawing.Point(106, 75)
        Me.comTerminal.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comTerminal.Name = "comTerminal"
        Me.comTerminal.Size = New System.Drawing.Size(318, 22)
        Me.comTerminal.TabIndex = 117
        '
        'frmChangeTillRestriction
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(488, 182)
        Me.Controls.Add(Me.comTerminal)
        Me.Controls.Add(Me.Label1)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmChangeTillRestriction"
        Me.OKButtonVisible = True
        Me.Title = "Change Time Restriction"
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.comTerminal, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents comTerminal As CustomControl.ComboBoxEx
End Class
