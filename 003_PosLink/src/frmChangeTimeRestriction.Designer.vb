<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChangeTimeRestriction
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
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtEndTime = New CustomControl.InputBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtStartTime = New CustomControl.InputBox()
        Me.txtDescription = New CustomControl.InputBox()
        Me.SuspendLayout()
        '
        'lblDescription
        '
        Me.lblDescription.BackColor = System.Drawing.Color.Transparent
        Me.lblDescription.Location = New System.Drawing.Point(12, 87)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(89, 22)
        Me.lblDescription.TabIndex = 47
        Me.lblDescription.Text = "Description:"
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(257, 121)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(70, 22)
        Me.Label3.TabIndex = 102
        Me.Label3.Text = "End Time"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtEndTime
        '
        Me.txtEndTime.Location = New System.Drawing.Point(333, 121)
        Me.txtEndTime.Name = "txtEndTime"
        Me.txtEndTime.PopupType = CustomControl.InputBox.MaskOptions.TimeMask
        Me.txtEndTime.Size = New System.Drawing.Size(138, 22)
        Me.txtEndTime.TabIndex = 101
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(30, 121)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(71, 22)
        Me.Label4.TabIndex = 100
        Me.Label4.Text = "Start Time"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStartTime
        '
        Me.txtStartTime.Location = New System.Drawing.Point(106, 121)
        Me.txtStartTime.Name = "txtStartTime"
        Me.txtStartTime.PopupType = CustomControl.InputBox.MaskOptions.TimeMask
        Me.txtStartTime.Size = New System.Drawing.Size(138, 22)
        Me.txtStartTime.TabIndex = 99
        '
        'txtDescription
        '
        Me.txtDescription.Location = New System.Drawing.Point(106, 87)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.Alphanumeric
        Me.txtDescription.Size = New System.Drawing.Size(365, 22)
        Me.txtDescription.TabIndex = 105
        '
        'frmChangeTimeRestriction
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(488, 260)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtEndTime)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtStartTime)
        Me.Controls.Add(Me.lblDescription)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmChangeTimeRestriction"
        Me.OKButtonVisible = True
        Me.Title = "Change Time Restriction"
        Me.Controls.SetChildIndex(Me.lblDescription, 0)
        Me.Controls.SetChildIndex(Me.txtStartTime, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.txtEndTime, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtEndTime As CustomControl.InputBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtStartTime As CustomControl.InputBox
    Friend WithEvents txtDescription As CustomControl.InputBox
End Class
