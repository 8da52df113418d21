<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditKey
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
        Me.components = New System.ComponentModel.Container
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtOffset = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtKeyText = New CustomControl.InputBox
        Me.colButtonColour = New CustomControl.ColorPicker
        Me.lblButtonColour = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.colTextColour = New CustomControl.ColorPicker
        Me.Label4 = New System.Windows.Forms.Label
        Me.PicImage = New System.Windows.Forms.PictureBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.comImagePosition = New CustomControl.ComboBoxEx
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.comKeyType = New CustomControl.ComboBoxEx
        Me.lstOffsets = New CustomControl.ListBoxEx(Me.components)
        Me.Label9 = New System.Windows.Forms.Label
        Me.lstSecurity = New System.Windows.Forms.ListView
        Me.chkSecurityEnabled = New System.Windows.Forms.CheckBox
        Me.FontComboBox1 = New CustomControl.FontCombo.FontComboBox
        Me.comFontSize = New CustomControl.ComboBoxEx
        Me.Label10 = New System.Windows.Forms.Label
        Me.comFontStyle = New CustomControl.ComboBoxEx
        Me.Label11 = New System.Windows.Forms.Label
        Me.comImage = New CustomControl.ComboBoxEx
        Me.Label12 = New System.Windows.Forms.Label
        Me.chkUseItemsDescription = New System.Windows.Forms.CheckBox
        Me.comTextPosition = New CustomControl.ComboBoxEx
        Me.Label1 = New System.Windows.Forms.Label
        Me.comModifier = New CustomControl.ComboBoxEx
        Me.lblModifier = New System.Windows.Forms.Label
        Me.comPromptGroup = New CustomControl.ComboBoxEx
        Me.lblPromptGroup = New System.Windows.Forms.Label
        CType(Me.PicImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(10, 76)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(140, 28)
        Me.Label2.TabIndex = 81
        Me.Label2.Text = "Key Text:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(156, 44)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(106, 24)
        Me.txtOffset.TabIndex = 80
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(10, 44)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(140, 23)
        Me.Label6.TabIndex = 79
        Me.Label6.Text = "Key No:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtKeyText
        '
        Me.txtKeyText.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtKeyText.Location = New System.Drawing.Point(156, 76)
        Me.txtKeyText.LookFeel = CustomControl.InputBox.enumLookAndFeel.Encore
        Me.txtKeyText.Margin = New System.Windows.Forms.Padding(4)
        Me.txtKeyText.Name = "txtKeyText"
        Me.txtKeyText.PopupType = CustomControl.InputBox.MaskOptions.NORMAL
        Me.txtKeyText.Size = New System.Drawing.Size(508, 26)
        Me.txtKeyText.TabIndex = 82
        '
        'colButtonColour
        '
        Me.colButtonColour.Location = New System.Drawing.Point(156, 109)
        Me.colButtonColour.Margin = New System.Windows.Forms.Padding(4)
        Me.colButtonColour.Name = "colButtonColour"
        Me.colButtonColour.Size = New System.Drawing.Size(125, 40)
        Me.colButtonColour.TabIndex = 85
        Me.colButtonColour.TextDisplayed = False
        '
        'lblButtonColour
        '
        Me.lblButtonColour.BackColor = System.Drawing.Color.Transparent
        Me.lblButtonColour.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblButtonColour.Location = New System.Drawing.Point(10, 109)
        Me.lblButtonColour.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblButtonColour.Name = "lblButtonColour"
        Me.lblButtonColour.Size = New System.Drawing.Size(140, 40)
        Me.lblButtonColour.TabIndex = 86
        Me.lblButtonColour.Text = "Button Colour:"
        Me.lblButtonColour.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(278, 109)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(111, 40)
        Me.Label3.TabIndex = 88
        Me.Label3.Text = "Text Colour:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'colTextColour
        '
        Me.colTextColour.Location = New System.Drawing.Point(395, 109)
        Me.colTextColour.Margin = New System.Windows.Forms.Padding(4)
        Me.colTextColour.Name = "colTextColour"
        Me.colTextColour.Size = New System.Drawing.Size(125, 40)
        Me.colTextColour.TabIndex = 87
        Me.colTextColour.TextDisplayed = False
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(546, 109)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(131, 74)
        Me.Label4.TabIndex = 91
        Me.Label4.Text = "Button Image:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PicImage
        '
        Me.PicImage.BackColor = System.Drawing.Color.Transparent
        Me.PicImage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PicImage.Location = New System.Drawing.Point(683, 109)
        Me.PicImage.Margin = New System.Windows.Forms.Padding(4)
        Me.PicImage.Name = "PicImage"
        Me.PicImage.Size = New System.Drawing.Size(118, 74)
        Me.PicImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PicImage.TabIndex = 92
        Me.PicImage.TabStop = False
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(7, 228)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(142, 26)
        Me.Label5.TabIndex = 94
        Me.Label5.Text = "Image Position:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comImagePosition
        '
        Me.comImagePosition.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comImagePosition.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comImagePosition.FormattingEnabled = True
        Me.comImagePosition.Location = New System.Drawing.Point(156, 228)
        Me.comImagePosition.Margin = New System.Windows.Forms.Padding(4)
        Me.comImagePosition.Name = "comImagePosition"
        Me.comImagePosition.Size = New System.Drawing.Size(383, 25)
        Me.comImagePosition.TabIndex = 95
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(7, 257)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(142, 26)
        Me.Label7.TabIndex = 96
        Me.Label7.Text = "Font Name:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(7, 347)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(142, 26)
        Me.Label8.TabIndex = 99
        Me.Label8.Text = "Key Type:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKeyType
        '
        Me.comKeyType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKeyType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKeyType.FormattingEnabled = True
        Me.comKeyType.Location = New System.Drawing.Point(156, 348)
        Me.comKeyType.Margin = New System.Windows.Forms.Padding(4)
        Me.comKeyType.Name = "comKeyType"
        Me.comKeyType.Size = New System.Drawing.Size(383, 25)
        Me.comKeyType.TabIndex = 100
        '
        'lstOffsets
        '
        Me.lstOffsets.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lstOffsets.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.lstOffsets.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstOffsets.FormattingEnabled = True
        Me.lstOffsets.HilightForeColour = System.Drawing.Color.White
        Me.lstOffsets.LinePadding = 0
        Me.lstOffsets.Location = New System.Drawing.Point(156, 412)
        Me.lstOffsets.Margin = New System.Windows.Forms.Padding(4)
        Me.lstOffsets.MultiSelectMode = False
        Me.lstOffsets.Name = "lstOffsets"
        Me.lstOffsets.SelectedItemData = Nothing
        Me.lstOffsets.Size = New System.Drawing.Size(383, 136)
        Me.lstOffsets.TabIndex = 101
        Me.lstOffsets.ThemeColour = System.Drawing.Color.Empty
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(7, 412)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(142, 24)
        Me.Label9.TabIndex = 102
        Me.Label9.Text = "Key Offset:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lstSecurity
        '
        Me.lstSecurity.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lstSecurity.CheckBoxes = True
        Me.lstSecurity.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstSecurity.Location = New System.Drawing.Point(546, 224)
        Me.lstSecurity.Margin = New System.Windows.Forms.Padding(4)
        Me.lstSecurity.Name = "lstSecurity"
        Me.lstSecurity.Size = New System.Drawing.Size(331, 388)
        Me.lstSecurity.TabIndex = 106
        Me.lstSecurity.UseCompatibleStateImageBehavior = False
        '
        'chkSecurityEnabled
        '
        Me.chkSecurityEnabled.AutoSize = True
        Me.chkSecurityEnabled.BackColor = System.Drawing.Color.Transparent
        Me.chkSecurityEnabled.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSecurityEnabled.Location = New System.Drawing.Point(546, 194)
        Me.chkSecurityEnabled.Margin = New System.Windows.Forms.Padding(4)
        Me.chkSecurityEnabled.Name = "chkSecurityEnabled"
        Me.chkSecurityEnabled.Size = New System.Drawing.Size(157, 24)
        Me.chkSecurityEnabled.TabIndex = 105
        Me.chkSecurityEnabled.Text = "Security Enabled"
        Me.chkSecurityEnabled.UseVisualStyleBackColor = False
        '
        'FontComboBox1
        '
        Me.FontComboBox1.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.FontComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FontComboBox1.FontSize = 10
        Me.FontComboBox1.FormattingEnabled = True
        Me.FontComboBox1.IntegralHeight = False
        Me.FontComboBox1.Location = New System.Drawing.Point(156, 258)
        Me.FontComboBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.FontComboBox1.MaxDropDownItems = 20
        Me.FontComboBox1.Name = "FontComboBox1"
        Me.FontComboBox1.SampleString = " - Hello World"
        Me.FontComboBox1.Size = New System.Drawing.Size(382, 25)
        Me.FontComboBox1.TabIndex = 108
        '
        'comFontSize
        '
        Me.comFontSize.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comFontSize.FormattingEnabled = True
        Me.comFontSize.Location = New System.Drawing.Point(156, 288)
        Me.comFontSize.Margin = New System.Windows.Forms.Padding(4)
        Me.comFontSize.Name = "comFontSize"
        Me.comFontSize.Size = New System.Drawing.Size(95, 25)
        Me.comFontSize.TabIndex = 110
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(7, 288)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(142, 25)
        Me.Label10.TabIndex = 109
        Me.Label10.Text = "Font Size:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comFontStyle
        '
        Me.comFontStyle.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comFontStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comFontStyle.FormattingEnabled = True
        Me.comFontStyle.Location = New System.Drawing.Point(156, 318)
        Me.comFontStyle.Margin = New System.Windows.Forms.Padding(4)
        Me.comFontStyle.Name = "comFontStyle"
        Me.comFontStyle.Size = New System.Drawing.Size(238, 25)
        Me.comFontStyle.TabIndex = 112
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.Color.Transparent
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(7, 318)
        Me.Label11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(142, 25)
        Me.Label11.TabIndex = 111
        Me.Label11.Text = "Font Style:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comImage
        '
        Me.comImage.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comImage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comImage.FormattingEnabled = True
        Me.comImage.Location = New System.Drawing.Point(156, 198)
        Me.comImage.Margin = New System.Windows.Forms.Padding(4)
        Me.comImage.Name = "comImage"
        Me.comImage.Size = New System.Drawing.Size(382, 25)
        Me.comImage.TabIndex = 114
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(7, 198)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(142, 26)
        Me.Label12.TabIndex = 113
        Me.Label12.Text = "Image:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkUseItemsDescription
        '
        Me.chkUseItemsDescription.AutoSize = True
        Me.chkUseItemsDescription.BackColor = System.Drawing.Color.Transparent
        Me.chkUseItemsDescription.Location = New System.Drawing.Point(156, 161)
        Me.chkUseItemsDescription.Margin = New System.Windows.Forms.Padding(4)
        Me.chkUseItemsDescription.Name = "chkUseItemsDescription"
        Me.chkUseItemsDescription.Size = New System.Drawing.Size(176, 22)
        Me.chkUseItemsDescription.TabIndex = 117
        Me.chkUseItemsDescription.Text = "Use Items Description"
        Me.chkUseItemsDescription.UseVisualStyleBackColor = False
        '
        'comTextPosition
        '
        Me.comTextPosition.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTextPosition.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTextPosition.FormattingEnabled = True
        Me.comTextPosition.Location = New System.Drawing.Point(156, 379)
        Me.comTextPosition.Margin = New System.Windows.Forms.Padding(4)
        Me.comTextPosition.Name = "comTextPosition"
        Me.comTextPosition.Size = New System.Drawing.Size(238, 25)
        Me.comTextPosition.TabIndex = 119
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(7, 379)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(142, 26)
        Me.Label1.TabIndex = 118
        Me.Label1.Text = "Text Position:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comModifier
        '
        Me.comModifier.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comModifier.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comModifier.FormattingEnabled = True
        Me.comModifier.Location = New System.Drawing.Point(156, 555)
        Me.comModifier.Margin = New System.Windows.Forms.Padding(4)
        Me.comModifier.Name = "comModifier"
        Me.comModifier.Size = New System.Drawing.Size(383, 25)
        Me.comModifier.TabIndex = 121
        '
        'lblModifier
        '
        Me.lblModifier.BackColor = System.Drawing.Color.Transparent
        Me.lblModifier.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModifier.Location = New System.Drawing.Point(15, 554)
        Me.lblModifier.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblModifier.Name = "lblModifier"
        Me.lblModifier.Size = New System.Drawing.Size(134, 26)
        Me.lblModifier.TabIndex = 120
        Me.lblModifier.Text = "Modifier:"
        Me.lblModifier.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comPromptGroup
        '
        Me.comPromptGroup.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comPromptGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comPromptGroup.FormattingEnabled = True
        Me.comPromptGroup.Location = New System.Drawing.Point(156, 588)
        Me.comPromptGroup.Margin = New System.Windows.Forms.Padding(4)
        Me.comPromptGroup.Name = "comPromptGroup"
        Me.comPromptGroup.Size = New System.Drawing.Size(383, 25)
        Me.comPromptGroup.TabIndex = 123
        '
        'lblPromptGroup
        '
        Me.lblPromptGroup.BackColor = System.Drawing.Color.Transparent
        Me.lblPromptGroup.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPromptGroup.Location = New System.Drawing.Point(15, 587)
        Me.lblPromptGroup.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblPromptGroup.Name = "lblPromptGroup"
        Me.lblPromptGroup.Size = New System.Drawing.Size(134, 26)
        Me.lblPromptGroup.TabIndex = 122
        Me.lblPromptGroup.Text = "Prompt Group:"
        Me.lblPromptGroup.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmEditKey
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(894, 682)
        Me.Controls.Add(Me.comPromptGroup)
        Me.Controls.Add(Me.lblPromptGroup)
        Me.Controls.Add(Me.comModifier)
        Me.Controls.Add(Me.lblModifier)
        Me.Controls.Add(Me.comTextPosition)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.chkUseItemsDescription)
        Me.Controls.Add(Me.comImage)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.comFontStyle)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.comFontSize)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.FontComboBox1)
        Me.Controls.Add(Me.lstSecurity)
        Me.Controls.Add(Me.chkSecurityEnabled)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.lstOffsets)
        Me.Controls.Add(Me.comKeyType)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.comImagePosition)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.PicImage)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.colTextColour)
        Me.Controls.Add(Me.lblButtonColour)
        Me.Controls.Add(Me.colButtonColour)
        Me.Controls.Add(Me.txtKeyText)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "frmEditKey"
        Me.OKButtonVisible = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Title = "Edit Key"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtKeyText, 0)
        Me.Controls.SetChildIndex(Me.colButtonColour, 0)
        Me.Controls.SetChildIndex(Me.lblButtonColour, 0)
        Me.Controls.SetChildIndex(Me.colTextColour, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.PicImage, 0)
        Me.Controls.SetChildIndex(Me.Label5, 0)
        Me.Controls.SetChildIndex(Me.comImagePosition, 0)
        Me.Controls.SetChildIndex(Me.Label7, 0)
        Me.Controls.SetChildIndex(Me.Label8, 0)
        Me.Controls.SetChildIndex(Me.comKeyType, 0)
        Me.Controls.SetChildIndex(Me.lstOffsets, 0)
        Me.Controls.SetChildIndex(Me.Label9, 0)
        Me.Controls.SetChildIndex(Me.chkSecurityEnabled, 0)
        Me.Controls.SetChildIndex(Me.lstSecurity, 0)
        Me.Controls.SetChildIndex(Me.FontComboBox1, 0)
        Me.Controls.SetChildIndex(Me.Label10, 0)
        Me.Controls.SetChildIndex(Me.comFontSize, 0)
        Me.Controls.SetChildIndex(Me.Label11, 0)
        Me.Controls.SetChildIndex(Me.comFontStyle, 0)
        Me.Controls.SetChildIndex(Me.Label12, 0)
        Me.Controls.SetChildIndex(Me.comImage, 0)
        Me.Controls.SetChildIndex(Me.chkUseItemsDescription, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.comTextPosition, 0)
        Me.Controls.SetChildIndex(Me.lblModifier, 0)
        Me.Controls.SetChildIndex(Me.comModifier, 0)
        Me.Controls.SetChildIndex(Me.lblPromptGroup, 0)
        Me.Controls.SetChildIndex(Me.comPromptGroup, 0)
        CType(Me.PicImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdOK As CustomControl.fsButton
    Friend WithEvents txtKeyText As CustomControl.InputBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents colButtonColour As CustomControl.ColorPicker
    Friend WithEvents lblButtonColour As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents colTextColour As CustomControl.ColorPicker
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents PicImage As System.Windows.Forms.PictureBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents comImagePosition As CustomControl.ComboBoxEx
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents comKeyType As CustomControl.ComboBoxEx
    Friend WithEvents lstOffsets As CustomControl.ListBoxEx
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents lstSecurity As System.Windows.Forms.ListView
    Friend WithEvents chkSecurityEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents FontComboBox1 As CustomControl.FontCombo.FontComboBox
    Friend WithEvents comFontSize As CustomControl.ComboBoxEx
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents comFontStyle As CustomControl.ComboBoxEx
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents comImage As CustomControl.ComboBoxEx
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents chkUseItemsDescription As System.Windows.Forms.CheckBox
    Friend WithEvents comTextPosition As CustomControl.ComboBoxEx
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents comModifier As CustomControl.ComboBoxEx
    Friend WithEvents lblModifier As System.Windows.Forms.Label
    Friend WithEvents comPromptGroup As CustomControl.ComboBoxEx
    Friend WithEvents lblPromptGroup As System.Windows.Forms.Label
End Class
