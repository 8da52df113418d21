<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGlobalSettings
    Inherits PosLink.frmProgramBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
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
        Me.lblCombo1 = New System.Windows.Forms.Label
        Me.comCombo1 = New CustomControl.ComboBoxEx
        Me.btnTest = New CustomControl.fsButton
        Me.lblStringVal1 = New System.Windows.Forms.Label
        Me.txtStringVal1 = New CustomControl.InputBox
        Me.lblStringVal3 = New System.Windows.Forms.Label
        Me.txtStringVal3 = New CustomControl.InputBox
        Me.lblStringVal2 = New System.Windows.Forms.Label
        Me.txtStringVal2 = New CustomControl.InputBox
        Me.lblStringVal4 = New System.Windows.Forms.Label
        Me.txtStringVal4 = New CustomControl.InputBox
        Me.lblStringVal6 = New System.Windows.Forms.Label
        Me.txtStringVal6 = New CustomControl.InputBox
        Me.lblStringVal5 = New System.Windows.Forms.Label
        Me.txtStringVal5 = New CustomControl.InputBox
        Me.lblCombo2 = New System.Windows.Forms.Label
        Me.comCombo2 = New CustomControl.ComboBoxEx
        Me.lblCombo3 = New System.Windows.Forms.Label
        Me.comCombo3 = New CustomControl.ComboBoxEx
        Me.lblCombo4 = New System.Windows.Forms.Label
        Me.comCombo4 = New CustomControl.ComboBoxEx
        Me.Flags1 = New CustomControl.FlagsControl
        Me.lblStringVal7 = New System.Windows.Forms.Label
        Me.txtStringVal7 = New CustomControl.InputBox
        Me.lblStringVal8 = New System.Windows.Forms.Label
        Me.txtStringVal8 = New CustomControl.InputBox
        Me.lblStringVal9 = New System.Windows.Forms.Label
        Me.txtStringVal9 = New CustomControl.InputBox
        Me.lblStringVal10 = New System.Windows.Forms.Label
        Me.txtStringVal10 = New CustomControl.InputBox
        Me.txtColourVal1 = New CustomControl.ColorPicker
        Me.lblColourVal1 = New System.Windows.Forms.Label
        Me.lblColourVal2 = New System.Windows.Forms.Label
        Me.txtColourVal2 = New CustomControl.ColorPicker
        Me.SuspendLayout()
        '
        'lblCombo1
        '
        Me.lblCombo1.Location = New System.Drawing.Point(25, 57)
        Me.lblCombo1.Name = "lblCombo1"
        Me.lblCombo1.Size = New System.Drawing.Size(147, 21)
        Me.lblCombo1.TabIndex = 88
        Me.lblCombo1.Text = "lblCombo1"
        Me.lblCombo1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCombo1
        '
        Me.comCombo1.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCombo1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCombo1.FormattingEnabled = True
        Me.comCombo1.Location = New System.Drawing.Point(178, 57)
        Me.comCombo1.Name = "comCombo1"
        Me.comCombo1.Size = New System.Drawing.Size(231, 22)
        Me.comCombo1.TabIndex = 87
        Me.comCombo1.Tag = "1"
        '
        'btnTest
        '
        Me.btnTest.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnTest.Location = New System.Drawing.Point(28, 527)
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Size = New System.Drawing.Size(103, 33)
        Me.btnTest.TabIndex = 112
        Me.btnTest.Text = "Test"
        '
        'lblStringVal1
        '
        Me.lblStringVal1.Location = New System.Drawing.Point(28, 85)
        Me.lblStringVal1.Name = "lblStringVal1"
        Me.lblStringVal1.Size = New System.Drawing.Size(144, 22)
        Me.lblStringVal1.TabIndex = 124
        Me.lblStringVal1.Text = "lblStringVal1"
        Me.lblStringVal1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStringVal1
        '
        Me.txtStringVal1.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtStringVal1.Location = New System.Drawing.Point(178, 85)
        Me.txtStringVal1.LookFeel = CustomControl.InputBox.enumLookAndFeel.Plain
        Me.txtStringVal1.MaxLength = 230
        Me.txtStringVal1.Name = "txtStringVal1"
        Me.txtStringVal1.PopupType = CustomControl.InputBox.MaskOptions.cNoControls
        Me.txtStringVal1.Size = New System.Drawing.Size(231, 22)
        Me.txtStringVal1.TabIndex = 123
        '
        'lblStringVal3
        '
        Me.lblStringVal3.Location = New System.Drawing.Point(28, 142)
        Me.lblStringVal3.Name = "lblStringVal3"
        Me.lblStringVal3.Size = New System.Drawing.Size(144, 22)
        Me.lblStringVal3.TabIndex = 122
        Me.lblStringVal3.Text = "lblStringVal3"
        Me.lblStringVal3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStringVal3
        '
        Me.txtStringVal3.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtStringVal3.ISPassword = True
        Me.txtStringVal3.Location = New System.Drawing.Point(178, 142)
        Me.txtStringVal3.LookFeel = CustomControl.InputBox.enumLookAndFeel.Plain
        Me.txtStringVal3.MaxLength = 230
        Me.txtStringVal3.Name = "txtStringVal3"
        Me.txtStringVal3.PopupType = CustomControl.InputBox.MaskOptions.cNoControls
        Me.txtStringVal3.Size = New System.Drawing.Size(231, 22)
        Me.txtStringVal3.TabIndex = 121
        '
        'lblStringVal2
        '
        Me.lblStringVal2.Location = New System.Drawing.Point(28, 114)
        Me.lblStringVal2.Name = "lblStringVal2"
        Me.lblStringVal2.Size = New System.Drawing.Size(144, 22)
        Me.lblStringVal2.TabIndex = 120
        Me.lblStringVal2.Text = "lblStringVal2"
        Me.lblStringVal2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStringVal2
        '
        Me.txtStringVal2.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtStringVal2.ISPassword = True
        Me.txtStringVal2.Location = New System.Drawing.Point(178, 114)
        Me.txtStringVal2.LookFeel = CustomControl.InputBox.enumLookAndFeel.Plain
        Me.txtStringVal2.MaxLength = 230
        Me.txtStringVal2.Name = "txtStringVal2"
        Me.txtStringVal2.PopupType = CustomControl.InputBox.MaskOptions.cNoControls
        Me.txtStringVal2.Size = New System.Drawing.Size(231, 22)
        Me.txtStringVal2.TabIndex = 119
        '
        'lblStringVal4
        '
        Me.lblStringVal4.Location = New System.Drawing.Point(28, 170)
        Me.lblStringVal4.Name = "lblStringVal4"
        Me.lblStringVal4.Size = New System.Drawing.Size(144, 22)
        Me.lblStringVal4.TabIndex = 126
        Me.lblStringVal4.Text = "lblStringVal4"
        Me.lblStringVal4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStringVal4
        '
        Me.txtStringVal4.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtStringVal4.Location = New System.Drawing.Point(178, 170)
        Me.txtStringVal4.LookFeel = CustomControl.InputBox.enumLookAndFeel.Plain
        Me.txtStringVal4.MaxLength = 6
        Me.txtStringVal4.Name = "txtStringVal4"
        Me.txtStringVal4.PopupType = CustomControl.InputBox.MaskOptions.cInteger
        Me.txtStringVal4.Size = New System.Drawing.Size(231, 22)
        Me.txtStringVal4.TabIndex = 125
        '
        'lblStringVal6
        '
        Me.lblStringVal6.Location = New System.Drawing.Point(28, 226)
        Me.lblStringVal6.Name = "lblStringVal6"
        Me.lblStringVal6.Size = New System.Drawing.Size(144, 22)
        Me.lblStringVal6.TabIndex = 130
        Me.lblStringVal6.Text = "lblStringVal6"
        Me.lblStringVal6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStringVal6
        '
        Me.txtStringVal6.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtStringVal6.Location = New System.Drawing.Point(178, 226)
        Me.txtStringVal6.LookFeel = CustomControl.InputBox.enumLookAndFeel.Plain
        Me.txtStringVal6.MaxLength = 6
        Me.txtStringVal6.Name = "txtStringVal6"
        Me.txtStringVal6.PopupType = CustomControl.InputBox.MaskOptions.cInteger
        Me.txtStringVal6.Size = New System.Drawing.Size(231, 22)
        Me.txtStringVal6.TabIndex = 129
        '
        'lblStringVal5
        '
        Me.lblStringVal5.Location = New System.Drawing.Point(28, 198)
        Me.lblStringVal5.Name = "lblStringVal5"
        Me.lblStringVal5.Size = New System.Drawing.Size(144, 25)
        Me.lblStringVal5.TabIndex = 128
        Me.lblStringVal5.Text = "lblStringVal5"
        Me.lblStringVal5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStringVal5
        '
        Me.txtStringVal5.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtStringVal5.Location = New System.Drawing.Point(178, 198)
        Me.txtStringVal5.LookFeel = CustomControl.InputBox.enumLookAndFeel.Plain
        Me.txtStringVal5.MaxLength = 230
        Me.txtStringVal5.Name = "txtStringVal5"
        Me.txtStringVal5.PopupType = CustomControl.InputBox.MaskOptions.cNoControls
        Me.txtStringVal5.Size = New System.Drawing.Size(231, 22)
        Me.txtStringVal5.TabIndex = 127
        '
        'lblCombo2
        '
        Me.lblCombo2.Location = New System.Drawing.Point(25, 254)
        Me.lblCombo2.Name = "lblCombo2"
        Me.lblCombo2.Size = New System.Drawing.Size(147, 21)
        Me.lblCombo2.TabIndex = 132
        Me.lblCombo2.Text = "lblCombo2"
        Me.lblCombo2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCombo2
        '
        Me.comCombo2.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCombo2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCombo2.FormattingEnabled = True
        Me.comCombo2.Location = New System.Drawing.Point(178, 254)
        Me.comCombo2.Name = "comCombo2"
        Me.comCombo2.Size = New System.Drawing.Size(231, 22)
        Me.comCombo2.TabIndex = 131
        Me.comCombo2.Tag = "1"
        '
        'lblCombo3
        '
        Me.lblCombo3.Location = New System.Drawing.Point(25, 282)
        Me.lblCombo3.Name = "lblCombo3"
        Me.lblCombo3.Size = New System.Drawing.Size(147, 21)
        Me.lblCombo3.TabIndex = 134
        Me.lblCombo3.Text = "lblCombo3"
        Me.lblCombo3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCombo3
        '
        Me.comCombo3.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCombo3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCombo3.FormattingEnabled = True
        Me.comCombo3.Location = New System.Drawing.Point(178, 282)
        Me.comCombo3.Name = "comCombo3"
        Me.comCombo3.Size = New System.Drawing.Size(231, 22)
        Me.comCombo3.TabIndex = 133
        Me.comCombo3.Tag = "1"
        '
        'lblCombo4
        '
        Me.lblCombo4.Location = New System.Drawing.Point(25, 310)
        Me.lblCombo4.Name = "lblCombo4"
        Me.lblCombo4.Size = New System.Drawing.Size(147, 21)
        Me.lblCombo4.TabIndex = 136
        Me.lblCombo4.Text = "lblCombo4"
        Me.lblCombo4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCombo4
        '
        Me.comCombo4.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCombo4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCombo4.FormattingEnabled = True
        Me.comCombo4.Location = New System.Drawing.Point(178, 310)
        Me.comCombo4.Name = "comCombo4"
        Me.comCombo4.Size = New System.Drawing.Size(231, 22)
        Me.comCombo4.TabIndex = 135
        Me.comCombo4.Tag = "1"
        '
        'Flags1
        '
        Me.Flags1.Flag = CType(0, Long)
        Me.Flags1.Location = New System.Drawing.Point(28, 338)
        Me.Flags1.Name = "Flags1"
        Me.Flags1.SingleColMode = False
        Me.Flags1.Size = New System.Drawing.Size(580, 174)
        Me.Flags1.TabIndex = 137
        '
        'lblStringVal7
        '
        Me.lblStringVal7.Location = New System.Drawing.Point(378, 170)
        Me.lblStringVal7.Name = "lblStringVal7"
        Me.lblStringVal7.Size = New System.Drawing.Size(144, 22)
        Me.lblStringVal7.TabIndex = 139
        Me.lblStringVal7.Text = "lblStringVal7"
        Me.lblStringVal7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStringVal7
        '
        Me.txtStringVal7.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtStringVal7.Location = New System.Drawing.Point(528, 170)
        Me.txtStringVal7.LookFeel = CustomControl.InputBox.enumLookAndFeel.Plain
        Me.txtStringVal7.MaxLength = 6
        Me.txtStringVal7.Name = "txtStringVal7"
        Me.txtStringVal7.PopupType = CustomControl.InputBox.MaskOptions.cInteger
        Me.txtStringVal7.Size = New System.Drawing.Size(231, 22)
        Me.txtStringVal7.TabIndex = 138
        '
        'lblStringVal8
        '
        Me.lblStringVal8.Location = New System.Drawing.Point(378, 198)
        Me.lblStringVal8.Name = "lblStringVal8"
        Me.lblStringVal8.Size = New System.Drawing.Size(144, 22)
        Me.lblStringVal8.TabIndex = 141
        Me.lblStringVal8.Text = "lblStringVal8"
        Me.lblStringVal8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStringVal8
        '
        Me.txtStringVal8.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtStringVal8.Location = New System.Drawing.Point(528, 198)
        Me.txtStringVal8.LookFeel = CustomControl.InputBox.enumLookAndFeel.Plain
        Me.txtStringVal8.MaxLength = 6
        Me.txtStringVal8.Name = "txtStringVal8"
        Me.txtStringVal8.PopupType = CustomControl.InputBox.MaskOptions.cInteger
        Me.txtStringVal8.Size = New System.Drawing.Size(231, 22)
        Me.txtStringVal8.TabIndex = 140
        '
        'lblStringVal9
        '
        Me.lblStringVal9.Location = New System.Drawing.Point(378, 226)
        Me.lblStringVal9.Name = "lblStringVal9"
        Me.lblStringVal9.Size = New System.Drawing.Size(144, 22)
        Me.lblStringVal9.TabIndex = 143
        Me.lblStringVal9.Text = "lblStringVal9"
        Me.lblStringVal9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStringVal9
        '
        Me.txtStringVal9.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtStringVal9.Location = New System.Drawing.Point(528, 226)
        Me.txtStringVal9.LookFeel = CustomControl.InputBox.enumLookAndFeel.Plain
        Me.txtStringVal9.MaxLength = 6
        Me.txtStringVal9.Name = "txtStringVal9"
        Me.txtStringVal9.PopupType = CustomControl.InputBox.MaskOptions.cInteger
        Me.txtStringVal9.Size = New System.Drawing.Size(231, 22)
        Me.txtStringVal9.TabIndex = 142
        '
        'lblStringVal10
        '
        Me.lblStringVal10.Location = New System.Drawing.Point(378, 253)
        Me.lblStringVal10.Name = "lblStringVal10"
        Me.lblStringVal10.Size = New System.Drawing.Size(144, 22)
        Me.lblStringVal10.TabIndex = 145
        Me.lblStringVal10.Text = "lblStringVal10"
        Me.lblStringVal10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStringVal10
        '
        Me.txtStringVal10.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtStringVal10.Location = New System.Drawing.Point(528, 253)
        Me.txtStringVal10.LookFeel = CustomControl.InputBox.enumLookAndFeel.Plain
        Me.txtStringVal10.MaxLength = 6
        Me.txtStringVal10.Name = "txtStringVal10"
        Me.txtStringVal10.PopupType = CustomControl.InputBox.MaskOptions.cInteger
        Me.txtStringVal10.Size = New System.Drawing.Size(231, 22)
        Me.txtStringVal10.TabIndex = 144
        '
        'txtColourVal1
        '
        Me.txtColourVal1.Location = New System.Drawing.Point(568, 281)
        Me.txtColourVal1.Name = "txtColourVal1"
        Me.txtColourVal1.Size = New System.Drawing.Size(40, 26)
        Me.txtColourVal1.TabIndex = 146
        Me.txtColourVal1.TextDisplayed = False
        '
        'lblColourVal1
        '
        Me.lblColourVal1.Location = New System.Drawing.Point(415, 283)
        Me.lblColourVal1.Name = "lblColourVal1"
        Me.lblColourVal1.Size = New System.Drawing.Size(147, 21)
        Me.lblColourVal1.TabIndex = 147
        Me.lblColourVal1.Text = "lblColourVal1"
        Me.lblColourVal1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblColourVal2
        '
        Me.lblColourVal2.Location = New System.Drawing.Point(415, 308)
        Me.lblColourVal2.Name = "lblColourVal2"
        Me.lblColourVal2.Size = New System.Drawing.Size(147, 21)
        Me.lblColourVal2.TabIndex = 149
        Me.lblColourVal2.Text = "lblColourVal2"
        Me.lblColourVal2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtColourVal2
        '
        Me.txtColourVal2.Location = New System.Drawing.Point(568, 306)
        Me.txtColourVal2.Name = "txtColourVal2"
        Me.txtColourVal2.Size = New System.Drawing.Size(40, 26)
        Me.txtColourVal2.TabIndex = 148
        Me.txtColourVal2.TextDisplayed = False
        '
        'frmGlobalSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(827, 570)
        Me.Controls.Add(Me.lblColourVal2)
        Me.Controls.Add(Me.txtColourVal2)
        Me.Controls.Add(Me.lblColourVal1)
        Me.Controls.Add(Me.txtColourVal1)
        Me.Controls.Add(Me.lblStringVal10)
        Me.Controls.Add(Me.txtStringVal10)
        Me.Controls.Add(Me.lblStringVal9)
        Me.Controls.Add(Me.txtStringVal9)
        Me.Controls.Add(Me.lblStringVal8)
        Me.Controls.Add(Me.txtStringVal8)
        Me.Controls.Add(Me.lblStringVal7)
        Me.Controls.Add(Me.txtStringVal7)
        Me.Controls.Add(Me.Flags1)
        Me.Controls.Add(Me.lblCombo4)
        Me.Controls.Add(Me.comCombo4)
        Me.Controls.Add(Me.lblCombo3)
        Me.Controls.Add(Me.comCombo3)
        Me.Controls.Add(Me.lblCombo2)
        Me.Controls.Add(Me.comCombo2)
        Me.Controls.Add(Me.lblStringVal6)
        Me.Controls.Add(Me.txtStringVal6)
        Me.Controls.Add(Me.lblStringVal5)
        Me.Controls.Add(Me.txtStringVal5)
        Me.Controls.Add(Me.lblStringVal4)
        Me.Controls.Add(Me.txtStringVal4)
        Me.Controls.Add(Me.lblStringVal1)
        Me.Controls.Add(Me.txtStringVal1)
        Me.Controls.Add(Me.lblStringVal3)
        Me.Controls.Add(Me.txtStringVal3)
        Me.Controls.Add(Me.lblStringVal2)
        Me.Controls.Add(Me.txtStringVal2)
        Me.Controls.Add(Me.btnTest)
        Me.Controls.Add(Me.lblCombo1)
        Me.Controls.Add(Me.comCombo1)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmGlobalSettings"
        Me.OKButtonVisible = True
        Me.Title = "Interfaces"
        Me.WantDeleteConfirmation = False
        Me.Controls.SetChildIndex(Me.comCombo1, 0)
        Me.Controls.SetChildIndex(Me.lblCombo1, 0)
        Me.Controls.SetChildIndex(Me.btnTest, 0)
        Me.Controls.SetChildIndex(Me.txtStringVal2, 0)
        Me.Controls.SetChildIndex(Me.lblStringVal2, 0)
        Me.Controls.SetChildIndex(Me.txtStringVal3, 0)
        Me.Controls.SetChildIndex(Me.lblStringVal3, 0)
        Me.Controls.SetChildIndex(Me.txtStringVal1, 0)
        Me.Controls.SetChildIndex(Me.lblStringVal1, 0)
        Me.Controls.SetChildIndex(Me.txtStringVal4, 0)
        Me.Controls.SetChildIndex(Me.lblStringVal4, 0)
        Me.Controls.SetChildIndex(Me.txtStringVal5, 0)
        Me.Controls.SetChildIndex(Me.lblStringVal5, 0)
        Me.Controls.SetChildIndex(Me.txtStringVal6, 0)
        Me.Controls.SetChildIndex(Me.lblStringVal6, 0)
        Me.Controls.SetChildIndex(Me.comCombo2, 0)
        Me.Controls.SetChildIndex(Me.lblCombo2, 0)
        Me.Controls.SetChildIndex(Me.comCombo3, 0)
        Me.Controls.SetChildIndex(Me.lblCombo3, 0)
        Me.Controls.SetChildIndex(Me.comCombo4, 0)
        Me.Controls.SetChildIndex(Me.lblCombo4, 0)
        Me.Controls.SetChildIndex(Me.Flags1, 0)
        Me.Controls.SetChildIndex(Me.txtStringVal7, 0)
        Me.Controls.SetChildIndex(Me.lblStringVal7, 0)
        Me.Controls.SetChildIndex(Me.txtStringVal8, 0)
        Me.Controls.SetChildIndex(Me.lblStringVal8, 0)
        Me.Controls.SetChildIndex(Me.txtStringVal9, 0)
        Me.Controls.SetChildIndex(Me.lblStringVal9, 0)
        Me.Controls.SetChildIndex(Me.txtStringVal10, 0)
        Me.Controls.SetChildIndex(Me.lblStringVal10, 0)
        Me.Controls.SetChildIndex(Me.txtColourVal1, 0)
        Me.Controls.SetChildIndex(Me.lblColourVal1, 0)
        Me.Controls.SetChildIndex(Me.txtColourVal2, 0)
        Me.Controls.SetChildIndex(Me.lblColourVal2, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblCombo1 As System.Windows.Forms.Label
    Friend WithEvents comCombo1 As CustomControl.ComboBoxEx
    Friend WithEvents btnTest As CustomControl.fsButton
    Friend WithEvents lblStringVal1 As System.Windows.Forms.Label
    Friend WithEvents txtStringVal1 As CustomControl.InputBox
    Friend WithEvents lblStringVal3 As System.Windows.Forms.Label
    Friend WithEvents txtStringVal3 As CustomControl.InputBox
    Friend WithEvents lblStringVal2 As System.Windows.Forms.Label
    Friend WithEvents txtStringVal2 As CustomControl.InputBox
    Friend WithEvents lblStringVal4 As System.Windows.Forms.Label
    Friend WithEvents txtStringVal4 As CustomControl.InputBox
    Friend WithEvents lblStringVal6 As System.Windows.Forms.Label
    Friend WithEvents txtStringVal6 As CustomControl.InputBox
    Friend WithEvents lblStringVal5 As System.Windows.Forms.Label
    Friend WithEvents txtStringVal5 As CustomControl.InputBox
    Friend WithEvents lblCombo2 As System.Windows.Forms.Label
    Friend WithEvents comCombo2 As CustomControl.ComboBoxEx
    Friend WithEvents lblCombo3 As System.Windows.Forms.Label
    Friend WithEvents comCombo3 As CustomControl.ComboBoxEx
    Friend WithEvents lblCombo4 As System.Windows.Forms.Label
    Friend WithEvents comCombo4 As CustomControl.ComboBoxEx
    Friend WithEvents Flags1 As CustomControl.FlagsControl
    Friend WithEvents lblStringVal7 As System.Windows.Forms.Label
    Friend WithEvents txtStringVal7 As CustomControl.InputBox
    Friend WithEvents lblStringVal8 As System.Windows.Forms.Label
    Friend WithEvents txtStringVal8 As CustomControl.InputBox
    Friend WithEvents lblStringVal9 As System.Windows.Forms.Label
    Friend WithEvents txtStringVal9 As CustomControl.InputBox
    Friend WithEvents lblStringVal10 As System.Windows.Forms.Label
    Friend WithEvents txtStringVal10 As CustomControl.InputBox
    Friend WithEvents txtColourVal1 As CustomControl.ColorPicker
    Friend WithEvents lblColourVal1 As System.Windows.Forms.Label
    Friend WithEvents lblColourVal2 As System.Windows.Forms.Label
    Friend WithEvents txtColourVal2 As CustomControl.ColorPicker
End Class
