<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChangeRearImageDetail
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
        Me.txtVoucherNo = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.comMedia = New CustomControl.ComboBoxEx()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtDuration = New CustomControl.InputBox()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'txtVoucherNo
        '
        Me.txtVoucherNo.AcceptsReturn = True
        Me.txtVoucherNo.Location = New System.Drawing.Point(145, 45)
        Me.txtVoucherNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtVoucherNo.Name = "txtVoucherNo"
        Me.txtVoucherNo.ReadOnly = True
        Me.txtVoucherNo.Size = New System.Drawing.Size(102, 21)
        Me.txtVoucherNo.TabIndex = 49
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(40, 45)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(94, 17)
        Me.Label2.TabIndex = 46
        Me.Label2.Text = "Offset:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comMedia
        '
        Me.comMedia.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comMedia.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comMedia.FormattingEnabled = True
        Me.comMedia.Location = New System.Drawing.Point(145, 84)
        Me.comMedia.Name = "comMedia"
        Me.comMedia.Size = New System.Drawing.Size(258, 22)
        Me.comMedia.TabIndex = 161
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(45, 83)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(89, 22)
        Me.Label3.TabIndex = 162
        Me.Label3.Text = "Media:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDuration
        '
        Me.txtDuration.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDuration.Location = New System.Drawing.Point(145, 112)
        Me.txtDuration.LookFeel = CustomControl.InputBox.enumLookAndFeel.normal
        Me.txtDuration.Name = "txtDuration"
        Me.txtDuration.PopupType = CustomControl.InputBox.MaskOptions.NumericWholeOnly
        Me.txtDuration.Size = New System.Drawing.Size(142, 22)
        Me.txtDuration.TabIndex = 164
        '
        'lblDescription
        '
        Me.lblDescription.BackColor = System.Drawing.Color.Transparent
        Me.lblDescription.Location = New System.Drawing.Point(51, 112)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(89, 22)
        Me.lblDescription.TabIndex = 163
        Me.lblDescription.Text = "Duration (sec):"
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmChangeRearImageDetail
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(575, 311)
        Me.Controls.Add(Me.txtDuration)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.comMedia)
        Me.Controls.Add(Me.txtVoucherNo)
        Me.Controls.Add(Me.Label2)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmChangeRearImageDetail"
        Me.OKButtonVisible = True
        Me.Title = "Change Voucher Details"
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtVoucherNo, 0)
        Me.Controls.SetChildIndex(Me.comMedia, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.lblDescription, 0)
        Me.Controls.SetChildIndex(Me.txtDuration, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtVoucherNo As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents comMedia As CustomControl.ComboBoxEx
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtDuration As CustomControl.InputBox
    Friend WithEvents lblDescription As System.Windows.Forms.Label
End Class
