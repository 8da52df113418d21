<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChangePresetItemsDetail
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
        Me.txtVoucherNo = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtDescription = New CustomControl.InputBox()
        Me.txtValue1 = New CustomControl.InputBox()
        Me.lblValue1 = New System.Windows.Forms.Label()
        Me.txtValue2 = New CustomControl.InputBox()
        Me.lblValue2 = New System.Windows.Forms.Label()
        Me.comValue1 = New CustomControl.ComboBoxEx()
        Me.SuspendLayout()
        '
        'txtVoucherNo
        '
        Me.txtVoucherNo.AcceptsReturn = True
        Me.txtVoucherNo.Location = New System.Drawing.Point(272, 54)
        Me.txtVoucherNo.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.txtVoucherNo.Name = "txtVoucherNo"
        Me.txtVoucherNo.ReadOnly = True
        Me.txtVoucherNo.Size = New System.Drawing.Size(130, 24)
        Me.txtVoucherNo.TabIndex = 49
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(79, 54)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(179, 20)
        Me.Label2.TabIndex = 46
        Me.Label2.Text = "Type:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Location = New System.Drawing.Point(41, 96)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(217, 26)
        Me.Label12.TabIndex = 47
        Me.Label12.Text = "Text:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDescription
        '
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.Location = New System.Drawing.Point(272, 96)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.Office2007
        Me.txtDescription.Margin = New System.Windows.Forms.Padding(4)
        Me.txtDescription.MaxLength = 47
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.Alphanumeric
        Me.txtDescription.Size = New System.Drawing.Size(332, 26)
        Me.txtDescription.TabIndex = 103
        '
        'txtValue1
        '
        Me.txtValue1.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtValue1.Location = New System.Drawing.Point(272, 130)
        Me.txtValue1.LookFeel = CustomControl.InputBox.enumLookAndFeel.Office2007
        Me.txtValue1.Margin = New System.Windows.Forms.Padding(4)
        Me.txtValue1.MaxLength = 47
        Me.txtValue1.Name = "txtValue1"
        Me.txtValue1.PopupType = CustomControl.InputBox.MaskOptions.Alphanumeric
        Me.txtValue1.Size = New System.Drawing.Size(332, 26)
        Me.txtValue1.TabIndex = 105
        '
        'lblValue1
        '
        Me.lblValue1.BackColor = System.Drawing.Color.Transparent
        Me.lblValue1.Location = New System.Drawing.Point(41, 130)
        Me.lblValue1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblValue1.Name = "lblValue1"
        Me.lblValue1.Size = New System.Drawing.Size(217, 26)
        Me.lblValue1.TabIndex = 104
        Me.lblValue1.Text = "Value:"
        Me.lblValue1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtValue2
        '
        Me.txtValue2.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtValue2.Location = New System.Drawing.Point(272, 164)
        Me.txtValue2.LookFeel = CustomControl.InputBox.enumLookAndFeel.Office2007
        Me.txtValue2.Margin = New System.Windows.Forms.Padding(4)
        Me.txtValue2.MaxLength = 47
        Me.txtValue2.Name = "txtValue2"
        Me.txtValue2.PopupType = CustomControl.InputBox.MaskOptions.Alphanumeric
        Me.txtValue2.Size = New System.Drawing.Size(332, 26)
        Me.txtValue2.TabIndex = 107
        '
        'lblValue2
        '
        Me.lblValue2.BackColor = System.Drawing.Color.Transparent
        Me.lblValue2.Location = New System.Drawing.Point(41, 164)
        Me.lblValue2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblValue2.Name = "lblValue2"
        Me.lblValue2.Size = New System.Drawing.Size(217, 26)
        Me.lblValue2.TabIndex = 106
        Me.lblValue2.Text = "Value:"
        Me.lblValue2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comValue1
        '
        Me.comValue1.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comValue1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comValue1.FormattingEnabled = True
        Me.comValue1.Location = New System.Drawing.Point(272, 130)
        Me.comValue1.Name = "comValue1"
        Me.comValue1.Size = New System.Drawing.Size(284, 25)
        Me.comValue1.TabIndex = 108
        '
        'frmChangePresetItemsDetail
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(739, 262)
        Me.Controls.Add(Me.comValue1)
        Me.Controls.Add(Me.txtValue2)
        Me.Controls.Add(Me.lblValue2)
        Me.Controls.Add(Me.txtValue1)
        Me.Controls.Add(Me.lblValue1)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.txtVoucherNo)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label12)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "frmChangePresetItemsDetail"
        Me.OKButtonVisible = True
        Me.Title = "Change Preset Item Details"
        Me.Controls.SetChildIndex(Me.Label12, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtVoucherNo, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.lblValue1, 0)
        Me.Controls.SetChildIndex(Me.txtValue1, 0)
        Me.Controls.SetChildIndex(Me.lblValue2, 0)
        Me.Controls.SetChildIndex(Me.txtValue2, 0)
        Me.Controls.SetChildIndex(Me.comValue1, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtVoucherNo As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents txtValue1 As CustomControl.InputBox
    Friend WithEvents lblValue1 As System.Windows.Forms.Label
    Friend WithEvents txtValue2 As CustomControl.InputBox
    Friend WithEvents lblValue2 As System.Windows.Forms.Label
    Friend WithEvents comValue1 As CustomControl.ComboBoxEx
End Class
