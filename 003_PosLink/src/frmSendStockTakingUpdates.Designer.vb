<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSendStockTakingUpdates
    Inherits frmPopupBase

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
        Me.KeyPadControl1 = New CustomControl.Keypad
        Me.SuspendLayout()
        '
        'KeyPadControl1
        '
        Me.KeyPadControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.KeyPadControl1.BackColor = System.Drawing.Color.Transparent
        Me.KeyPadControl1.BeepDisabled = False
        Me.KeyPadControl1.ButtonTheme = CustomControl.fsButton.Themes.theme9
        Me.KeyPadControl1.Cols = 3
        Me.KeyPadControl1.DecimalPlaces = 0
        Me.KeyPadControl1.DisplayControl = Nothing
        Me.KeyPadControl1.EnableRaisingEvents = True
        Me.KeyPadControl1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.KeyPadControl1.FontName = "Microsoft Sans Serif"
        Me.KeyPadControl1.FontSize = 10.0!
        Me.KeyPadControl1.FontStyle = System.Drawing.FontStyle.Regular
        Me.KeyPadControl1.Location = New System.Drawing.Point(80, 409)
        Me.KeyPadControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.KeyPadControl1.Mask = CustomControl.Keypad.eMaskOptions.AlphaNumeric
        Me.KeyPadControl1.MaxEntryLength = 0
        Me.KeyPadControl1.MaxValue = CType(0, Long)
        Me.KeyPadControl1.MinEntryLength = 0
        Me.KeyPadControl1.MouseEventsDisabled = False
        Me.KeyPadControl1.Name = "KeyPadControl1"
        Me.KeyPadControl1.Password = False
        Me.KeyPadControl1.Rows = 1
        Me.KeyPadControl1.Size = New System.Drawing.Size(437, 60)
        Me.KeyPadControl1.SizeToFit = False
        Me.KeyPadControl1.TabIndex = 7
        Me.KeyPadControl1.Value = ""
        Me.KeyPadControl1.WantABCText = False
        '
        'frmSendStockTakingUpdates
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(605, 507)
        Me.Controls.Add(Me.KeyPadControl1)
        Me.DeleteButtonText = "Clear"
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmSendStockTakingUpdates"
        Me.WantExitButton = False
        Me.WantOKButton = False
        Me.Controls.SetChildIndex(Me.KeyPadControl1, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents KeyPadControl1 As CustomControl.Keypad
End Class
