<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditPluOptionsKey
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
        Me.components = New System.ComponentModel.Container()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtOffset = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtKeyText = New CustomControl.InputBox()
        Me.colButtonColour = New CustomControl.ColorPicker()
        Me.lblButtonColour = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.colTextColour = New CustomControl.ColorPicker()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.PicImage = New System.Windows.Forms.PictureBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.comImagePosition = New CustomControl.ComboBoxEx()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lstOffsets = New CustomControl.ListBoxEx(Me.components)
        Me.lblOffsets = New System.Windows.Forms.Label()
        Me.FontComboBox1 = New CustomControl.FontCombo.FontComboBox()
        Me.comFontSize = New CustomControl.ComboBoxEx()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.comImage = New CustomControl.ComboBoxEx()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.chkFontBold = New System.Windows.Forms.CheckBox()
        Me.lblModifier = New System.Windows.Forms.Label()
        Me.comModifier = New CustomControl.ComboBoxEx()
        Me.txtFactor = New CustomControl.InputBox()
        Me.lblFactor = New System.Windows.Forms.Label()
        Me.FlagsControl1 = New CustomControl.FlagsControl()
        Me.txtFactorPrice = New CustomControl.InputBox()
        Me.lblPrice = New System.Windows.Forms.Label()
        CType(Me.PicImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(48, 76)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 28)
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
        Me.Label6.Location = New System.Drawing.Point(40, 44)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(109, 23)
        Me.Label6.TabIndex = 79
        Me.Label6.Text = "Key No:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtKeyText
        '
        Me.txtKeyText.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtKeyText.Location = New System.Drawing.Point(156, 76)
        Me.txtKeyText.LookFeel = CustomControl.InputBox.enumLookAndFeel.Textbox
        Me.txtKeyText.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtKeyText.Name = "txtKeyText"
        Me.txtKeyText.PopupType = CustomControl.InputBox.MaskOptions.[Default]
        Me.txtKeyText.Size = New System.Drawing.Size(508, 26)
        Me.txtKeyText.TabIndex = 82
        '
        'colButtonColour
        '
        Me.colButtonColour.Location = New System.Drawing.Point(612, 232)
        Me.colButtonColour.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.colButtonColour.Name = "colButtonColour"
        Me.colButtonColour.Size = New System.Drawing.Size(125, 40)
        Me.colButtonColour.TabIndex = 85
        Me.colButtonColour.TextDisplayed = False
        '
        'lblButtonColour
        '
        Me.lblButtonColour.BackColor = System.Drawing.Color.Transparent
        Me.lblButtonColour.Location = New System.Drawing.Point(495, 232)
        Me.lblButtonColour.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblButtonColour.Name = "lblButtonColour"
        Me.lblButtonColour.Size = New System.Drawing.Size(111, 40)
        Me.lblButtonColour.TabIndex = 86
        Me.lblButtonColour.Text = "Button Colour:"
        Me.lblButtonColour.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(495, 280)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(111, 40)
        Me.Label3.TabIndex = 88
        Me.Label3.Text = "Text Colour:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'colTextColour
        '
        Me.colTextColour.Location = New System.Drawing.Point(612, 280)
        Me.colTextColour.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.colTextColour.Name = "colTextColour"
        Me.colTextColour.Size = New System.Drawing.Size(125, 40)
        Me.colTextColour.TabIndex = 87
        Me.colTextColour.TextDisplayed = False
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(502, 328)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(111, 74)
        Me.Label4.TabIndex = 91
        Me.Label4.Text = "Button Image:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PicImage
        '
        Me.PicImage.BackColor = System.Drawing.Color.Transparent
        Me.PicImage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PicImage.Location = New System.Drawing.Point(619, 328)
        Me.PicImage.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.PicImage.Name = "PicImage"
        Me.PicImage.Size = New System.Drawing.Size(118, 74)
        Me.PicImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PicImage.TabIndex = 92
        Me.PicImage.TabStop = False
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Location = New System.Drawing.Point(23, 137)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(125, 26)
        Me.Label5.TabIndex = 94
        Me.Label5.Text = "Image Position:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comImagePosition
        '
        Me.comImagePosition.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comImagePosition.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comImagePosition.FormattingEnabled = True
        Me.comImagePosition.Location = New System.Drawing.Point(155, 137)
        Me.comImagePosition.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.comImagePosition.Name = "comImagePosition"
        Me.comImagePosition.Size = New System.Drawing.Size(279, 25)
        Me.comImagePosition.TabIndex = 95
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(48, 166)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(100, 26)
        Me.Label7.TabIndex = 96
        Me.Label7.Text = "Font Name:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lstOffsets
        '
        Me.lstOffsets.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lstOffsets.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.lstOffsets.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstOffsets.FormattingEnabled = True
        Me.lstOffsets.HilightForeColour = System.Drawing.Color.White
        Me.lstOffsets.LinePadding = 0
        Me.lstOffsets.Location = New System.Drawing.Point(155, 230)
        Me.lstOffsets.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.lstOffsets.MultiSelectMode = False
        Me.lstOffsets.Name = "lstOffsets"
        Me.lstOffsets.SelectedItemData = Nothing
        Me.lstOffsets.Size = New System.Drawing.Size(325, 162)
        Me.lstOffsets.TabIndex = 101
        Me.lstOffsets.ThemeColour = System.Drawing.Color.Empty
        '
        'lblOffsets
        '
        Me.lblOffsets.BackColor = System.Drawing.Color.Transparent
        Me.lblOffsets.Location = New System.Drawing.Point(29, 230)
        Me.lblOffsets.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblOffsets.Name = "lblOffsets"
        Me.lblOffsets.Size = New System.Drawing.Size(118, 24)
        Me.lblOffsets.TabIndex = 102
        Me.lblOffsets.Text = "Key Offset:"
        Me.lblOffsets.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'FontComboBox1
        '
        Me.FontComboBox1.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.FontComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FontComboBox1.FontSize = 10
        Me.FontComboBox1.FormattingEnabled = True
        Me.FontComboBox1.IntegralHeight = False
        Me.FontComboBox1.Location = New System.Drawing.Point(155, 167)
        Me.FontComboBox1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.FontComboBox1.MaxDropDownItems = 20
        Me.FontComboBox1.Name = "FontComboBox1"
        Me.FontComboBox1.SampleString = " - Hello World"
        Me.FontComboBox1.Size = New System.Drawing.Size(204, 25)
        Me.FontComboBox1.TabIndex = 108
        '
        'comFontSize
        '
        Me.comFontSize.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comFontSize.FormattingEnabled = True
        Me.comFontSize.Location = New System.Drawing.Point(474, 167)
        Me.comFontSize.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.comFontSize.Name = "comFontSize"
        Me.comFontSize.Size = New System.Drawing.Size(95, 25)
        Me.comFontSize.TabIndex = 110
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Location = New System.Drawing.Point(367, 167)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(100, 25)
        Me.Label10.TabIndex = 109
        Me.Label10.Text = "Font Size:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comImage
        '
        Me.comImage.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comImage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comImage.FormattingEnabled = True
        Me.comImage.Location = New System.Drawing.Point(155, 107)
        Me.comImage.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.comImage.Name = "comImage"
        Me.comImage.Size = New System.Drawing.Size(382, 25)
        Me.comImage.TabIndex = 114
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Location = New System.Drawing.Point(22, 107)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(125, 26)
        Me.Label12.TabIndex = 113
        Me.Label12.Text = "Image:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkFontBold
        '
        Me.chkFontBold.AutoSize = True
        Me.chkFontBold.BackColor = System.Drawing.Color.Transparent
        Me.chkFontBold.Location = New System.Drawing.Point(578, 170)
        Me.chkFontBold.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chkFontBold.Name = "chkFontBold"
        Me.chkFontBold.Size = New System.Drawing.Size(60, 22)
        Me.chkFontBold.TabIndex = 118
        Me.chkFontBold.Text = "Bold"
        Me.chkFontBold.UseVisualStyleBackColor = False
        '
        'lblModifier
        '
        Me.lblModifier.BackColor = System.Drawing.Color.Transparent
        Me.lblModifier.Location = New System.Drawing.Point(47, 399)
        Me.lblModifier.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblModifier.Name = "lblModifier"
        Me.lblModifier.Size = New System.Drawing.Size(100, 26)
        Me.lblModifier.TabIndex = 119
        Me.lblModifier.Text = "Modifier"
        Me.lblModifier.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comModifier
        '
        Me.comModifier.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comModifier.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comModifier.FormattingEnabled = True
        Me.comModifier.Location = New System.Drawing.Point(154, 400)
        Me.comModifier.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.comModifier.Name = "comModifier"
        Me.comModifier.Size = New System.Drawing.Size(324, 25)
        Me.comModifier.TabIndex = 120
        '
        'txtFactor
        '
        Me.txtFactor.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtFactor.Location = New System.Drawing.Point(155, 198)
        Me.txtFactor.LookFeel = CustomControl.InputBox.enumLookAndFeel.Textbox
        Me.txtFactor.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtFactor.Name = "txtFactor"
        Me.txtFactor.PopupType = CustomControl.InputBox.MaskOptions.Integer
        Me.txtFactor.Size = New System.Drawing.Size(152, 26)
        Me.txtFactor.TabIndex = 122
        '
        'lblFactor
        '
        Me.lblFactor.BackColor = System.Drawing.Color.Transparent
        Me.lblFactor.Location = New System.Drawing.Point(47, 198)
        Me.lblFactor.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblFactor.Name = "lblFactor"
        Me.lblFactor.Size = New System.Drawing.Size(100, 28)
        Me.lblFactor.TabIndex = 121
        Me.lblFactor.Text = "Factor:"
        Me.lblFactor.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'FlagsControl1
        '
        Me.FlagsControl1.Flag = CType(0, Long)
        Me.FlagsControl1.Location = New System.Drawing.Point(13, 433)
        Me.FlagsControl1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.FlagsControl1.Name = "FlagsControl1"
        Me.FlagsControl1.SingleColMode = False
        Me.FlagsControl1.Size = New System.Drawing.Size(772, 209)
        Me.FlagsControl1.TabIndex = 123
        '
        'txtFactorPrice
        '
        Me.txtFactorPrice.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtFactorPrice.DecimalPlaces = 2
        Me.txtFactorPrice.Location = New System.Drawing.Point(476, 198)
        Me.txtFactorPrice.LookFeel = CustomControl.InputBox.enumLookAndFeel.Textbox
        Me.txtFactorPrice.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtFactorPrice.Name = "txtFactorPrice"
        Me.txtFactorPrice.PopupType = CustomControl.InputBox.MaskOptions.Integer
        Me.txtFactorPrice.Size = New System.Drawing.Size(152, 26)
        Me.txtFactorPrice.TabIndex = 125
        '
        'lblPrice
        '
        Me.lblPrice.BackColor = System.Drawing.Color.Transparent
        Me.lblPrice.Location = New System.Drawing.Point(335, 198)
        Me.lblPrice.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblPrice.Name = "lblPrice"
        Me.lblPrice.Size = New System.Drawing.Size(132, 28)
        Me.lblPrice.TabIndex = 124
        Me.lblPrice.Text = "1 x Factor Price:"
        Me.lblPrice.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmEditPluOptionsKey
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(800, 700)
        Me.Controls.Add(Me.txtFactorPrice)
        Me.Controls.Add(Me.lblPrice)
        Me.Controls.Add(Me.FlagsControl1)
        Me.Controls.Add(Me.txtFactor)
        Me.Controls.Add(Me.lblFactor)
        Me.Controls.Add(Me.comModifier)
        Me.Controls.Add(Me.lblModifier)
        Me.Controls.Add(Me.chkFontBold)
        Me.Controls.Add(Me.comImage)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.comFontSize)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.FontComboBox1)
        Me.Controls.Add(Me.lblOffsets)
        Me.Controls.Add(Me.lstOffsets)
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
        Me.Name = "frmEditPluOptionsKey"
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
        Me.Controls.SetChildIndex(Me.lstOffsets, 0)
        Me.Controls.SetChildIndex(Me.lblOffsets, 0)
        Me.Controls.SetChildIndex(Me.FontComboBox1, 0)
        Me.Controls.SetChildIndex(Me.Label10, 0)
        Me.Controls.SetChildIndex(Me.comFontSize, 0)
        Me.Controls.SetChildIndex(Me.Label12, 0)
        Me.Controls.SetChildIndex(Me.comImage, 0)
        Me.Controls.SetChildIndex(Me.chkFontBold, 0)
        Me.Controls.SetChildIndex(Me.lblModifier, 0)
        Me.Controls.SetChildIndex(Me.comModifier, 0)
        Me.Controls.SetChildIndex(Me.lblFactor, 0)
        Me.Controls.SetChildIndex(Me.txtFactor, 0)
        Me.Controls.SetChildIndex(Me.FlagsControl1, 0)
        Me.Controls.SetChildIndex(Me.lblPrice, 0)
        Me.Controls.SetChildIndex(Me.txtFactorPrice, 0)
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
    Friend WithEvents lstOffsets As CustomControl.ListBoxEx
    Friend WithEvents lblOffsets As System.Windows.Forms.Label
    Friend WithEvents FontComboBox1 As CustomControl.FontCombo.FontComboBox
    Friend WithEvents comFontSize As CustomControl.ComboBoxEx
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents comImage As CustomControl.ComboBoxEx
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents chkFontBold As System.Windows.Forms.CheckBox
    Friend WithEvents lblModifier As System.Windows.Forms.Label
    Friend WithEvents comModifier As CustomControl.ComboBoxEx
    Friend WithEvents txtFactor As CustomControl.InputBox
    Friend WithEvents lblFactor As System.Windows.Forms.Label
    Friend WithEvents FlagsControl1 As CustomControl.FlagsControl
    Friend WithEvents txtFactorPrice As CustomControl.InputBox
    Friend WithEvents lblPrice As System.Windows.Forms.Label
End Class
