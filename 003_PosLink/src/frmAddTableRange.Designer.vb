<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAddTableRange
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
        Me.txtTableFrom = New CustomControl.InputBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtTableTo = New CustomControl.InputBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'txtTableFrom
        '
        Me.txtTableFrom.BeepDisabled = False
        Me.txtTableFrom.DecimalPlaces = 0
        Me.txtTableFrom.Location = New System.Drawing.Point(102, 62)
        Me.txtTableFrom.MaxLength = 0
        Me.txtTableFrom.MultiLine = False
        Me.txtTableFrom.Name = "txtTableFrom"
        Me.txtTableFrom.PopupButtonColour = System.Drawing.Color.Empty
        Me.txtTableFrom.PopupColour1 = System.Drawing.Color.Empty
        Me.txtTableFrom.PopupColour2 = System.Drawing.Color.Empty
        Me.txtTableFrom.PopupFontName = Nothing
        Me.txtTableFrom.PopupFontSize = 0!
        Me.txtTableFrom.PopupFontStyle = System.Drawing.FontStyle.Regular
        Me.txtTableFrom.PopupForeColour = System.Drawing.Color.Empty
        Me.txtTableFrom.PopupTheme = CustomControl.fsButton.Themes.Theme1
        Me.txtTableFrom.PopupType = CustomControl.InputBox.MaskOptions.AllCharacters
        Me.txtTableFrom.Size = New System.Drawing.Size(96, 22)
        Me.txtTableFrom.TabIndex = 78
        Me.txtTableFrom.WantButton = True
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(12, 62)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(85, 20)
        Me.Label2.TabIndex = 77
        Me.Label2.Text = "From Table:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtTableTo
        '
        Me.txtTableTo.BeepDisabled = False
        Me.txtTableTo.DecimalPlaces = 0
        Me.txtTableTo.Location = New System.Drawing.Point(272, 62)
        Me.txtTableTo.MaxLength = 0
        Me.txtTableTo.MultiLine = False
        Me.txtTableTo.Name = "txtTableTo"
        Me.txtTableTo.PopupButtonColour = System.Drawing.Color.Empty
        Me.txtTableTo.PopupColour1 = System.Drawing.Color.Empty
        Me.txtTableTo.PopupColour2 = System.Drawing.Color.Empty
        Me.txtTableTo.PopupFontName = Nothing
        Me.txtTableTo.PopupFontSize = 0!
        Me.txtTableTo.PopupFontStyle = System.Drawing.FontStyle.Regular
        Me.txtTableTo.PopupForeColour = System.Drawing.Color.Empty
        Me.txtTableTo.PopupTheme = CustomControl.fsButton.Themes.Theme1
        Me.txtTableTo.PopupType = CustomControl.InputBox.MaskOptions.AllCharacters
        Me.txtTableTo.Size = New System.Drawing.Size(112, 22)
        Me.txtTableTo.TabIndex = 80
        Me.txtTableTo.WantButton = True
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(205, 62)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(61, 22)
        Me.Label3.TabIndex = 79
        Me.Label3.Text = "To Table:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmAddTableRange
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(396, 157)
        Me.Controls.Add(Me.txtTableTo)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtTableFrom)
        Me.Controls.Add(Me.Label2)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmAddTableRange"
        Me.OKButtonVisible = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Title = "Add Table Range"
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtTableFrom, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.txtTableTo, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtTableFrom As CustomControl.InputBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtTableTo As CustomControl.InputBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
End Class
