<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCID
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
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtOffset = New System.Windows.Forms.TextBox
        Me.txtDescription = New CustomControl.InputBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtCurrencySymbol = New CustomControl.InputBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(64, 31)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(85, 19)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "CID No:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(154, 31)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(83, 21)
        Me.txtOffset.TabIndex = 76
        '
        'txtDescription
        '
        Me.txtDescription.BeepDisabled = False
        Me.txtDescription.DallasFilterEnabled = False
        Me.txtDescription.DecimalPlaces = 0
        Me.txtDescription.Location = New System.Drawing.Point(154, 56)
        Me.txtDescription.MaxLength = 0
        Me.txtDescription.MultiLine = False
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupButtonColour = System.Drawing.Color.Empty
        Me.txtDescription.PopupColour1 = System.Drawing.Color.Empty
        Me.txtDescription.PopupColour2 = System.Drawing.Color.Empty
        Me.txtDescription.PopupFontName = Nothing
        Me.txtDescription.PopupFontSize = 0.0!
        Me.txtDescription.PopupFontStyle = System.Drawing.FontStyle.Regular
        Me.txtDescription.PopupForeColour = System.Drawing.Color.Empty
        Me.txtDescription.PopupTheme = CustomControl.fsButton.Themes.SystemDefault
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.Default
        Me.txtDescription.Size = New System.Drawing.Size(329, 20)
        Me.txtDescription.SwipeCardFilterEnabled = False
        Me.txtDescription.TabIndex = 78
        Me.txtDescription.Title = ""
        Me.txtDescription.WantButton = True
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(48, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 17)
        Me.Label2.TabIndex = 77
        Me.Label2.Text = "Description:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCurrencySymbol
        '
        Me.txtCurrencySymbol.BeepDisabled = False
        Me.txtCurrencySymbol.DallasFilterEnabled = False
        Me.txtCurrencySymbol.DecimalPlaces = 0
        Me.txtCurrencySymbol.Location = New System.Drawing.Point(154, 82)
        Me.txtCurrencySymbol.MaxLength = 10
        Me.txtCurrencySymbol.MultiLine = False
        Me.txtCurrencySymbol.Name = "txtCurrencySymbol"
        Me.txtCurrencySymbol.PopupButtonColour = System.Drawing.Color.Empty
        Me.txtCurrencySymbol.PopupColour1 = System.Drawing.Color.Empty
        Me.txtCurrencySymbol.PopupColour2 = System.Drawing.Color.Empty
        Me.txtCurrencySymbol.PopupFontName = Nothing
        Me.txtCurrencySymbol.PopupFontSize = 0.0!
        Me.txtCurrencySymbol.PopupFontStyle = System.Drawing.FontStyle.Regular
        Me.txtCurrencySymbol.PopupForeColour = System.Drawing.Color.Empty
        Me.txtCurrencySymbol.PopupTheme = CustomControl.fsButton.Themes.SystemDefault
        Me.txtCurrencySymbol.PopupType = CustomControl.InputBox.MaskOptions.Default
        Me.txtCurrencySymbol.Size = New System.Drawing.Size(106, 20)
        Me.txtCurrencySymbol.SwipeCardFilterEnabled = False
        Me.txtCurrencySymbol.TabIndex = 80
        Me.txtCurrencySymbol.Title = ""
        Me.txtCurrencySymbol.WantButton = True
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(12, 82)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(136, 17)
        Me.Label3.TabIndex = 79
        Me.Label3.Text = "Currency Symbol:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmCID
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(603, 318)
        Me.Controls.Add(Me.txtCurrencySymbol)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmCID"
        Me.OKButtonVisible = True
        Me.Title = "CID Descriptions"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.txtCurrencySymbol, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtCurrencySymbol As CustomControl.InputBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
End Class
