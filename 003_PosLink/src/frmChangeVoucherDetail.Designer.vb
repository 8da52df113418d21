<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChangeVoucherDetail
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
        Me.lblText = New System.Windows.Forms.Label()
        Me.txtText = New CustomControl.InputBox()
        Me.lblJustify = New System.Windows.Forms.Label()
        Me.comJustify = New CustomControl.ComboBoxEx()
        Me.chkBold = New System.Windows.Forms.CheckBox()
        Me.chkDblWidth = New System.Windows.Forms.CheckBox()
        Me.chkDblHeight = New System.Windows.Forms.CheckBox()
        Me.chkUnderLine = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'lblText
        '
        Me.lblText.Location = New System.Drawing.Point(12, 70)
        Me.lblText.Name = "lblText"
        Me.lblText.Size = New System.Drawing.Size(80, 22)
        Me.lblText.TabIndex = 99
        Me.lblText.Text = "Text:"
        Me.lblText.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtText
        '
        Me.txtText.Location = New System.Drawing.Point(98, 70)
        Me.txtText.Name = "txtText"
        Me.txtText.PopupType = CustomControl.InputBox.MaskOptions.Alphanumeric
        Me.txtText.Size = New System.Drawing.Size(373, 22)
        Me.txtText.TabIndex = 100
        '
        'lblJustify
        '
        Me.lblJustify.Location = New System.Drawing.Point(12, 104)
        Me.lblJustify.Name = "lblJustify"
        Me.lblJustify.Size = New System.Drawing.Size(80, 22)
        Me.lblJustify.TabIndex = 101
        Me.lblJustify.Text = "Alignment:"
        Me.lblJustify.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comJustify
        '
        Me.comJustify.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comJustify.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comJustify.Location = New System.Drawing.Point(98, 104)
        Me.comJustify.Name = "comJustify"
        Me.comJustify.Size = New System.Drawing.Size(160, 22)
        Me.comJustify.TabIndex = 102
        '
        'chkBold
        '
        Me.chkBold.AutoSize = True
        Me.chkBold.Location = New System.Drawing.Point(98, 140)
        Me.chkBold.Name = "chkBold"
        Me.chkBold.TabIndex = 103
        Me.chkBold.Text = "Bold"
        '
        'chkDblWidth
        '
        Me.chkDblWidth.AutoSize = True
        Me.chkDblWidth.Location = New System.Drawing.Point(268, 140)
        Me.chkDblWidth.Name = "chkDblWidth"
        Me.chkDblWidth.TabIndex = 104
        Me.chkDblWidth.Text = "Double Width"
        '
        'chkDblHeight
        '
        Me.chkDblHeight.AutoSize = True
        Me.chkDblHeight.Location = New System.Drawing.Point(98, 170)
        Me.chkDblHeight.Name = "chkDblHeight"
        Me.chkDblHeight.TabIndex = 105
        Me.chkDblHeight.Text = "Double Height"
        '
        'chkUnderLine
        '
        Me.chkUnderLine.AutoSize = True
        Me.chkUnderLine.Location = New System.Drawing.Point(268, 170)
        Me.chkUnderLine.Name = "chkUnderLine"
        Me.chkUnderLine.TabIndex = 106
        Me.chkUnderLine.Text = "Underline"
        '
        'frmChangeVoucherDetail
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(488, 260)
        Me.Controls.Add(Me.lblText)
        Me.Controls.Add(Me.txtText)
        Me.Controls.Add(Me.lblJustify)
        Me.Controls.Add(Me.comJustify)
        Me.Controls.Add(Me.chkBold)
        Me.Controls.Add(Me.chkDblWidth)
        Me.Controls.Add(Me.chkDblHeight)
        Me.Controls.Add(Me.chkUnderLine)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmChangeVoucherDetail"
        Me.OKButtonVisible = True
        Me.Title = "Change Voucher Detail"
        Me.Controls.SetChildIndex(Me.lblText, 0)
        Me.Controls.SetChildIndex(Me.txtText, 0)
        Me.Controls.SetChildIndex(Me.lblJustify, 0)
        Me.Controls.SetChildIndex(Me.comJustify, 0)
        Me.Controls.SetChildIndex(Me.chkBold, 0)
        Me.Controls.SetChildIndex(Me.chkDblWidth, 0)
        Me.Controls.SetChildIndex(Me.chkDblHeight, 0)
        Me.Controls.SetChildIndex(Me.chkUnderLine, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblText As System.Windows.Forms.Label
    Friend WithEvents txtText As CustomControl.InputBox
    Friend WithEvents lblJustify As System.Windows.Forms.Label
    Friend WithEvents comJustify As CustomControl.ComboBoxEx
    Friend WithEvents chkBold As System.Windows.Forms.CheckBox
    Friend WithEvents chkDblWidth As System.Windows.Forms.CheckBox
    Friend WithEvents chkDblHeight As System.Windows.Forms.CheckBox
    Friend WithEvents chkUnderLine As System.Windows.Forms.CheckBox
End Class
