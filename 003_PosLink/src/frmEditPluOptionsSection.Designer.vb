<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditPluOptionsSection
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
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtOffset = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtKeyText = New CustomControl.InputBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.colTextColour = New CustomControl.ColorPicker()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.PicImage = New System.Windows.Forms.PictureBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.comImagePosition = New CustomControl.ComboBoxEx()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.FontComboBox1 = New CustomControl.FontCombo.FontComboBox()
        Me.comFontSize = New CustomControl.ComboBoxEx()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.comImage = New CustomControl.ComboBoxEx()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.chkFontBold = New System.Windows.Forms.CheckBox()
        Me.FlagsControl1 = New CustomControl.FlagsControl()
        Me.txtFreeItems = New CustomControl.InputBox()
        Me.Label1 = New System.Windows.Forms.Label()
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
        Me.txtKeyText.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtKeyText.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtKeyText.Name = "txtKeyText"
        Me.txtKeyText.PopupType = CustomControl.InputBox.MaskOptions.[Default]
        Me.txtKeyText.Size = New System.Drawing.Size(508, 26)
        Me.txtKeyText.TabIndex = 82
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(39, 109)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(111, 40)
        Me.Label3.TabIndex = 88
        Me.Label3.Text = "Text Colour:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'colTextColour
        '
        Me.colTextColour.Location = New System.Drawing.Point(156, 109)
        Me.colTextColour.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.colTextColour.Name = "colTextColour"
        Me.colTextColour.Size = New System.Drawing.Size(125, 40)
        Me.colTextColour.TabIndex = 87
        Me.colTextColour.TextDisplayed = False
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(548, 109)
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
        Me.PicImage.Location = New System.Drawing.Point(665, 109)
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
        Me.Label5.Location = New System.Drawing.Point(24, 191)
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
        Me.comImagePosition.Location = New System.Drawing.Point(156, 191)
        Me.comImagePosition.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.comImagePosition.Name = "comImagePosition"
        Me.comImagePosition.Size = New System.Drawing.Size(383, 25)
        Me.comImagePosition.TabIndex = 95
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(49, 220)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(100, 26)
        Me.Label7.TabIndex = 96
        Me.Label7.Text = "Font Name:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'FontComboBox1
        '
        Me.FontComboBox1.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.FontComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FontComboBox1.FontSize = 10
        Me.FontComboBox1.FormattingEnabled = True
        Me.FontComboBox1.IntegralHeight = False
        Me.FontComboBox1.Location = New System.Drawing.Point(156, 221)
        Me.FontComboBox1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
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
        Me.comFontSize.Location = New System.Drawing.Point(156, 251)
        Me.comFontSize.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.comFontSize.Name = "comFontSize"
        Me.comFontSize.Size = New System.Drawing.Size(95, 25)
        Me.comFontSize.TabIndex = 110
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Location = New System.Drawing.Point(49, 251)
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
        Me.comImage.Location = New System.Drawing.Point(156, 161)
        Me.comImage.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.comImage.Name = "comImage"
        Me.comImage.Size = New System.Drawing.Size(382, 25)
        Me.comImage.TabIndex = 114
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Location = New System.Drawing.Point(23, 161)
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
        Me.chkFontBold.Location = New System.Drawing.Point(260, 254)
        Me.chkFontBold.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chkFontBold.Name = "chkFontBold"
        Me.chkFontBold.Size = New System.Drawing.Size(60, 22)
        Me.chkFontBold.TabIndex = 118
        Me.chkFontBold.Text = "Bold"
        Me.chkFontBold.UseVisualStyleBackColor = False
        '
        'FlagsControl1
        '
        Me.FlagsControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlagsControl1.Flag = 0
        Me.FlagsControl1.Location = New System.Drawing.Point(53, 331)
        Me.FlagsControl1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.FlagsControl1.Name = "FlagsControl1"
        Me.FlagsControl1.SingleColMode = False
        Me.FlagsControl1.Size = New System.Drawing.Size(728, 250)
        Me.FlagsControl1.TabIndex = 119
        '
        'txtFreeItems
        '
        Me.txtFreeItems.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtFreeItems.Location = New System.Drawing.Point(156, 284)
        Me.txtFreeItems.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtFreeItems.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtFreeItems.Name = "txtFreeItems"
        Me.txtFreeItems.PopupType = CustomControl.InputBox.MaskOptions.NUMERIC
        Me.txtFreeItems.Size = New System.Drawing.Size(180, 26)
        Me.txtFreeItems.TabIndex = 121
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(48, 284)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 28)
        Me.Label1.TabIndex = 120
        Me.Label1.Text = "Free Items:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmEditPluOptionsSection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(800, 600)
        Me.Controls.Add(Me.txtFreeItems)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.FlagsControl1)
        Me.Controls.Add(Me.chkFontBold)
        Me.Controls.Add(Me.comImage)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.comFontSize)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.FontComboBox1)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.comImagePosition)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.PicImage)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.colTextColour)
        Me.Controls.Add(Me.txtKeyText)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "frmEditPluOptionsSection"
        Me.OKButtonVisible = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Title = "Edit Key"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtKeyText, 0)
        Me.Controls.SetChildIndex(Me.colTextColour, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.PicImage, 0)
        Me.Controls.SetChildIndex(Me.Label5, 0)
        Me.Controls.SetChildIndex(Me.comImagePosition, 0)
        Me.Controls.SetChildIndex(Me.Label7, 0)
        Me.Controls.SetChildIndex(Me.FontComboBox1, 0)
        Me.Controls.SetChildIndex(Me.Label10, 0)
        Me.Controls.SetChildIndex(Me.comFontSize, 0)
        Me.Controls.SetChildIndex(Me.Label12, 0)
        Me.Controls.SetChildIndex(Me.comImage, 0)
        Me.Controls.SetChildIndex(Me.chkFontBold, 0)
        Me.Controls.SetChildIndex(Me.FlagsControl1, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.txtFreeItems, 0)
        CType(Me.PicImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdOK As CustomControl.fsButton
    Friend WithEvents txtKeyText As CustomControl.InputBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents colTextColour As CustomControl.ColorPicker
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents PicImage As System.Windows.Forms.PictureBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents comImagePosition As CustomControl.ComboBoxEx
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents FontComboBox1 As CustomControl.FontCombo.FontComboBox
    Friend WithEvents comFontSize As CustomControl.ComboBoxEx
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents comImage As CustomControl.ComboBoxEx
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents chkFontBold As System.Windows.Forms.CheckBox
    Friend WithEvents FlagsControl1 As CustomControl.FlagsControl
    Friend WithEvents txtFreeItems As CustomControl.InputBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
