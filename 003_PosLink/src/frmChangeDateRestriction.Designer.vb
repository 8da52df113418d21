<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChangeDateRestriction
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
        Me.chkEventEnabled = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtEndTime = New CustomControl.InputBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtStartTime = New CustomControl.InputBox()
        Me.SuspendLayout()
        '
        'chkEventEnabled
        '
        Me.chkEventEnabled.AutoSize = True
        Me.chkEventEnabled.Location = New System.Drawing.Point(15, 115)
        Me.chkEventEnabled.Name = "chkEventEnabled"
        Me.chkEventEnabled.Size = New System.Drawing.Size(105, 19)
        Me.chkEventEnabled.TabIndex = 104
        Me.chkEventEnabled.Text = "Event Enabled"
        Me.chkEventEnabled.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(244, 67)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(70, 22)
        Me.Label3.TabIndex = 102
        Me.Label3.Text = "To Date"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtEndTime
        '
        Me.txtEndTime.ISReadonly = True
        Me.txtEndTime.Location = New System.Drawing.Point(320, 67)
        Me.txtEndTime.Name = "txtEndTime"
        Me.txtEndTime.PopupType = CustomControl.InputBox.MaskOptions.Date
        Me.txtEndTime.Size = New System.Drawing.Size(138, 22)
        Me.txtEndTime.TabIndex = 101
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(17, 67)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(71, 22)
        Me.Label4.TabIndex = 100
        Me.Label4.Text = "From Date"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStartTime
        '
        Me.txtStartTime.ISReadonly = True
        Me.txtStartTime.Location = New System.Drawing.Point(93, 67)
        Me.txtStartTime.Name = "txtStartTime"
        Me.txtStartTime.PopupType = CustomControl.InputBox.MaskOptions.Date
        Me.txtStartTime.Size = New System.Drawing.Size(138, 22)
        Me.txtStartTime.TabIndex = 99
        '
        'frmChangeDateRestriction
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(488, 190)
        Me.Controls.Add(Me.chkEventEnabled)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtEndTime)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtStartTime)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmChangeDateRestriction"
        Me.OKButtonVisible = True
        Me.Title = "Change Date Restriction"
        Me.Controls.SetChildIndex(Me.txtStartTime, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.txtEndTime, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.chkEventEnabled, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkEventEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtEndTime As CustomControl.InputBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtStartTime As CustomControl.InputBox
End Class
