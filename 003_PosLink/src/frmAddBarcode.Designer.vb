<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAddBarcode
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
        Me.txtBarcode = New CustomControl.InputBox()
        Me.SuspendLayout()
        '
        'txtBarcode
        '
        Me.txtBarcode.BeepDisabled = False
        Me.txtBarcode.DecimalPlaces = 0
        Me.txtBarcode.Location = New System.Drawing.Point(16, 58)
        Me.txtBarcode.MaxLength = 0
        Me.txtBarcode.MultiLine = False
        Me.txtBarcode.Name = "txtBarcode"
        Me.txtBarcode.PopupButtonColour = System.Drawing.Color.Empty
        Me.txtBarcode.PopupColour1 = System.Drawing.Color.Empty
        Me.txtBarcode.PopupColour2 = System.Drawing.Color.Empty
        Me.txtBarcode.PopupFontName = Nothing
        Me.txtBarcode.PopupFontSize = 0!
        Me.txtBarcode.PopupFontStyle = System.Drawing.FontStyle.Regular
        Me.txtBarcode.PopupForeColour = System.Drawing.Color.Empty
        Me.txtBarcode.PopupTheme = CustomControl.fsButton.Themes.Custom
        Me.txtBarcode.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtBarcode.Size = New System.Drawing.Size(360, 22)
        Me.txtBarcode.TabIndex = 70
        Me.txtBarcode.WantButton = True
        '
        'frmAddBarcode
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(386, 149)
        Me.Controls.Add(Me.txtBarcode)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmAddBarcode"
        Me.OKButtonVisible = True
        Me.Title = "Enter New Barcode"
        Me.Controls.SetChildIndex(Me.txtBarcode, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtBarcode As CustomControl.InputBox
End Class
