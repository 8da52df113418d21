Imports PosLink
Namespace Global.PosLink
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChangePrinterTextDetail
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
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtDescription = New CustomControl.InputBox()
        Me.chkDBLHeight = New System.Windows.Forms.CheckBox()
        Me.chkDBLWidth = New System.Windows.Forms.CheckBox()
        Me.chkBold = New System.Windows.Forms.CheckBox()
        Me.comAlignment = New CustomControl.ComboBoxEx()
        Me.Label3 = New System.Windows.Forms.Label()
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
        Me.Label2.Text = "Type:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Location = New System.Drawing.Point(45, 80)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(89, 22)
        Me.Label12.TabIndex = 47
        Me.Label12.Text = "Text:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDescription
        '
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.ClearIsBackSpace = False
        Me.txtDescription.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDescription.Location = New System.Drawing.Point(145, 80)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.Keypad
        Me.txtDescription.MaxLength = 100
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtDescription.Size = New System.Drawing.Size(258, 22)
        Me.txtDescription.TabIndex = 103
        '
        'chkDBLHeight
        '
        Me.chkDBLHeight.AutoSize = True
        Me.chkDBLHeight.Location = New System.Drawing.Point(145, 169)
        Me.chkDBLHeight.Name = "chkDBLHeight"
        Me.chkDBLHeight.Size = New System.Drawing.Size(105, 19)
        Me.chkDBLHeight.TabIndex = 158
        Me.chkDBLHeight.Text = "Double Height"
        Me.chkDBLHeight.UseVisualStyleBackColor = True
        '
        'chkDBLWidth
        '
        Me.chkDBLWidth.AutoSize = True
        Me.chkDBLWidth.Location = New System.Drawing.Point(145, 144)
        Me.chkDBLWidth.Name = "chkDBLWidth"
        Me.chkDBLWidth.Size = New System.Drawing.Size(100, 19)
        Me.chkDBLWidth.TabIndex = 159
        Me.chkDBLWidth.Text = "Double Width"
        Me.chkDBLWidth.UseVisualStyleBackColor = True
        '
        'chkBold
        '
        Me.chkBold.AutoSize = True
        Me.chkBold.Location = New System.Drawing.Point(145, 119)
        Me.chkBold.Name = "chkBold"
        Me.chkBold.Size = New System.Drawing.Size(51, 19)
        Me.chkBold.TabIndex = 160
        Me.chkBold.Text = "Bold"
        Me.chkBold.UseVisualStyleBackColor = True
        '
        'comAlignment
        '
        Me.comAlignment.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comAlignment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comAlignment.FormattingEnabled = True
        Me.comAlignment.Location = New System.Drawing.Point(145, 194)
        Me.comAlignment.Name = "comAlignment"
        Me.comAlignment.Size = New System.Drawing.Size(258, 22)
        Me.comAlignment.TabIndex = 161
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(45, 193)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(89, 22)
        Me.Label3.TabIndex = 162
        Me.Label3.Text = "Alignment:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmChangePrinterTextDetail
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(575, 311)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.comAlignment)
        Me.Controls.Add(Me.chkBold)
        Me.Controls.Add(Me.chkDBLWidth)
        Me.Controls.Add(Me.chkDBLHeight)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.txtVoucherNo)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label12)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmChangePrinterTextDetail"
        Me.OKButtonVisible = True
        Me.Title = "Change Printer Text Details"
        Me.Controls.SetChildIndex(Me.Label12, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtVoucherNo, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.chkDBLHeight, 0)
        Me.Controls.SetChildIndex(Me.chkDBLWidth, 0)
        Me.Controls.SetChildIndex(Me.chkBold, 0)
        Me.Controls.SetChildIndex(Me.comAlignment, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtVoucherNo As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents chkDBLHeight As System.Windows.Forms.CheckBox
    Friend WithEvents chkDBLWidth As System.Windows.Forms.CheckBox
    Friend WithEvents chkBold As System.Windows.Forms.CheckBox
    Friend WithEvents comAlignment As CustomControl.ComboBoxEx
    Friend WithEvents Label3 As System.Windows.Forms.Label
End Class
End Namespace
