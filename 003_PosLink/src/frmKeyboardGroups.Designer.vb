<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmKeyboardGroups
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
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtOffset = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.comTheme = New CustomControl.ComboBoxEx
        Me.txtDescription = New CustomControl.InputBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.comFontStyle = New CustomControl.ComboBoxEx
        Me.Label47 = New System.Windows.Forms.Label
        Me.comFontSize = New CustomControl.ComboBoxEx
        Me.Label60 = New System.Windows.Forms.Label
        Me.FontComboBox1 = New CustomControl.FontCombo.FontComboBox
        Me.Label61 = New System.Windows.Forms.Label
        Me.Label45 = New System.Windows.Forms.Label
        Me.btnButtonTextColour = New CustomControl.ColorPicker
        Me.Label44 = New System.Windows.Forms.Label
        Me.btnButtonColour = New CustomControl.ColorPicker
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(63, 37)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(85, 19)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Group No:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(153, 37)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(83, 21)
        Me.txtOffset.TabIndex = 76
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(5, 90)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(142, 22)
        Me.Label2.TabIndex = 86
        Me.Label2.Text = "Theme:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comTheme
        '
        Me.comTheme.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTheme.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTheme.FormattingEnabled = True
        Me.comTheme.Location = New System.Drawing.Point(153, 90)
        Me.comTheme.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comTheme.Name = "comTheme"
        Me.comTheme.Size = New System.Drawing.Size(233, 22)
        Me.comTheme.TabIndex = 85
        '
        'txtDescription
        '
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.Location = New System.Drawing.Point(153, 65)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.MattFlat
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtDescription.Size = New System.Drawing.Size(272, 20)
        Me.txtDescription.TabIndex = 81
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(11, 65)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(136, 20)
        Me.Label7.TabIndex = 77
        Me.Label7.Text = "Description:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comFontStyle
        '
        Me.comFontStyle.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comFontStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comFontStyle.FormattingEnabled = True
        Me.comFontStyle.Location = New System.Drawing.Point(153, 169)
        Me.comFontStyle.Name = "comFontStyle"
        Me.comFontStyle.Size = New System.Drawing.Size(138, 22)
        Me.comFontStyle.TabIndex = 124
        '
        'Label47
        '
        Me.Label47.BackColor = System.Drawing.Color.Transparent
        Me.Label47.Location = New System.Drawing.Point(73, 169)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(78, 21)
        Me.Label47.TabIndex = 123
        Me.Label47.Text = "Font Style:"
        Me.Label47.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comFontSize
        '
        Me.comFontSize.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comFontSize.FormattingEnabled = True
        Me.comFontSize.Location = New System.Drawing.Point(153, 143)
        Me.comFontSize.Name = "comFontSize"
        Me.comFontSize.Size = New System.Drawing.Size(138, 22)
        Me.comFontSize.TabIndex = 122
        '
        'Label60
        '
        Me.Label60.BackColor = System.Drawing.Color.Transparent
        Me.Label60.Location = New System.Drawing.Point(73, 143)
        Me.Label60.Name = "Label60"
        Me.Label60.Size = New System.Drawing.Size(78, 21)
        Me.Label60.TabIndex = 121
        Me.Label60.Text = "Font Size:"
        Me.Label60.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'FontComboBox1
        '
        Me.FontComboBox1.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.FontComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FontComboBox1.FontSize = 10
        Me.FontComboBox1.FormattingEnabled = True
        Me.FontComboBox1.IntegralHeight = False
        Me.FontComboBox1.Location = New System.Drawing.Point(153, 117)
        Me.FontComboBox1.MaxDropDownItems = 20
        Me.FontComboBox1.Name = "FontComboBox1"
        Me.FontComboBox1.SampleString = " - Hello World"
        Me.FontComboBox1.Size = New System.Drawing.Size(200, 22)
        Me.FontComboBox1.TabIndex = 120
        '
        'Label61
        '
        Me.Label61.BackColor = System.Drawing.Color.Transparent
        Me.Label61.Location = New System.Drawing.Point(73, 116)
        Me.Label61.Name = "Label61"
        Me.Label61.Size = New System.Drawing.Size(78, 22)
        Me.Label61.TabIndex = 119
        Me.Label61.Text = "Font Name:"
        Me.Label61.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label45
        '
        Me.Label45.Location = New System.Drawing.Point(54, 229)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(93, 26)
        Me.Label45.TabIndex = 128
        Me.Label45.Text = "Text Colour:"
        Me.Label45.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnButtonTextColour
        '
        Me.btnButtonTextColour.Location = New System.Drawing.Point(153, 229)
        Me.btnButtonTextColour.Name = "btnButtonTextColour"
        Me.btnButtonTextColour.Size = New System.Drawing.Size(80, 26)
        Me.btnButtonTextColour.TabIndex = 127
        Me.btnButtonTextColour.TextDisplayed = False
        '
        'Label44
        '
        Me.Label44.Location = New System.Drawing.Point(54, 197)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(93, 26)
        Me.Label44.TabIndex = 126
        Me.Label44.Text = "Button Colour:"
        Me.Label44.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnButtonColour
        '
        Me.btnButtonColour.Location = New System.Drawing.Point(153, 197)
        Me.btnButtonColour.Name = "btnButtonColour"
        Me.btnButtonColour.Size = New System.Drawing.Size(80, 26)
        Me.btnButtonColour.TabIndex = 125
        Me.btnButtonColour.TextDisplayed = False
        '
        'frmKeyboardGroups
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(603, 483)
        Me.Controls.Add(Me.Label45)
        Me.Controls.Add(Me.btnButtonTextColour)
        Me.Controls.Add(Me.Label44)
        Me.Controls.Add(Me.btnButtonColour)
        Me.Controls.Add(Me.comFontStyle)
        Me.Controls.Add(Me.Label47)
        Me.Controls.Add(Me.comFontSize)
        Me.Controls.Add(Me.Label60)
        Me.Controls.Add(Me.FontComboBox1)
        Me.Controls.Add(Me.Label61)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.comTheme)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmKeyboardGroups"
        Me.OKButtonVisible = True
        Me.Title = "Keyboard Groups"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label7, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.comTheme, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.Label61, 0)
        Me.Controls.SetChildIndex(Me.FontComboBox1, 0)
        Me.Controls.SetChildIndex(Me.Label60, 0)
        Me.Controls.SetChildIndex(Me.comFontSize, 0)
        Me.Controls.SetChildIndex(Me.Label47, 0)
        Me.Controls.SetChildIndex(Me.comFontStyle, 0)
        Me.Controls.SetChildIndex(Me.btnButtonColour, 0)
        Me.Controls.SetChildIndex(Me.Label44, 0)
        Me.Controls.SetChildIndex(Me.btnButtonTextColour, 0)
        Me.Controls.SetChildIndex(Me.Label45, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents comTheme As CustomControl.ComboBoxEx
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents comFontStyle As CustomControl.ComboBoxEx
    Friend WithEvents Label47 As System.Windows.Forms.Label
    Friend WithEvents comFontSize As CustomControl.ComboBoxEx
    Friend WithEvents Label60 As System.Windows.Forms.Label
    Friend WithEvents FontComboBox1 As CustomControl.FontCombo.FontComboBox
    Friend WithEvents Label61 As System.Windows.Forms.Label
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents btnButtonTextColour As CustomControl.ColorPicker
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents btnButtonColour As CustomControl.ColorPicker
End Class
