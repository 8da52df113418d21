<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSeatingAreasPrinterAssignment
    Inherits PosLink.frmProgramBase

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtOffset = New System.Windows.Forms.TextBox
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.chkOverrideKPAssignment = New System.Windows.Forms.CheckBox
        Me.comKpMap16 = New CustomControl.ComboBoxEx
        Me.Label18 = New System.Windows.Forms.Label
        Me.comKpMap15 = New CustomControl.ComboBoxEx
        Me.Label19 = New System.Windows.Forms.Label
        Me.comKpMap14 = New CustomControl.ComboBoxEx
        Me.Label20 = New System.Windows.Forms.Label
        Me.comKpMap13 = New CustomControl.ComboBoxEx
        Me.Label21 = New System.Windows.Forms.Label
        Me.comKpMap12 = New CustomControl.ComboBoxEx
        Me.Label22 = New System.Windows.Forms.Label
        Me.comKpMap11 = New CustomControl.ComboBoxEx
        Me.Label23 = New System.Windows.Forms.Label
        Me.comKpMap10 = New CustomControl.ComboBoxEx
        Me.Label24 = New System.Windows.Forms.Label
        Me.comKpMap9 = New CustomControl.ComboBoxEx
        Me.Label25 = New System.Windows.Forms.Label
        Me.comKpMap8 = New CustomControl.ComboBoxEx
        Me.Label17 = New System.Windows.Forms.Label
        Me.comKpMap7 = New CustomControl.ComboBoxEx
        Me.Label16 = New System.Windows.Forms.Label
        Me.comKpMap6 = New CustomControl.ComboBoxEx
        Me.Label15 = New System.Windows.Forms.Label
        Me.comKpMap5 = New CustomControl.ComboBoxEx
        Me.Label14 = New System.Windows.Forms.Label
        Me.comKpMap4 = New CustomControl.ComboBoxEx
        Me.Label13 = New System.Windows.Forms.Label
        Me.comKpMap3 = New CustomControl.ComboBoxEx
        Me.Label12 = New System.Windows.Forms.Label
        Me.comKpMap2 = New CustomControl.ComboBoxEx
        Me.Label11 = New System.Windows.Forms.Label
        Me.comKpMap1 = New CustomControl.ComboBoxEx
        Me.Label10 = New System.Windows.Forms.Label
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.chkOverrideKVAssignment = New System.Windows.Forms.CheckBox
        Me.comKvMap16 = New CustomControl.ComboBoxEx
        Me.Label2 = New System.Windows.Forms.Label
        Me.comKvMap15 = New CustomControl.ComboBoxEx
        Me.Label3 = New System.Windows.Forms.Label
        Me.comKvMap14 = New CustomControl.ComboBoxEx
        Me.Label4 = New System.Windows.Forms.Label
        Me.comKvMap13 = New CustomControl.ComboBoxEx
        Me.Label5 = New System.Windows.Forms.Label
        Me.comKvMap12 = New CustomControl.ComboBoxEx
        Me.Label7 = New System.Windows.Forms.Label
        Me.comKvMap11 = New CustomControl.ComboBoxEx
        Me.Label8 = New System.Windows.Forms.Label
        Me.comKvMap10 = New CustomControl.ComboBoxEx
        Me.Label9 = New System.Windows.Forms.Label
        Me.comKvMap9 = New CustomControl.ComboBoxEx
        Me.Label26 = New System.Windows.Forms.Label
        Me.comKvMap8 = New CustomControl.ComboBoxEx
        Me.Label38 = New System.Windows.Forms.Label
        Me.comKvMap7 = New CustomControl.ComboBoxEx
        Me.Label39 = New System.Windows.Forms.Label
        Me.comKvMap6 = New CustomControl.ComboBoxEx
        Me.Label40 = New System.Windows.Forms.Label
        Me.comKvMap5 = New CustomControl.ComboBoxEx
        Me.Label41 = New System.Windows.Forms.Label
        Me.comKvMap4 = New CustomControl.ComboBoxEx
        Me.Label42 = New System.Windows.Forms.Label
        Me.comKvMap3 = New CustomControl.ComboBoxEx
        Me.Label54 = New System.Windows.Forms.Label
        Me.comKvMap2 = New CustomControl.ComboBoxEx
        Me.Label55 = New System.Windows.Forms.Label
        Me.comKvMap1 = New CustomControl.ComboBoxEx
        Me.Label56 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtBillDivide = New CustomControl.InputBox
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(61, 40)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(141, 19)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Seating Area No:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(208, 40)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(83, 21)
        Me.txtOffset.TabIndex = 76
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(12, 121)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(644, 407)
        Me.TabControl1.TabIndex = 77
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.chkOverrideKPAssignment)
        Me.TabPage1.Controls.Add(Me.comKpMap16)
        Me.TabPage1.Controls.Add(Me.Label18)
        Me.TabPage1.Controls.Add(Me.comKpMap15)
        Me.TabPage1.Controls.Add(Me.Label19)
        Me.TabPage1.Controls.Add(Me.comKpMap14)
        Me.TabPage1.Controls.Add(Me.Label20)
        Me.TabPage1.Controls.Add(Me.comKpMap13)
        Me.TabPage1.Controls.Add(Me.Label21)
        Me.TabPage1.Controls.Add(Me.comKpMap12)
        Me.TabPage1.Controls.Add(Me.Label22)
        Me.TabPage1.Controls.Add(Me.comKpMap11)
        Me.TabPage1.Controls.Add(Me.Label23)
        Me.TabPage1.Controls.Add(Me.comKpMap10)
        Me.TabPage1.Controls.Add(Me.Label24)
        Me.TabPage1.Controls.Add(Me.comKpMap9)
        Me.TabPage1.Controls.Add(Me.Label25)
        Me.TabPage1.Controls.Add(Me.comKpMap8)
        Me.TabPage1.Controls.Add(Me.Label17)
        Me.TabPage1.Controls.Add(Me.comKpMap7)
        Me.TabPage1.Controls.Add(Me.Label16)
        Me.TabPage1.Controls.Add(Me.comKpMap6)
        Me.TabPage1.Controls.Add(Me.Label15)
        Me.TabPage1.Controls.Add(Me.comKpMap5)
        Me.TabPage1.Controls.Add(Me.Label14)
        Me.TabPage1.Controls.Add(Me.comKpMap4)
        Me.TabPage1.Controls.Add(Me.Label13)
        Me.TabPage1.Controls.Add(Me.comKpMap3)
        Me.TabPage1.Controls.Add(Me.Label12)
        Me.TabPage1.Controls.Add(Me.comKpMap2)
        Me.TabPage1.Controls.Add(Me.Label11)
        Me.TabPage1.Controls.Add(Me.comKpMap1)
        Me.TabPage1.Controls.Add(Me.Label10)
        Me.TabPage1.Location = New System.Drawing.Point(4, 24)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3, 3, 3, 3)
        Me.TabPage1.Size = New System.Drawing.Size(636, 379)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Assigned KPs"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'chkOverrideKPAssignment
        '
        Me.chkOverrideKPAssignment.AutoSize = True
        Me.chkOverrideKPAssignment.Location = New System.Drawing.Point(8, 16)
        Me.chkOverrideKPAssignment.Name = "chkOverrideKPAssignment"
        Me.chkOverrideKPAssignment.Size = New System.Drawing.Size(158, 19)
        Me.chkOverrideKPAssignment.TabIndex = 68
        Me.chkOverrideKPAssignment.Text = "Override KP Assignment"
        Me.chkOverrideKPAssignment.UseVisualStyleBackColor = True
        '
        'comKpMap16
        '
        Me.comKpMap16.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKpMap16.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKpMap16.FormattingEnabled = True
        Me.comKpMap16.Location = New System.Drawing.Point(449, 234)
        Me.comKpMap16.Name = "comKpMap16"
        Me.comKpMap16.Size = New System.Drawing.Size(161, 22)
        Me.comKpMap16.TabIndex = 67
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(317, 234)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(126, 21)
        Me.Label18.TabIndex = 66
        Me.Label18.Text = "KP 16 Maps To:"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKpMap15
        '
        Me.comKpMap15.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKpMap15.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKpMap15.FormattingEnabled = True
        Me.comKpMap15.Location = New System.Drawing.Point(449, 207)
        Me.comKpMap15.Name = "comKpMap15"
        Me.comKpMap15.Size = New System.Drawing.Size(161, 22)
        Me.comKpMap15.TabIndex = 65
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(317, 207)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(126, 21)
        Me.Label19.TabIndex = 64
        Me.Label19.Text = "KP 15 Maps To:"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKpMap14
        '
        Me.comKpMap14.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKpMap14.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKpMap14.FormattingEnabled = True
        Me.comKpMap14.Location = New System.Drawing.Point(449, 180)
        Me.comKpMap14.Name = "comKpMap14"
        Me.comKpMap14.Size = New System.Drawing.Size(161, 22)
        Me.comKpMap14.TabIndex = 63
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(317, 180)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(126, 21)
        Me.Label20.TabIndex = 62
        Me.Label20.Text = "KP 14 Maps To:"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKpMap13
        '
        Me.comKpMap13.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKpMap13.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKpMap13.FormattingEnabled = True
        Me.comKpMap13.Location = New System.Drawing.Point(449, 153)
        Me.comKpMap13.Name = "comKpMap13"
        Me.comKpMap13.Size = New System.Drawing.Size(161, 22)
        Me.comKpMap13.TabIndex = 61
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(317, 153)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(126, 21)
        Me.Label21.TabIndex = 60
        Me.Label21.Text = "KP 13 Maps To:"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKpMap12
        '
        Me.comKpMap12.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKpMap12.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKpMap12.FormattingEnabled = True
        Me.comKpMap12.Location = New System.Drawing.Point(449, 126)
        Me.comKpMap12.Name = "comKpMap12"
        Me.comKpMap12.Size = New System.Drawing.Size(161, 22)
        Me.comKpMap12.TabIndex = 59
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(317, 126)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(126, 21)
        Me.Label22.TabIndex = 58
        Me.Label22.Text = "KP 12 Maps To:"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKpMap11
        '
        Me.comKpMap11.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKpMap11.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKpMap11.FormattingEnabled = True
        Me.comKpMap11.Location = New System.Drawing.Point(449, 99)
        Me.comKpMap11.Name = "comKpMap11"
        Me.comKpMap11.Size = New System.Drawing.Size(161, 22)
        Me.comKpMap11.TabIndex = 57
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(317, 99)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(126, 21)
        Me.Label23.TabIndex = 56
        Me.Label23.Text = "KP 11 Maps To:"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKpMap10
        '
        Me.comKpMap10.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKpMap10.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKpMap10.FormattingEnabled = True
        Me.comKpMap10.Location = New System.Drawing.Point(449, 72)
        Me.comKpMap10.Name = "comKpMap10"
        Me.comKpMap10.Size = New System.Drawing.Size(161, 22)
        Me.comKpMap10.TabIndex = 55
        '
        'Label24
        '
        Me.Label24.Location = New System.Drawing.Point(317, 72)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(126, 21)
        Me.Label24.TabIndex = 54
        Me.Label24.Text = "KP 10 Maps To:"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKpMap9
        '
        Me.comKpMap9.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKpMap9.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKpMap9.FormattingEnabled = True
        Me.comKpMap9.Location = New System.Drawing.Point(449, 45)
        Me.comKpMap9.Name = "comKpMap9"
        Me.comKpMap9.Size = New System.Drawing.Size(161, 22)
        Me.comKpMap9.TabIndex = 53
        '
        'Label25
        '
        Me.Label25.Location = New System.Drawing.Point(317, 45)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(126, 21)
        Me.Label25.TabIndex = 52
        Me.Label25.Text = "KP 9 Maps To:"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKpMap8
        '
        Me.comKpMap8.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKpMap8.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKpMap8.FormattingEnabled = True
        Me.comKpMap8.Location = New System.Drawing.Point(138, 234)
        Me.comKpMap8.Name = "comKpMap8"
        Me.comKpMap8.Size = New System.Drawing.Size(161, 22)
        Me.comKpMap8.TabIndex = 51
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(6, 235)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(126, 21)
        Me.Label17.TabIndex = 50
        Me.Label17.Text = "KP 8 Maps To:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKpMap7
        '
        Me.comKpMap7.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKpMap7.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKpMap7.FormattingEnabled = True
        Me.comKpMap7.Location = New System.Drawing.Point(138, 207)
        Me.comKpMap7.Name = "comKpMap7"
        Me.comKpMap7.Size = New System.Drawing.Size(161, 22)
        Me.comKpMap7.TabIndex = 49
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(6, 208)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(126, 21)
        Me.Label16.TabIndex = 48
        Me.Label16.Text = "KP 7 Maps To:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKpMap6
        '
        Me.comKpMap6.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKpMap6.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKpMap6.FormattingEnabled = True
        Me.comKpMap6.Location = New System.Drawing.Point(138, 180)
        Me.comKpMap6.Name = "comKpMap6"
        Me.comKpMap6.Size = New System.Drawing.Size(161, 22)
        Me.comKpMap6.TabIndex = 47
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(6, 181)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(126, 21)
        Me.Label15.TabIndex = 46
        Me.Label15.Text = "KP 6 Maps To:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKpMap5
        '
        Me.comKpMap5.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKpMap5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKpMap5.FormattingEnabled = True
        Me.comKpMap5.Location = New System.Drawing.Point(138, 153)
        Me.comKpMap5.Name = "comKpMap5"
        Me.comKpMap5.Size = New System.Drawing.Size(161, 22)
        Me.comKpMap5.TabIndex = 45
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(6, 154)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(126, 21)
        Me.Label14.TabIndex = 44
        Me.Label14.Text = "KP 5 Maps To:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKpMap4
        '
        Me.comKpMap4.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKpMap4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKpMap4.FormattingEnabled = True
        Me.comKpMap4.Location = New System.Drawing.Point(138, 126)
        Me.comKpMap4.Name = "comKpMap4"
        Me.comKpMap4.Size = New System.Drawing.Size(161, 22)
        Me.comKpMap4.TabIndex = 43
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(6, 127)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(126, 21)
        Me.Label13.TabIndex = 42
        Me.Label13.Text = "KP 4 Maps To:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKpMap3
        '
        Me.comKpMap3.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKpMap3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKpMap3.FormattingEnabled = True
        Me.comKpMap3.Location = New System.Drawing.Point(138, 99)
        Me.comKpMap3.Name = "comKpMap3"
        Me.comKpMap3.Size = New System.Drawing.Size(161, 22)
        Me.comKpMap3.TabIndex = 41
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(6, 100)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(126, 21)
        Me.Label12.TabIndex = 40
        Me.Label12.Text = "KP 3 Maps To:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKpMap2
        '
        Me.comKpMap2.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKpMap2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKpMap2.FormattingEnabled = True
        Me.comKpMap2.Location = New System.Drawing.Point(138, 72)
        Me.comKpMap2.Name = "comKpMap2"
        Me.comKpMap2.Size = New System.Drawing.Size(161, 22)
        Me.comKpMap2.TabIndex = 39
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(6, 73)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(126, 21)
        Me.Label11.TabIndex = 38
        Me.Label11.Text = "KP 2 Maps To:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKpMap1
        '
        Me.comKpMap1.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKpMap1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKpMap1.FormattingEnabled = True
        Me.comKpMap1.Location = New System.Drawing.Point(138, 45)
        Me.comKpMap1.Name = "comKpMap1"
        Me.comKpMap1.Size = New System.Drawing.Size(161, 22)
        Me.comKpMap1.TabIndex = 37
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(6, 46)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(126, 21)
        Me.Label10.TabIndex = 36
        Me.Label10.Text = "KP 1 Maps To:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.chkOverrideKVAssignment)
        Me.TabPage2.Controls.Add(Me.comKvMap16)
        Me.TabPage2.Controls.Add(Me.Label2)
        Me.TabPage2.Controls.Add(Me.comKvMap15)
        Me.TabPage2.Controls.Add(Me.Label3)
        Me.TabPage2.Controls.Add(Me.comKvMap14)
        Me.TabPage2.Controls.Add(Me.Label4)
        Me.TabPage2.Controls.Add(Me.comKvMap13)
        Me.TabPage2.Controls.Add(Me.Label5)
        Me.TabPage2.Controls.Add(Me.comKvMap12)
        Me.TabPage2.Controls.Add(Me.Label7)
        Me.TabPage2.Controls.Add(Me.comKvMap11)
        Me.TabPage2.Controls.Add(Me.Label8)
        Me.TabPage2.Controls.Add(Me.comKvMap10)
        Me.TabPage2.Controls.Add(Me.Label9)
        Me.TabPage2.Controls.Add(Me.comKvMap9)
        Me.TabPage2.Controls.Add(Me.Label26)
        Me.TabPage2.Controls.Add(Me.comKvMap8)
        Me.TabPage2.Controls.Add(Me.Label38)
        Me.TabPage2.Controls.Add(Me.comKvMap7)
        Me.TabPage2.Controls.Add(Me.Label39)
        Me.TabPage2.Controls.Add(Me.comKvMap6)
        Me.TabPage2.Controls.Add(Me.Label40)
        Me.TabPage2.Controls.Add(Me.comKvMap5)
        Me.TabPage2.Controls.Add(Me.Label41)
        Me.TabPage2.Controls.Add(Me.comKvMap4)
        Me.TabPage2.Controls.Add(Me.Label42)
        Me.TabPage2.Controls.Add(Me.comKvMap3)
        Me.TabPage2.Controls.Add(Me.Label54)
        Me.TabPage2.Controls.Add(Me.comKvMap2)
        Me.TabPage2.Controls.Add(Me.Label55)
        Me.TabPage2.Controls.Add(Me.comKvMap1)
        Me.TabPage2.Controls.Add(Me.Label56)
        Me.TabPage2.Location = New System.Drawing.Point(4, 24)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3, 3, 3, 3)
        Me.TabPage2.Size = New System.Drawing.Size(636, 379)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Assigned KVs"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'chkOverrideKVAssignment
        '
        Me.chkOverrideKVAssignment.AutoSize = True
        Me.chkOverrideKVAssignment.Location = New System.Drawing.Point(9, 15)
        Me.chkOverrideKVAssignment.Name = "chkOverrideKVAssignment"
        Me.chkOverrideKVAssignment.Size = New System.Drawing.Size(157, 19)
        Me.chkOverrideKVAssignment.TabIndex = 69
        Me.chkOverrideKVAssignment.Text = "Override KV Assignment"
        Me.chkOverrideKVAssignment.UseVisualStyleBackColor = True
        '
        'comKvMap16
        '
        Me.comKvMap16.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKvMap16.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKvMap16.FormattingEnabled = True
        Me.comKvMap16.Location = New System.Drawing.Point(464, 230)
        Me.comKvMap16.Name = "comKvMap16"
        Me.comKvMap16.Size = New System.Drawing.Size(161, 22)
        Me.comKvMap16.TabIndex = 67
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(321, 230)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(138, 21)
        Me.Label2.TabIndex = 66
        Me.Label2.Text = "KV 16 Maps To:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKvMap15
        '
        Me.comKvMap15.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKvMap15.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKvMap15.FormattingEnabled = True
        Me.comKvMap15.Location = New System.Drawing.Point(464, 203)
        Me.comKvMap15.Name = "comKvMap15"
        Me.comKvMap15.Size = New System.Drawing.Size(161, 22)
        Me.comKvMap15.TabIndex = 65
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(321, 203)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(138, 21)
        Me.Label3.TabIndex = 64
        Me.Label3.Text = "KV 15 Maps To:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKvMap14
        '
        Me.comKvMap14.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKvMap14.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKvMap14.FormattingEnabled = True
        Me.comKvMap14.Location = New System.Drawing.Point(464, 176)
        Me.comKvMap14.Name = "comKvMap14"
        Me.comKvMap14.Size = New System.Drawing.Size(161, 22)
        Me.comKvMap14.TabIndex = 63
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(321, 176)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(138, 21)
        Me.Label4.TabIndex = 62
        Me.Label4.Text = "KV 14 Maps To:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKvMap13
        '
        Me.comKvMap13.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKvMap13.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKvMap13.FormattingEnabled = True
        Me.comKvMap13.Location = New System.Drawing.Point(464, 149)
        Me.comKvMap13.Name = "comKvMap13"
        Me.comKvMap13.Size = New System.Drawing.Size(161, 22)
        Me.comKvMap13.TabIndex = 61
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(321, 149)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(138, 21)
        Me.Label5.TabIndex = 60
        Me.Label5.Text = "KV 13 Maps To:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKvMap12
        '
        Me.comKvMap12.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKvMap12.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKvMap12.FormattingEnabled = True
        Me.comKvMap12.Location = New System.Drawing.Point(464, 122)
        Me.comKvMap12.Name = "comKvMap12"
        Me.comKvMap12.Size = New System.Drawing.Size(161, 22)
        Me.comKvMap12.TabIndex = 59
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(321, 122)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(138, 21)
        Me.Label7.TabIndex = 58
        Me.Label7.Text = "KV 12 Maps To:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKvMap11
        '
        Me.comKvMap11.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKvMap11.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKvMap11.FormattingEnabled = True
        Me.comKvMap11.Location = New System.Drawing.Point(464, 95)
        Me.comKvMap11.Name = "comKvMap11"
        Me.comKvMap11.Size = New System.Drawing.Size(161, 22)
        Me.comKvMap11.TabIndex = 57
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(321, 95)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(138, 21)
        Me.Label8.TabIndex = 56
        Me.Label8.Text = "KV 11 Maps To:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKvMap10
        '
        Me.comKvMap10.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKvMap10.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKvMap10.FormattingEnabled = True
        Me.comKvMap10.Location = New System.Drawing.Point(464, 68)
        Me.comKvMap10.Name = "comKvMap10"
        Me.comKvMap10.Size = New System.Drawing.Size(161, 22)
        Me.comKvMap10.TabIndex = 55
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(321, 68)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(138, 21)
        Me.Label9.TabIndex = 54
        Me.Label9.Text = "KV 10 Maps To:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKvMap9
        '
        Me.comKvMap9.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKvMap9.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKvMap9.FormattingEnabled = True
        Me.comKvMap9.Location = New System.Drawing.Point(464, 41)
        Me.comKvMap9.Name = "comKvMap9"
        Me.comKvMap9.Size = New System.Drawing.Size(161, 22)
        Me.comKvMap9.TabIndex = 53
        '
        'Label26
        '
        Me.Label26.Location = New System.Drawing.Point(321, 41)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(138, 21)
        Me.Label26.TabIndex = 52
        Me.Label26.Text = "KV 9 Maps To:"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKvMap8
        '
        Me.comKvMap8.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKvMap8.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKvMap8.FormattingEnabled = True
        Me.comKvMap8.Location = New System.Drawing.Point(150, 229)
        Me.comKvMap8.Name = "comKvMap8"
        Me.comKvMap8.Size = New System.Drawing.Size(161, 22)
        Me.comKvMap8.TabIndex = 51
        '
        'Label38
        '
        Me.Label38.Location = New System.Drawing.Point(6, 231)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(138, 21)
        Me.Label38.TabIndex = 50
        Me.Label38.Text = "KV 8 Maps To:"
        Me.Label38.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKvMap7
        '
        Me.comKvMap7.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKvMap7.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKvMap7.FormattingEnabled = True
        Me.comKvMap7.Location = New System.Drawing.Point(150, 202)
        Me.comKvMap7.Name = "comKvMap7"
        Me.comKvMap7.Size = New System.Drawing.Size(161, 22)
        Me.comKvMap7.TabIndex = 49
        '
        'Label39
        '
        Me.Label39.Location = New System.Drawing.Point(6, 204)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(138, 21)
        Me.Label39.TabIndex = 48
        Me.Label39.Text = "KV 7 Maps To:"
        Me.Label39.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKvMap6
        '
        Me.comKvMap6.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKvMap6.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKvMap6.FormattingEnabled = True
        Me.comKvMap6.Location = New System.Drawing.Point(150, 175)
        Me.comKvMap6.Name = "comKvMap6"
        Me.comKvMap6.Size = New System.Drawing.Size(161, 22)
        Me.comKvMap6.TabIndex = 47
        '
        'Label40
        '
        Me.Label40.Location = New System.Drawing.Point(6, 177)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(138, 21)
        Me.Label40.TabIndex = 46
        Me.Label40.Text = "KV 6 Maps To:"
        Me.Label40.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKvMap5
        '
        Me.comKvMap5.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKvMap5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKvMap5.FormattingEnabled = True
        Me.comKvMap5.Location = New System.Drawing.Point(150, 148)
        Me.comKvMap5.Name = "comKvMap5"
        Me.comKvMap5.Size = New System.Drawing.Size(161, 22)
        Me.comKvMap5.TabIndex = 45
        '
        'Label41
        '
        Me.Label41.Location = New System.Drawing.Point(6, 150)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(138, 21)
        Me.Label41.TabIndex = 44
        Me.Label41.Text = "KV 5 Maps To:"
        Me.Label41.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKvMap4
        '
        Me.comKvMap4.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKvMap4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKvMap4.FormattingEnabled = True
        Me.comKvMap4.Location = New System.Drawing.Point(150, 121)
        Me.comKvMap4.Name = "comKvMap4"
        Me.comKvMap4.Size = New System.Drawing.Size(161, 22)
        Me.comKvMap4.TabIndex = 43
        '
        'Label42
        '
        Me.Label42.Location = New System.Drawing.Point(6, 123)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(138, 21)
        Me.Label42.TabIndex = 42
        Me.Label42.Text = "KV 4 Maps To:"
        Me.Label42.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKvMap3
        '
        Me.comKvMap3.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKvMap3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKvMap3.FormattingEnabled = True
        Me.comKvMap3.Location = New System.Drawing.Point(150, 94)
        Me.comKvMap3.Name = "comKvMap3"
        Me.comKvMap3.Size = New System.Drawing.Size(161, 22)
        Me.comKvMap3.TabIndex = 41
        '
        'Label54
        '
        Me.Label54.Location = New System.Drawing.Point(6, 96)
        Me.Label54.Name = "Label54"
        Me.Label54.Size = New System.Drawing.Size(138, 21)
        Me.Label54.TabIndex = 40
        Me.Label54.Text = "KV 3 Maps To:"
        Me.Label54.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKvMap2
        '
        Me.comKvMap2.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKvMap2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKvMap2.FormattingEnabled = True
        Me.comKvMap2.Location = New System.Drawing.Point(150, 67)
        Me.comKvMap2.Name = "comKvMap2"
        Me.comKvMap2.Size = New System.Drawing.Size(161, 22)
        Me.comKvMap2.TabIndex = 39
        '
        'Label55
        '
        Me.Label55.Location = New System.Drawing.Point(6, 69)
        Me.Label55.Name = "Label55"
        Me.Label55.Size = New System.Drawing.Size(138, 21)
        Me.Label55.TabIndex = 38
        Me.Label55.Text = "KV 2 Maps To:"
        Me.Label55.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKvMap1
        '
        Me.comKvMap1.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKvMap1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKvMap1.FormattingEnabled = True
        Me.comKvMap1.Location = New System.Drawing.Point(150, 40)
        Me.comKvMap1.Name = "comKvMap1"
        Me.comKvMap1.Size = New System.Drawing.Size(161, 22)
        Me.comKvMap1.TabIndex = 37
        '
        'Label56
        '
        Me.Label56.Location = New System.Drawing.Point(6, 42)
        Me.Label56.Name = "Label56"
        Me.Label56.Size = New System.Drawing.Size(138, 21)
        Me.Label56.TabIndex = 36
        Me.Label56.Text = "KV 1 Maps To:"
        Me.Label56.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(16, 69)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(186, 19)
        Me.Label1.TabIndex = 78
        Me.Label1.Text = "Use When Bill Sequence No:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtBillDivide
        '
        Me.txtBillDivide.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtBillDivide.ClearIsBackSpace = False
        Me.txtBillDivide.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtBillDivide.Location = New System.Drawing.Point(208, 66)
        Me.txtBillDivide.LookFeel = CustomControl.InputBox.enumLookAndFeel.Touch
        Me.txtBillDivide.MaxLength = 2
        Me.txtBillDivide.Name = "txtBillDivide"
        Me.txtBillDivide.PopUpTitle = ""
        Me.txtBillDivide.PopupType = CustomControl.InputBox.MaskOptions.PositiveInteger
        Me.txtBillDivide.Size = New System.Drawing.Size(113, 22)
        Me.txtBillDivide.TabIndex = 80
        '
        'frmSeatingAreasPrinterAssignment
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(671, 583)
        Me.Controls.Add(Me.txtBillDivide)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Name = "frmSeatingAreasPrinterAssignment"
        Me.OKButtonVisible = True
        Me.Title = "Seating Areas Printer Assignment"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.txtBillDivide, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents comKpMap16 As CustomControl.ComboBoxEx
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents comKpMap15 As CustomControl.ComboBoxEx
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents comKpMap14 As CustomControl.ComboBoxEx
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents comKpMap13 As CustomControl.ComboBoxEx
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents comKpMap12 As CustomControl.ComboBoxEx
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents comKpMap11 As CustomControl.ComboBoxEx
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents comKpMap10 As CustomControl.ComboBoxEx
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents comKpMap9 As CustomControl.ComboBoxEx
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents comKpMap8 As CustomControl.ComboBoxEx
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents comKpMap7 As CustomControl.ComboBoxEx
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents comKpMap6 As CustomControl.ComboBoxEx
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents comKpMap5 As CustomControl.ComboBoxEx
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents comKpMap4 As CustomControl.ComboBoxEx
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents comKpMap3 As CustomControl.ComboBoxEx
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents comKpMap2 As CustomControl.ComboBoxEx
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents comKpMap1 As CustomControl.ComboBoxEx
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents comKvMap8 As CustomControl.ComboBoxEx
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents comKvMap7 As CustomControl.ComboBoxEx
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents comKvMap6 As CustomControl.ComboBoxEx
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents comKvMap5 As CustomControl.ComboBoxEx
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents comKvMap4 As CustomControl.ComboBoxEx
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents comKvMap3 As CustomControl.ComboBoxEx
    Friend WithEvents Label54 As System.Windows.Forms.Label
    Friend WithEvents comKvMap2 As CustomControl.ComboBoxEx
    Friend WithEvents Label55 As System.Windows.Forms.Label
    Friend WithEvents comKvMap1 As CustomControl.ComboBoxEx
    Friend WithEvents Label56 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtBillDivide As CustomControl.InputBox
    Friend WithEvents comKvMap16 As CustomControl.ComboBoxEx
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents comKvMap15 As CustomControl.ComboBoxEx
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents comKvMap14 As CustomControl.ComboBoxEx
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents comKvMap13 As CustomControl.ComboBoxEx
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents comKvMap12 As CustomControl.ComboBoxEx
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents comKvMap11 As CustomControl.ComboBoxEx
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents comKvMap10 As CustomControl.ComboBoxEx
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents comKvMap9 As CustomControl.ComboBoxEx
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents chkOverrideKPAssignment As System.Windows.Forms.CheckBox
    Friend WithEvents chkOverrideKVAssignment As System.Windows.Forms.CheckBox
End Class
