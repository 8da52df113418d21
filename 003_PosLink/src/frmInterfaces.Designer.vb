<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInterfaces
    Inherits frmProgramBase

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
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
        Me.lblCombo1 = New System.Windows.Forms.Label()
        Me.comCombo1 = New CustomControl.ComboBoxEx()
        Me.btnTest = New CustomControl.fsButton()
        Me.lblStringVal1 = New System.Windows.Forms.Label()
        Me.txtStringVal1 = New CustomControl.InputBox()
        Me.lblStringVal3 = New System.Windows.Forms.Label()
        Me.txtStringVal3 = New CustomControl.InputBox()
        Me.lblStringVal2 = New System.Windows.Forms.Label()
        Me.txtStringVal2 = New CustomControl.InputBox()
        Me.lblStringVal4 = New System.Windows.Forms.Label()
        Me.txtStringVal4 = New CustomControl.InputBox()
        Me.lblStringVal6 = New System.Windows.Forms.Label()
        Me.txtStringVal6 = New CustomControl.InputBox()
        Me.lblStringVal5 = New System.Windows.Forms.Label()
        Me.txtStringVal5 = New CustomControl.InputBox()
        Me.lblCombo2 = New System.Windows.Forms.Label()
        Me.comCombo2 = New CustomControl.ComboBoxEx()
        Me.lblCombo3 = New System.Windows.Forms.Label()
        Me.comCombo3 = New CustomControl.ComboBoxEx()
        Me.lblCombo4 = New System.Windows.Forms.Label()
        Me.comCombo4 = New CustomControl.ComboBoxEx()
        Me.Flags1 = New CustomControl.FlagsControl()
        Me.lblStringVal7 = New System.Windows.Forms.Label()
        Me.txtStringVal7 = New CustomControl.InputBox()
        Me.lblStringVal8 = New System.Windows.Forms.Label()
        Me.txtStringVal8 = New CustomControl.InputBox()
        Me.lblStringVal9 = New System.Windows.Forms.Label()
        Me.txtStringVal9 = New CustomControl.InputBox()
        Me.lblStringVal10 = New System.Windows.Forms.Label()
        Me.txtStringVal10 = New CustomControl.InputBox()
        Me.lblCombo5 = New System.Windows.Forms.Label()
        Me.comCombo5 = New CustomControl.ComboBoxEx()
        Me.lblCombo6 = New System.Windows.Forms.Label()
        Me.comCombo6 = New CustomControl.ComboBoxEx()
        Me.lblCombo7 = New System.Windows.Forms.Label()
        Me.comCombo7 = New CustomControl.ComboBoxEx()
        Me.lblCombo8 = New System.Windows.Forms.Label()
        Me.comCombo8 = New CustomControl.ComboBoxEx()
        Me.lblCombo9 = New System.Windows.Forms.Label()
        Me.comCombo9 = New CustomControl.ComboBoxEx()
        Me.lblCombo10 = New System.Windows.Forms.Label()
        Me.comCombo10 = New CustomControl.ComboBoxEx()
        Me.lblCombo11 = New System.Windows.Forms.Label()
        Me.comCombo11 = New CustomControl.ComboBoxEx()
        Me.lblCombo12 = New System.Windows.Forms.Label()
        Me.comCombo12 = New CustomControl.ComboBoxEx()
        Me.lblCombo13 = New System.Windows.Forms.Label()
        Me.comCombo13 = New CustomControl.ComboBoxEx()
        Me.lblCombo14 = New System.Windows.Forms.Label()
        Me.comCombo14 = New CustomControl.ComboBoxEx()
        Me.lblCombo15 = New System.Windows.Forms.Label()
        Me.comCombo15 = New CustomControl.ComboBoxEx()
        Me.SuspendLayout()
        '
        'lblCombo1
        '
        Me.lblCombo1.Location = New System.Drawing.Point(10, 71)
        Me.lblCombo1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCombo1.Name = "lblCombo1"
        Me.lblCombo1.Size = New System.Drawing.Size(189, 25)
        Me.lblCombo1.TabIndex = 88
        Me.lblCombo1.Text = "lblCombo1"
        Me.lblCombo1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCombo1
        '
        Me.comCombo1.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCombo1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCombo1.FormattingEnabled = True
        Me.comCombo1.Location = New System.Drawing.Point(207, 71)
        Me.comCombo1.Margin = New System.Windows.Forms.Padding(4)
        Me.comCombo1.Name = "comCombo1"
        Me.comCombo1.Size = New System.Drawing.Size(296, 25)
        Me.comCombo1.TabIndex = 87
        Me.comCombo1.Tag = "1"
        '
        'btnTest
        '
        Me.btnTest.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnTest.Location = New System.Drawing.Point(31, 650)
        Me.btnTest.Margin = New System.Windows.Forms.Padding(4)
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Size = New System.Drawing.Size(132, 40)
        Me.btnTest.TabIndex = 112
        Me.btnTest.Text = "Test"
        '
        'lblStringVal1
        '
        Me.lblStringVal1.Location = New System.Drawing.Point(10, 104)
        Me.lblStringVal1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblStringVal1.Name = "lblStringVal1"
        Me.lblStringVal1.Size = New System.Drawing.Size(189, 26)
        Me.lblStringVal1.TabIndex = 124
        Me.lblStringVal1.Text = "lblStringVal1"
        Me.lblStringVal1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStringVal1
        '
        Me.txtStringVal1.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtStringVal1.Location = New System.Drawing.Point(207, 104)
        Me.txtStringVal1.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtStringVal1.Margin = New System.Windows.Forms.Padding(4)
        Me.txtStringVal1.MaxLength = 230
        Me.txtStringVal1.Name = "txtStringVal1"
        Me.txtStringVal1.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtStringVal1.Size = New System.Drawing.Size(297, 26)
        Me.txtStringVal1.TabIndex = 123
        '
        'lblStringVal3
        '
        Me.lblStringVal3.Location = New System.Drawing.Point(10, 173)
        Me.lblStringVal3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblStringVal3.Name = "lblStringVal3"
        Me.lblStringVal3.Size = New System.Drawing.Size(189, 26)
        Me.lblStringVal3.TabIndex = 122
        Me.lblStringVal3.Text = "lblStringVal3"
        Me.lblStringVal3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStringVal3
        '
        Me.txtStringVal3.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtStringVal3.ISPassword = True
        Me.txtStringVal3.Location = New System.Drawing.Point(207, 173)
        Me.txtStringVal3.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtStringVal3.Margin = New System.Windows.Forms.Padding(4)
        Me.txtStringVal3.MaxLength = 230
        Me.txtStringVal3.Name = "txtStringVal3"
        Me.txtStringVal3.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtStringVal3.Size = New System.Drawing.Size(297, 26)
        Me.txtStringVal3.TabIndex = 121
        '
        'lblStringVal2
        '
        Me.lblStringVal2.Location = New System.Drawing.Point(10, 139)
        Me.lblStringVal2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblStringVal2.Name = "lblStringVal2"
        Me.lblStringVal2.Size = New System.Drawing.Size(189, 26)
        Me.lblStringVal2.TabIndex = 120
        Me.lblStringVal2.Text = "lblStringVal2"
        Me.lblStringVal2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStringVal2
        '
        Me.txtStringVal2.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtStringVal2.ISPassword = True
        Me.txtStringVal2.Location = New System.Drawing.Point(207, 139)
        Me.txtStringVal2.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtStringVal2.Margin = New System.Windows.Forms.Padding(4)
        Me.txtStringVal2.MaxLength = 230
        Me.txtStringVal2.Name = "txtStringVal2"
        Me.txtStringVal2.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtStringVal2.Size = New System.Drawing.Size(297, 26)
        Me.txtStringVal2.TabIndex = 119
        '
        'lblStringVal4
        '
        Me.lblStringVal4.Location = New System.Drawing.Point(10, 206)
        Me.lblStringVal4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblStringVal4.Name = "lblStringVal4"
        Me.lblStringVal4.Size = New System.Drawing.Size(189, 26)
        Me.lblStringVal4.TabIndex = 126
        Me.lblStringVal4.Text = "lblStringVal4"
        Me.lblStringVal4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStringVal4
        '
        Me.txtStringVal4.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtStringVal4.Location = New System.Drawing.Point(207, 206)
        Me.txtStringVal4.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtStringVal4.Margin = New System.Windows.Forms.Padding(4)
        Me.txtStringVal4.MaxLength = 6
        Me.txtStringVal4.Name = "txtStringVal4"
        Me.txtStringVal4.PopupType = CustomControl.InputBox.MaskOptions.UpperCase
        Me.txtStringVal4.Size = New System.Drawing.Size(297, 26)
        Me.txtStringVal4.TabIndex = 125
        '
        'lblStringVal6
        '
        Me.lblStringVal6.Location = New System.Drawing.Point(10, 274)
        Me.lblStringVal6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblStringVal6.Name = "lblStringVal6"
        Me.lblStringVal6.Size = New System.Drawing.Size(189, 26)
        Me.lblStringVal6.TabIndex = 130
        Me.lblStringVal6.Text = "lblStringVal6"
        Me.lblStringVal6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStringVal6
        '
        Me.txtStringVal6.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtStringVal6.Location = New System.Drawing.Point(207, 274)
        Me.txtStringVal6.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtStringVal6.Margin = New System.Windows.Forms.Padding(4)
        Me.txtStringVal6.MaxLength = 6
        Me.txtStringVal6.Name = "txtStringVal6"
        Me.txtStringVal6.PopupType = CustomControl.InputBox.MaskOptions.UpperCase
        Me.txtStringVal6.Size = New System.Drawing.Size(297, 26)
        Me.txtStringVal6.TabIndex = 129
        '
        'lblStringVal5
        '
        Me.lblStringVal5.Location = New System.Drawing.Point(10, 240)
        Me.lblStringVal5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblStringVal5.Name = "lblStringVal5"
        Me.lblStringVal5.Size = New System.Drawing.Size(189, 30)
        Me.lblStringVal5.TabIndex = 128
        Me.lblStringVal5.Text = "lblStringVal5"
        Me.lblStringVal5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStringVal5
        '
        Me.txtStringVal5.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtStringVal5.Location = New System.Drawing.Point(207, 240)
        Me.txtStringVal5.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtStringVal5.Margin = New System.Windows.Forms.Padding(4)
        Me.txtStringVal5.MaxLength = 230
        Me.txtStringVal5.Name = "txtStringVal5"
        Me.txtStringVal5.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtStringVal5.Size = New System.Drawing.Size(297, 26)
        Me.txtStringVal5.TabIndex = 127
        '
        'lblCombo2
        '
        Me.lblCombo2.Location = New System.Drawing.Point(10, 307)
        Me.lblCombo2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCombo2.Name = "lblCombo2"
        Me.lblCombo2.Size = New System.Drawing.Size(189, 25)
        Me.lblCombo2.TabIndex = 132
        Me.lblCombo2.Text = "lblCombo2"
        Me.lblCombo2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCombo2
        '
        Me.comCombo2.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCombo2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCombo2.FormattingEnabled = True
        Me.comCombo2.Location = New System.Drawing.Point(207, 307)
        Me.comCombo2.Margin = New System.Windows.Forms.Padding(4)
        Me.comCombo2.Name = "comCombo2"
        Me.comCombo2.Size = New System.Drawing.Size(296, 25)
        Me.comCombo2.TabIndex = 131
        Me.comCombo2.Tag = "1"
        '
        'lblCombo3
        '
        Me.lblCombo3.Location = New System.Drawing.Point(10, 337)
        Me.lblCombo3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCombo3.Name = "lblCombo3"
        Me.lblCombo3.Size = New System.Drawing.Size(189, 25)
        Me.lblCombo3.TabIndex = 134
        Me.lblCombo3.Text = "lblCombo3"
        Me.lblCombo3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCombo3
        '
        Me.comCombo3.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCombo3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCombo3.FormattingEnabled = True
        Me.comCombo3.Location = New System.Drawing.Point(207, 337)
        Me.comCombo3.Margin = New System.Windows.Forms.Padding(4)
        Me.comCombo3.Name = "comCombo3"
        Me.comCombo3.Size = New System.Drawing.Size(296, 25)
        Me.comCombo3.TabIndex = 133
        Me.comCombo3.Tag = "1"
        '
        'lblCombo4
        '
        Me.lblCombo4.Location = New System.Drawing.Point(10, 367)
        Me.lblCombo4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCombo4.Name = "lblCombo4"
        Me.lblCombo4.Size = New System.Drawing.Size(189, 25)
        Me.lblCombo4.TabIndex = 136
        Me.lblCombo4.Text = "lblCombo4"
        Me.lblCombo4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCombo4
        '
        Me.comCombo4.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCombo4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCombo4.FormattingEnabled = True
        Me.comCombo4.Location = New System.Drawing.Point(207, 367)
        Me.comCombo4.Margin = New System.Windows.Forms.Padding(4)
        Me.comCombo4.Name = "comCombo4"
        Me.comCombo4.Size = New System.Drawing.Size(296, 25)
        Me.comCombo4.TabIndex = 135
        Me.comCombo4.Tag = "1"
        '
        'Flags1
        '
        Me.Flags1.Flag = CType(0, Long)
        Me.Flags1.Location = New System.Drawing.Point(41, 426)
        Me.Flags1.Margin = New System.Windows.Forms.Padding(4)
        Me.Flags1.Name = "Flags1"
        Me.Flags1.SingleColMode = False
        Me.Flags1.Size = New System.Drawing.Size(522, 209)
        Me.Flags1.TabIndex = 137
        '
        'lblStringVal7
        '
        Me.lblStringVal7.Location = New System.Drawing.Point(510, 107)
        Me.lblStringVal7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblStringVal7.Name = "lblStringVal7"
        Me.lblStringVal7.Size = New System.Drawing.Size(185, 26)
        Me.lblStringVal7.TabIndex = 139
        Me.lblStringVal7.Text = "lblStringVal7"
        Me.lblStringVal7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStringVal7
        '
        Me.txtStringVal7.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtStringVal7.Location = New System.Drawing.Point(703, 107)
        Me.txtStringVal7.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtStringVal7.Margin = New System.Windows.Forms.Padding(4)
        Me.txtStringVal7.MaxLength = 6
        Me.txtStringVal7.Name = "txtStringVal7"
        Me.txtStringVal7.PopupType = CustomControl.InputBox.MaskOptions.UpperCase
        Me.txtStringVal7.Size = New System.Drawing.Size(297, 26)
        Me.txtStringVal7.TabIndex = 138
        '
        'lblStringVal8
        '
        Me.lblStringVal8.Location = New System.Drawing.Point(510, 140)
        Me.lblStringVal8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblStringVal8.Name = "lblStringVal8"
        Me.lblStringVal8.Size = New System.Drawing.Size(185, 26)
        Me.lblStringVal8.TabIndex = 141
        Me.lblStringVal8.Text = "lblStringVal8"
        Me.lblStringVal8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStringVal8
        '
        Me.txtStringVal8.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtStringVal8.Location = New System.Drawing.Point(703, 140)
        Me.txtStringVal8.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtStringVal8.Margin = New System.Windows.Forms.Padding(4)
        Me.txtStringVal8.MaxLength = 6
        Me.txtStringVal8.Name = "txtStringVal8"
        Me.txtStringVal8.PopupType = CustomControl.InputBox.MaskOptions.UpperCase
        Me.txtStringVal8.Size = New System.Drawing.Size(297, 26)
        Me.txtStringVal8.TabIndex = 140
        '
        'lblStringVal9
        '
        Me.lblStringVal9.Location = New System.Drawing.Point(510, 174)
        Me.lblStringVal9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblStringVal9.Name = "lblStringVal9"
        Me.lblStringVal9.Size = New System.Drawing.Size(185, 26)
        Me.lblStringVal9.TabIndex = 143
        Me.lblStringVal9.Text = "lblStringVal9"
        Me.lblStringVal9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStringVal9
        '
        Me.txtStringVal9.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtStringVal9.Location = New System.Drawing.Point(703, 174)
        Me.txtStringVal9.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtStringVal9.Margin = New System.Windows.Forms.Padding(4)
        Me.txtStringVal9.MaxLength = 6
        Me.txtStringVal9.Name = "txtStringVal9"
        Me.txtStringVal9.PopupType = CustomControl.InputBox.MaskOptions.UpperCase
        Me.txtStringVal9.Size = New System.Drawing.Size(297, 26)
        Me.txtStringVal9.TabIndex = 142
        '
        'lblStringVal10
        '
        Me.lblStringVal10.Location = New System.Drawing.Point(510, 206)
        Me.lblStringVal10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblStringVal10.Name = "lblStringVal10"
        Me.lblStringVal10.Size = New System.Drawing.Size(185, 26)
        Me.lblStringVal10.TabIndex = 145
        Me.lblStringVal10.Text = "lblStringVal10"
        Me.lblStringVal10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStringVal10
        '
        Me.txtStringVal10.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtStringVal10.Location = New System.Drawing.Point(703, 206)
        Me.txtStringVal10.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtStringVal10.Margin = New System.Windows.Forms.Padding(4)
        Me.txtStringVal10.MaxLength = 6
        Me.txtStringVal10.Name = "txtStringVal10"
        Me.txtStringVal10.PopupType = CustomControl.InputBox.MaskOptions.UpperCase
        Me.txtStringVal10.Size = New System.Drawing.Size(297, 26)
        Me.txtStringVal10.TabIndex = 144
        '
        'lblCombo5
        '
        Me.lblCombo5.Location = New System.Drawing.Point(10, 397)
        Me.lblCombo5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCombo5.Name = "lblCombo5"
        Me.lblCombo5.Size = New System.Drawing.Size(189, 25)
        Me.lblCombo5.TabIndex = 147
        Me.lblCombo5.Text = "lblCombo5"
        Me.lblCombo5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCombo5
        '
        Me.comCombo5.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCombo5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCombo5.FormattingEnabled = True
        Me.comCombo5.Location = New System.Drawing.Point(207, 397)
        Me.comCombo5.Margin = New System.Windows.Forms.Padding(4)
        Me.comCombo5.Name = "comCombo5"
        Me.comCombo5.Size = New System.Drawing.Size(296, 25)
        Me.comCombo5.TabIndex = 146
        Me.comCombo5.Tag = "1"
        '
        'lblCombo6
        '
        Me.lblCombo6.Location = New System.Drawing.Point(10, 427)
        Me.lblCombo6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCombo6.Name = "lblCombo6"
        Me.lblCombo6.Size = New System.Drawing.Size(189, 25)
        Me.lblCombo6.TabIndex = 149
        Me.lblCombo6.Text = "lblCombo6"
        Me.lblCombo6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCombo6
        '
        Me.comCombo6.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCombo6.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCombo6.FormattingEnabled = True
        Me.comCombo6.Location = New System.Drawing.Point(207, 427)
        Me.comCombo6.Margin = New System.Windows.Forms.Padding(4)
        Me.comCombo6.Name = "comCombo6"
        Me.comCombo6.Size = New System.Drawing.Size(296, 25)
        Me.comCombo6.TabIndex = 148
        Me.comCombo6.Tag = "1"
        '
        'lblCombo7
        '
        Me.lblCombo7.Location = New System.Drawing.Point(10, 457)
        Me.lblCombo7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCombo7.Name = "lblCombo7"
        Me.lblCombo7.Size = New System.Drawing.Size(189, 25)
        Me.lblCombo7.TabIndex = 151
        Me.lblCombo7.Text = "lblCombo7"
        Me.lblCombo7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCombo7
        '
        Me.comCombo7.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCombo7.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCombo7.FormattingEnabled = True
        Me.comCombo7.Location = New System.Drawing.Point(207, 457)
        Me.comCombo7.Margin = New System.Windows.Forms.Padding(4)
        Me.comCombo7.Name = "comCombo7"
        Me.comCombo7.Size = New System.Drawing.Size(296, 25)
        Me.comCombo7.TabIndex = 150
        Me.comCombo7.Tag = "1"
        '
        'lblCombo8
        '
        Me.lblCombo8.Location = New System.Drawing.Point(10, 487)
        Me.lblCombo8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCombo8.Name = "lblCombo8"
        Me.lblCombo8.Size = New System.Drawing.Size(189, 25)
        Me.lblCombo8.TabIndex = 153
        Me.lblCombo8.Text = "lblCombo8"
        Me.lblCombo8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCombo8
        '
        Me.comCombo8.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCombo8.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCombo8.FormattingEnabled = True
        Me.comCombo8.Location = New System.Drawing.Point(207, 487)
        Me.comCombo8.Margin = New System.Windows.Forms.Padding(4)
        Me.comCombo8.Name = "comCombo8"
        Me.comCombo8.Size = New System.Drawing.Size(296, 25)
        Me.comCombo8.TabIndex = 152
        Me.comCombo8.Tag = "1"
        '
        'lblCombo9
        '
        Me.lblCombo9.Location = New System.Drawing.Point(10, 516)
        Me.lblCombo9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCombo9.Name = "lblCombo9"
        Me.lblCombo9.Size = New System.Drawing.Size(189, 25)
        Me.lblCombo9.TabIndex = 155
        Me.lblCombo9.Text = "lblCombo9"
        Me.lblCombo9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCombo9
        '
        Me.comCombo9.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCombo9.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCombo9.FormattingEnabled = True
        Me.comCombo9.Location = New System.Drawing.Point(207, 516)
        Me.comCombo9.Margin = New System.Windows.Forms.Padding(4)
        Me.comCombo9.Name = "comCombo9"
        Me.comCombo9.Size = New System.Drawing.Size(296, 25)
        Me.comCombo9.TabIndex = 154
        Me.comCombo9.Tag = "1"
        '
        'lblCombo10
        '
        Me.lblCombo10.Location = New System.Drawing.Point(507, 307)
        Me.lblCombo10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCombo10.Name = "lblCombo10"
        Me.lblCombo10.Size = New System.Drawing.Size(189, 25)
        Me.lblCombo10.TabIndex = 157
        Me.lblCombo10.Text = "lblCombo10"
        Me.lblCombo10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCombo10
        '
        Me.comCombo10.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCombo10.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCombo10.FormattingEnabled = True
        Me.comCombo10.Location = New System.Drawing.Point(703, 307)
        Me.comCombo10.Margin = New System.Windows.Forms.Padding(4)
        Me.comCombo10.Name = "comCombo10"
        Me.comCombo10.Size = New System.Drawing.Size(296, 25)
        Me.comCombo10.TabIndex = 156
        Me.comCombo10.Tag = "1"
        '
        'lblCombo11
        '
        Me.lblCombo11.Location = New System.Drawing.Point(507, 337)
        Me.lblCombo11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCombo11.Name = "lblCombo11"
        Me.lblCombo11.Size = New System.Drawing.Size(189, 25)
        Me.lblCombo11.TabIndex = 159
        Me.lblCombo11.Text = "lblCombo11"
        Me.lblCombo11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCombo11
        '
        Me.comCombo11.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCombo11.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCombo11.FormattingEnabled = True
        Me.comCombo11.Location = New System.Drawing.Point(703, 337)
        Me.comCombo11.Margin = New System.Windows.Forms.Padding(4)
        Me.comCombo11.Name = "comCombo11"
        Me.comCombo11.Size = New System.Drawing.Size(296, 25)
        Me.comCombo11.TabIndex = 158
        Me.comCombo11.Tag = "1"
        '
        'lblCombo12
        '
        Me.lblCombo12.Location = New System.Drawing.Point(507, 367)
        Me.lblCombo12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCombo12.Name = "lblCombo12"
        Me.lblCombo12.Size = New System.Drawing.Size(189, 25)
        Me.lblCombo12.TabIndex = 161
        Me.lblCombo12.Text = "lblCombo12"
        Me.lblCombo12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCombo12
        '
        Me.comCombo12.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCombo12.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCombo12.FormattingEnabled = True
        Me.comCombo12.Location = New System.Drawing.Point(703, 367)
        Me.comCombo12.Margin = New System.Windows.Forms.Padding(4)
        Me.comCombo12.Name = "comCombo12"
        Me.comCombo12.Size = New System.Drawing.Size(296, 25)
        Me.comCombo12.TabIndex = 160
        Me.comCombo12.Tag = "1"
        '
        'lblCombo13
        '
        Me.lblCombo13.Location = New System.Drawing.Point(507, 397)
        Me.lblCombo13.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCombo13.Name = "lblCombo13"
        Me.lblCombo13.Size = New System.Drawing.Size(189, 25)
        Me.lblCombo13.TabIndex = 163
        Me.lblCombo13.Text = "lblCombo13"
        Me.lblCombo13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCombo13
        '
        Me.comCombo13.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCombo13.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCombo13.FormattingEnabled = True
        Me.comCombo13.Location = New System.Drawing.Point(703, 397)
        Me.comCombo13.Margin = New System.Windows.Forms.Padding(4)
        Me.comCombo13.Name = "comCombo13"
        Me.comCombo13.Size = New System.Drawing.Size(296, 25)
        Me.comCombo13.TabIndex = 162
        Me.comCombo13.Tag = "1"
        '
        'lblCombo14
        '
        Me.lblCombo14.Location = New System.Drawing.Point(507, 428)
        Me.lblCombo14.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCombo14.Name = "lblCombo14"
        Me.lblCombo14.Size = New System.Drawing.Size(189, 25)
        Me.lblCombo14.TabIndex = 165
        Me.lblCombo14.Text = "lblCombo14"
        Me.lblCombo14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCombo14
        '
        Me.comCombo14.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCombo14.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCombo14.FormattingEnabled = True
        Me.comCombo14.Location = New System.Drawing.Point(703, 428)
        Me.comCombo14.Margin = New System.Windows.Forms.Padding(4)
        Me.comCombo14.Name = "comCombo14"
        Me.comCombo14.Size = New System.Drawing.Size(296, 25)
        Me.comCombo14.TabIndex = 164
        Me.comCombo14.Tag = "1"
        '
        'lblCombo15
        '
        Me.lblCombo15.Location = New System.Drawing.Point(507, 458)
        Me.lblCombo15.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCombo15.Name = "lblCombo15"
        Me.lblCombo15.Size = New System.Drawing.Size(189, 25)
        Me.lblCombo15.TabIndex = 167
        Me.lblCombo15.Text = "lblCombo15"
        Me.lblCombo15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCombo15
        '
        Me.comCombo15.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comCombo15.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comCombo15.FormattingEnabled = True
        Me.comCombo15.Location = New System.Drawing.Point(703, 458)
        Me.comCombo15.Margin = New System.Windows.Forms.Padding(4)
        Me.comCombo15.Name = "comCombo15"
        Me.comCombo15.Size = New System.Drawing.Size(296, 25)
        Me.comCombo15.TabIndex = 166
        Me.comCombo15.Tag = "1"
        '
        'frmInterfaces
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(800, 700)
        Me.Controls.Add(Me.lblCombo15)
        Me.Controls.Add(Me.comCombo15)
        Me.Controls.Add(Me.lblCombo14)
        Me.Controls.Add(Me.comCombo14)
        Me.Controls.Add(Me.lblCombo13)
        Me.Controls.Add(Me.comCombo13)
        Me.Controls.Add(Me.lblCombo12)
        Me.Controls.Add(Me.comCombo12)
        Me.Controls.Add(Me.lblCombo11)
        Me.Controls.Add(Me.comCombo11)
        Me.Controls.Add(Me.lblCombo10)
        Me.Controls.Add(Me.comCombo10)
        Me.Controls.Add(Me.lblCombo9)
        Me.Controls.Add(Me.comCombo9)
        Me.Controls.Add(Me.lblCombo8)
        Me.Controls.Add(Me.comCombo8)
        Me.Controls.Add(Me.lblCombo7)
        Me.Controls.Add(Me.comCombo7)
        Me.Controls.Add(Me.lblCombo6)
        Me.Controls.Add(Me.comCombo6)
        Me.Controls.Add(Me.lblCombo5)
        Me.Controls.Add(Me.comCombo5)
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
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "frmInterfaces"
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
        Me.Controls.SetChildIndex(Me.comCombo5, 0)
        Me.Controls.SetChildIndex(Me.lblCombo5, 0)
        Me.Controls.SetChildIndex(Me.comCombo6, 0)
        Me.Controls.SetChildIndex(Me.lblCombo6, 0)
        Me.Controls.SetChildIndex(Me.comCombo7, 0)
        Me.Controls.SetChildIndex(Me.lblCombo7, 0)
        Me.Controls.SetChildIndex(Me.comCombo8, 0)
        Me.Controls.SetChildIndex(Me.lblCombo8, 0)
        Me.Controls.SetChildIndex(Me.comCombo9, 0)
        Me.Controls.SetChildIndex(Me.lblCombo9, 0)
        Me.Controls.SetChildIndex(Me.comCombo10, 0)
        Me.Controls.SetChildIndex(Me.lblCombo10, 0)
        Me.Controls.SetChildIndex(Me.comCombo11, 0)
        Me.Controls.SetChildIndex(Me.lblCombo11, 0)
        Me.Controls.SetChildIndex(Me.comCombo12, 0)
        Me.Controls.SetChildIndex(Me.lblCombo12, 0)
        Me.Controls.SetChildIndex(Me.comCombo13, 0)
        Me.Controls.SetChildIndex(Me.lblCombo13, 0)
        Me.Controls.SetChildIndex(Me.comCombo14, 0)
        Me.Controls.SetChildIndex(Me.lblCombo14, 0)
        Me.Controls.SetChildIndex(Me.comCombo15, 0)
        Me.Controls.SetChildIndex(Me.lblCombo15, 0)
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
    Friend WithEvents lblCombo5 As System.Windows.Forms.Label
    Friend WithEvents comCombo5 As CustomControl.ComboBoxEx
    Friend WithEvents lblCombo6 As System.Windows.Forms.Label
    Friend WithEvents comCombo6 As CustomControl.ComboBoxEx
    Friend WithEvents lblCombo7 As System.Windows.Forms.Label
    Friend WithEvents comCombo7 As CustomControl.ComboBoxEx
    Friend WithEvents lblCombo8 As System.Windows.Forms.Label
    Friend WithEvents comCombo8 As CustomControl.ComboBoxEx
    Friend WithEvents lblCombo9 As System.Windows.Forms.Label
    Friend WithEvents comCombo9 As CustomControl.ComboBoxEx
    Friend WithEvents lblCombo10 As System.Windows.Forms.Label
    Friend WithEvents comCombo10 As CustomControl.ComboBoxEx
    Friend WithEvents lblCombo11 As System.Windows.Forms.Label
    Friend WithEvents comCombo11 As CustomControl.ComboBoxEx
    Friend WithEvents lblCombo12 As System.Windows.Forms.Label
    Friend WithEvents comCombo12 As CustomControl.ComboBoxEx
    Friend WithEvents lblCombo13 As System.Windows.Forms.Label
    Friend WithEvents comCombo13 As CustomControl.ComboBoxEx
    Friend WithEvents lblCombo14 As System.Windows.Forms.Label
    Friend WithEvents comCombo14 As CustomControl.ComboBoxEx
    Friend WithEvents lblCombo15 As System.Windows.Forms.Label
    Friend WithEvents comCombo15 As CustomControl.ComboBoxEx
End Class
