<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTaxRates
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
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtOffset = New System.Windows.Forms.TextBox()
        Me.txtRate = New CustomControl.InputBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtDescription = New CustomControl.InputBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtShiftedRate1 = New CustomControl.InputBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtMinVal = New CustomControl.InputBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.comRoundMethod = New CustomControl.ComboBoxEx()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.FlagsControl1 = New CustomControl.FlagsControl()
        Me.txtShiftedRate2 = New CustomControl.InputBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtShiftedRate4 = New CustomControl.InputBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtShiftedRate3 = New CustomControl.InputBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(32, 31)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(93, 19)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Tax No:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(131, 31)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(83, 21)
        Me.txtOffset.TabIndex = 76
        '
        'txtRate
        '
        Me.txtRate.DecimalPlaces = 4
        Me.txtRate.Location = New System.Drawing.Point(131, 82)
        Me.txtRate.Name = "txtRate"
        Me.txtRate.PopupType = CustomControl.InputBox.MaskOptions.NumericInput
        Me.txtRate.Size = New System.Drawing.Size(153, 22)
        Me.txtRate.TabIndex = 80
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(40, 82)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(85, 22)
        Me.Label2.TabIndex = 79
        Me.Label2.Text = "Rate:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDescription
        '
        Me.txtDescription.Location = New System.Drawing.Point(131, 57)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.AlphaInput
        Me.txtDescription.Size = New System.Drawing.Size(329, 22)
        Me.txtDescription.TabIndex = 78
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(40, 57)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(85, 22)
        Me.Label3.TabIndex = 77
        Me.Label3.Text = "Description:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtShiftedRate1
        '
        Me.txtShiftedRate1.DecimalPlaces = 4
        Me.txtShiftedRate1.Location = New System.Drawing.Point(131, 107)
        Me.txtShiftedRate1.Name = "txtShiftedRate1"
        Me.txtShiftedRate1.PopupType = CustomControl.InputBox.MaskOptions.NumericInput
        Me.txtShiftedRate1.Size = New System.Drawing.Size(153, 22)
        Me.txtShiftedRate1.TabIndex = 82
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(15, 107)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(110, 22)
        Me.Label4.TabIndex = 81
        Me.Label4.Text = "Shifted Rate 1:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMinVal
        '
        Me.txtMinVal.DecimalPlaces = 4
        Me.txtMinVal.Location = New System.Drawing.Point(131, 209)
        Me.txtMinVal.Name = "txtMinVal"
        Me.txtMinVal.PopupType = CustomControl.InputBox.MaskOptions.NumericInput
        Me.txtMinVal.Size = New System.Drawing.Size(153, 22)
        Me.txtMinVal.TabIndex = 84
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(12, 209)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(113, 22)
        Me.Label5.TabIndex = 83
        Me.Label5.Text = "Minimum Value:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comRoundMethod
        '
        Me.comRoundMethod.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comRoundMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comRoundMethod.FormattingEnabled = True
        Me.comRoundMethod.Location = New System.Drawing.Point(131, 234)
        Me.comRoundMethod.Name = "comRoundMethod"
        Me.comRoundMethod.Size = New System.Drawing.Size(208, 22)
        Me.comRoundMethod.TabIndex = 86
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(12, 234)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(117, 20)
        Me.Label7.TabIndex = 85
        Me.Label7.Text = "Round Method:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'FlagsControl1
        '
        Me.FlagsControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlagsControl1.Flag = CType(0, Long)
        Me.FlagsControl1.Location = New System.Drawing.Point(11, 263)
        Me.FlagsControl1.Name = "FlagsControl1"
        Me.FlagsControl1.SingleColMode = False
        Me.FlagsControl1.Size = New System.Drawing.Size(543, 198)
        Me.FlagsControl1.TabIndex = 87
        '
        'txtShiftedRate2
        '
        Me.txtShiftedRate2.DecimalPlaces = 4
        Me.txtShiftedRate2.Location = New System.Drawing.Point(131, 132)
        Me.txtShiftedRate2.Name = "txtShiftedRate2"
        Me.txtShiftedRate2.PopupType = CustomControl.InputBox.MaskOptions.NumericInput
        Me.txtShiftedRate2.Size = New System.Drawing.Size(153, 22)
        Me.txtShiftedRate2.TabIndex = 89
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(15, 132)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(110, 22)
        Me.Label1.TabIndex = 88
        Me.Label1.Text = "Shifted Rate 2:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtShiftedRate4
        '
        Me.txtShiftedRate4.DecimalPlaces = 4
        Me.txtShiftedRate4.Location = New System.Drawing.Point(131, 182)
        Me.txtShiftedRate4.Name = "txtShiftedRate4"
        Me.txtShiftedRate4.PopupType = CustomControl.InputBox.MaskOptions.NumericInput
        Me.txtShiftedRate4.Size = New System.Drawing.Size(153, 22)
        Me.txtShiftedRate4.TabIndex = 93
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(15, 182)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(110, 22)
        Me.Label8.TabIndex = 92
        Me.Label8.Text = "Shifted Rate 4:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtShiftedRate3
        '
        Me.txtShiftedRate3.DecimalPlaces = 4
        Me.txtShiftedRate3.Location = New System.Drawing.Point(131, 157)
        Me.txtShiftedRate3.Name = "txtShiftedRate3"
        Me.txtShiftedRate3.PopupType = CustomControl.InputBox.MaskOptions.NumericInput
        Me.txtShiftedRate3.Size = New System.Drawing.Size(153, 22)
        Me.txtShiftedRate3.TabIndex = 91
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(15, 157)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(110, 22)
        Me.Label9.TabIndex = 90
        Me.Label9.Text = "Shifted Rate 3:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmTaxRates
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = true
        Me.ClientSize = New System.Drawing.Size(569, 509)
        Me.Controls.Add(Me.txtShiftedRate4)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txtShiftedRate3)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.txtShiftedRate2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.FlagsControl1)
        Me.Controls.Add(Me.comRoundMethod)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtMinVal)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtShiftedRate1)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtRate)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = true
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmTaxRates"
        Me.OKButtonVisible = true
        Me.Title = "Tax Rates"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtRate, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.txtShiftedRate1, 0)
        Me.Controls.SetChildIndex(Me.Label5, 0)
        Me.Controls.SetChildIndex(Me.txtMinVal, 0)
        Me.Controls.SetChildIndex(Me.Label7, 0)
        Me.Controls.SetChildIndex(Me.comRoundMethod, 0)
        Me.Controls.SetChildIndex(Me.FlagsControl1, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.txtShiftedRate2, 0)
        Me.Controls.SetChildIndex(Me.Label9, 0)
        Me.Controls.SetChildIndex(Me.txtShiftedRate3, 0)
        Me.Controls.SetChildIndex(Me.Label8, 0)
        Me.Controls.SetChildIndex(Me.txtShiftedRate4, 0)
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents txtRate As CustomControl.InputBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtShiftedRate1 As CustomControl.InputBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtMinVal As CustomControl.InputBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents comRoundMethod As CustomControl.ComboBoxEx
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents FlagsControl1 As CustomControl.FlagsControl
    Friend WithEvents txtShiftedRate2 As CustomControl.InputBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtShiftedRate4 As CustomControl.InputBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtShiftedRate3 As CustomControl.InputBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
End Class
