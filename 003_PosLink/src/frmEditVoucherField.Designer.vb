<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditVoucherField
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
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtFieldText = New CustomControl.InputBox
        Me.chkdblHeight = New System.Windows.Forms.CheckBox
        Me.chkDblWidth = New System.Windows.Forms.CheckBox
        Me.chkBold = New System.Windows.Forms.CheckBox
        Me.comAlignment = New CustomControl.ComboBoxEx
        Me.Label5 = New System.Windows.Forms.Label
        Me.lblFieldType = New System.Windows.Forms.Label
        Me.txtFieldType = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(62, 83)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(40, 21)
        Me.Label2.TabIndex = 81
        Me.Label2.Text = "Text:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtFieldText
        '
        Me.txtFieldText.BeepDisabled = False
        Me.txtFieldText.DallasFilterEnabled = False
        Me.txtFieldText.DecimalPlaces = 0
        Me.txtFieldText.Location = New System.Drawing.Point(109, 83)
        Me.txtFieldText.MaxLength = 0
        Me.txtFieldText.MultiLine = False
        Me.txtFieldText.Name = "txtFieldText"
        Me.txtFieldText.PopupButtonColour = System.Drawing.Color.Empty
        Me.txtFieldText.PopupColour1 = System.Drawing.Color.Empty
        Me.txtFieldText.PopupColour2 = System.Drawing.Color.Empty
        Me.txtFieldText.PopupFontName = Nothing
        Me.txtFieldText.PopupFontSize = 0
        Me.txtFieldText.PopupFontStyle = System.Drawing.FontStyle.Regular
        Me.txtFieldText.PopupForeColour = System.Drawing.Color.Empty
        Me.txtFieldText.PopupTheme = CustomControl.fsButton.Themes.Cancel
        Me.txtFieldText.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtFieldText.Size = New System.Drawing.Size(385, 21)
        Me.txtFieldText.SwipeCardFilterEnabled = False
        Me.txtFieldText.TabIndex = 82
        Me.txtFieldText.Title = ""
        Me.txtFieldText.WantButton = True
        '
        'chkdblHeight
        '
        Me.chkdblHeight.AutoSize = True
        Me.chkdblHeight.BackColor = System.Drawing.Color.Transparent
        Me.chkdblHeight.Location = New System.Drawing.Point(109, 145)
        Me.chkdblHeight.Name = "chkdblHeight"
        Me.chkdblHeight.Size = New System.Drawing.Size(105, 19)
        Me.chkdblHeight.TabIndex = 105
        Me.chkdblHeight.Text = "Double Height"
        Me.chkdblHeight.UseVisualStyleBackColor = False
        '
        'chkDblWidth
        '
        Me.chkDblWidth.AutoSize = True
        Me.chkDblWidth.BackColor = System.Drawing.Color.Transparent
        Me.chkDblWidth.Location = New System.Drawing.Point(109, 170)
        Me.chkDblWidth.Name = "chkDblWidth"
        Me.chkDblWidth.Size = New System.Drawing.Size(100, 19)
        Me.chkDblWidth.TabIndex = 106
        Me.chkDblWidth.Text = "Double Width"
        Me.chkDblWidth.UseVisualStyleBackColor = False
        '
        'chkBold
        '
        Me.chkBold.AutoSize = True
        Me.chkBold.BackColor = System.Drawing.Color.Transparent
        Me.chkBold.Location = New System.Drawing.Point(109, 195)
        Me.chkBold.Name = "chkBold"
        Me.chkBold.Size = New System.Drawing.Size(51, 19)
        Me.chkBold.TabIndex = 107
        Me.chkBold.Text = "Bold"
        Me.chkBold.UseVisualStyleBackColor = False
        '
        'comAlignment
        '
        Me.comAlignment.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comAlignment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comAlignment.FormattingEnabled = True
        Me.comAlignment.Location = New System.Drawing.Point(109, 108)
        Me.comAlignment.Name = "comAlignment"
        Me.comAlignment.SelectedItemData = Nothing
        Me.comAlignment.SelectedItemData2 = Nothing
        Me.comAlignment.Size = New System.Drawing.Size(289, 22)
        Me.comAlignment.TabIndex = 109
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Location = New System.Drawing.Point(6, 108)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(97, 22)
        Me.Label5.TabIndex = 108
        Me.Label5.Text = "Alignment:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblFieldType
        '
        Me.lblFieldType.BackColor = System.Drawing.Color.Transparent
        Me.lblFieldType.Location = New System.Drawing.Point(6, 57)
        Me.lblFieldType.Name = "lblFieldType"
        Me.lblFieldType.Size = New System.Drawing.Size(97, 21)
        Me.lblFieldType.TabIndex = 110
        Me.lblFieldType.Text = "Field Type:"
        Me.lblFieldType.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtFieldType
        '
        Me.txtFieldType.Location = New System.Drawing.Point(109, 57)
        Me.txtFieldType.Name = "txtFieldType"
        Me.txtFieldType.ReadOnly = True
        Me.txtFieldType.Size = New System.Drawing.Size(316, 21)
        Me.txtFieldType.TabIndex = 111
        '
        'frmEditVoucherField
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(528, 281)
        Me.Controls.Add(Me.txtFieldType)
        Me.Controls.Add(Me.lblFieldType)
        Me.Controls.Add(Me.comAlignment)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.chkBold)
        Me.Controls.Add(Me.chkDblWidth)
        Me.Controls.Add(Me.chkdblHeight)
        Me.Controls.Add(Me.txtFieldText)
        Me.Controls.Add(Me.Label2)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmEditVoucherField"
        Me.OKButtonVisible = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Title = "Edit Field"
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtFieldText, 0)
        Me.Controls.SetChildIndex(Me.chkdblHeight, 0)
        Me.Controls.SetChildIndex(Me.chkDblWidth, 0)
        Me.Controls.SetChildIndex(Me.chkBold, 0)
        Me.Controls.SetChildIndex(Me.Label5, 0)
        Me.Controls.SetChildIndex(Me.comAlignment, 0)
        Me.Controls.SetChildIndex(Me.lblFieldType, 0)
        Me.Controls.SetChildIndex(Me.txtFieldType, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdOK As CustomControl.fsButton
    Friend WithEvents txtFieldText As CustomControl.InputBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents chkdblHeight As System.Windows.Forms.CheckBox
    Friend WithEvents chkDblWidth As System.Windows.Forms.CheckBox
    Friend WithEvents chkBold As System.Windows.Forms.CheckBox
    Friend WithEvents comAlignment As CustomControl.ComboBoxEx
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblFieldType As System.Windows.Forms.Label
    Friend WithEvents txtFieldType As System.Windows.Forms.TextBox
End Class
