<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetBrightness
    Inherits PosLink.frmPopupBase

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
        Me.UpDownEx1 = New CustomControl.UpDownEx()
        Me.SuspendLayout()
        '
        'UpDownEx1
        '
        Me.UpDownEx1.BackgroundColour = System.Drawing.Color.White
        Me.UpDownEx1.BeepDisabled = False
        Me.UpDownEx1.ButtonColour = System.Drawing.Color.Empty
        Me.UpDownEx1.ButtonPosition = CustomControl.UpDownEx.eButtonPos.eRight
        Me.UpDownEx1.ButtonTextColour = System.Drawing.Color.Empty
        Me.UpDownEx1.ButtonTheme = CType(0, CustomControl.fsButton.Themes)
        Me.UpDownEx1.Location = New System.Drawing.Point(13, 50)
        Me.UpDownEx1.MaxDropItems = 10
        Me.UpDownEx1.Name = "UpDownEx1"
        Me.UpDownEx1.Size = New System.Drawing.Size(327, 140)
        Me.UpDownEx1.TabIndex = 7
        Me.UpDownEx1.Text = "UpDownEx1"
        Me.UpDownEx1.Value = CType(0, Long)
        '
        'frmSetBrightness
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(355, 260)
        Me.Controls.Add(Me.UpDownEx1)
        Me.Margin = New System.Windows.Forms.Padding(8, 10, 8, 10)
        Me.Name = "frmSetBrightness"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Title = "Brightness"
        Me.Controls.SetChildIndex(Me.UpDownEx1, 0)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents UpDownEx1 As CustomControl.UpDownEx
End Class
