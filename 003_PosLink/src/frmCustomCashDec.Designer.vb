<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCustomCashDec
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
        Me.comMedia = New CustomControl.ComboBoxEx()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtDescription = New CustomControl.InputBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtFactor = New CustomControl.InputBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.chkEntryByValue = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(15, 33)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(164, 21)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Custom Cash No:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(185, 33)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(83, 21)
        Me.txtOffset.TabIndex = 76
        '
        'comMedia
        '
        Me.comMedia.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comMedia.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comMedia.FormattingEnabled = True
        Me.comMedia.Location = New System.Drawing.Point(185, 83)
        Me.comMedia.Name = "comMedia"
        Me.comMedia.SelectedItemData = Nothing
        Me.comMedia.SelectedItemData2 = Nothing
        Me.comMedia.Size = New System.Drawing.Size(185, 22)
        Me.comMedia.TabIndex = 80
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(94, 83)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(85, 22)
        Me.Label2.TabIndex = 79
        Me.Label2.Text = "Media:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDescription
        '
        Me.txtDescription.BeepDisabled = False
        Me.txtDescription.DallasFilterEnabled = False
        Me.txtDescription.DecimalPlaces = 0
        Me.txtDescription.Location = New System.Drawing.Point(185, 59)
        Me.txtDescription.MaxLength = 0
        Me.txtDescription.MultiLine = False
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupButtonColour = System.Drawing.Color.Empty
        Me.txtDescription.PopupColour1 = System.Drawing.Color.Empty
        Me.txtDescription.PopupColour2 = System.Drawing.Color.Empty
        Me.txtDescription.PopupFontName = Nothing
        Me.txtDescription.PopupFontSize = 0!
        Me.txtDescription.PopupFontStyle = System.Drawing.FontStyle.Regular
        Me.txtDescription.PopupForeColour = System.Drawing.Color.Empty
        Me.txtDescription.PopupTheme = CustomControl.fsButton.Themes.Custom
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.AlphaKeyboard
        Me.txtDescription.Size = New System.Drawing.Size(329, 22)
        Me.txtDescription.SwipeCardFilterEnabled = False
        Me.txtDescription.TabIndex = 78
        Me.txtDescription.WantButton = True
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(94, 59)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(85, 23)
        Me.Label7.TabIndex = 77
        Me.Label7.Text = "Description"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtFactor
        '
        Me.txtFactor.BeepDisabled = False
        Me.txtFactor.DallasFilterEnabled = False
        Me.txtFactor.DecimalPlaces = 2
        Me.txtFactor.Location = New System.Drawing.Point(185, 108)
        Me.txtFactor.MaxLength = 10
        Me.txtFactor.MultiLine = False
        Me.txtFactor.Name = "txtFactor"
        Me.txtFactor.PopupButtonColour = System.Drawing.Color.Empty
        Me.txtFactor.PopupColour1 = System.Drawing.Color.Empty
        Me.txtFactor.PopupColour2 = System.Drawing.Color.Empty
        Me.txtFactor.PopupFontName = Nothing
        Me.txtFactor.PopupFontSize = 0!
        Me.txtFactor.PopupFontStyle = System.Drawing.FontStyle.Regular
        Me.txtFactor.PopupForeColour = System.Drawing.Color.Empty
        Me.txtFactor.PopupTheme = CustomControl.fsButton.Themes.Custom
        Me.txtFactor.PopupType = CustomControl.InputBox.MaskOptions.NumericKeyboard
        Me.txtFactor.Size = New System.Drawing.Size(97, 22)
        Me.txtFactor.SwipeCardFilterEnabled = False
        Me.txtFactor.TabIndex = 98
        Me.txtFactor.WantButton = True
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(43, 108)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(136, 22)
        Me.Label12.TabIndex = 97
        Me.Label12.Text = "Factor:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkEntryByValue
        '
        Me.chkEntryByValue.AutoSize = True
        Me.chkEntryByValue.Location = New System.Drawing.Point(185, 142)
        Me.chkEntryByValue.Name = "chkEntryByValue"
        Me.chkEntryByValue.Size = New System.Drawing.Size(103, 19)
        Me.chkEntryByValue.TabIndex = 99
        Me.chkEntryByValue.Text = "Entry By Value"
        Me.chkEntryByValue.UseVisualStyleBackColor = True
        '
        'frmCustomCashDec
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(603, 262)
        Me.Controls.Add(Me.chkEntryByValue)
        Me.Controls.Add(Me.txtFactor)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.comMedia)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmCustomCashDec"
        Me.OKButtonVisible = True
        Me.Title = "Custom Cash Dec"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label7, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.comMedia, 0)
        Me.Controls.SetChildIndex(Me.Label12, 0)
        Me.Controls.SetChildIndex(Me.txtFactor, 0)
        Me.Controls.SetChildIndex(Me.chkEntryByValue, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents comMedia As CustomControl.ComboBoxEx
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtFactor As CustomControl.InputBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents chkEntryByValue As System.Windows.Forms.CheckBox
End Class
