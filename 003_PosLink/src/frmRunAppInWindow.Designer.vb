<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRunAppInWindow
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
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.InputKeyboard1 = New CustomControl.OnScreenKeyboard()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Location = New System.Drawing.Point(3, 5)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(850, 432)
        Me.Panel1.TabIndex = 6
        '
        'InputKeyboard1
        '
        Me.InputKeyboard1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InputKeyboard1.ArrowKeys = False
        Me.InputKeyboard1.BackColor = System.Drawing.Color.Transparent
        Me.InputKeyboard1.BeepDisabled = False
        Me.InputKeyboard1.ButtonColour = System.Drawing.Color.LightGray
        Me.InputKeyboard1.ButtonTheme = CustomControl.fsButton.Themes.WINDOWS7
        Me.InputKeyboard1.CapsLock = False
        Me.InputKeyboard1.DontShiftNumbers = False
        Me.InputKeyboard1.FocusControl = Nothing
        Me.InputKeyboard1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InputKeyboard1.KeyPadding = 0
        Me.InputKeyboard1.Location = New System.Drawing.Point(3, 442)
        Me.InputKeyboard1.MainWindowHandle = CType(0, Long)
        Me.InputKeyboard1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.InputKeyboard1.MaxChars = CType(0, Long)
        Me.InputKeyboard1.MultiLine = False
        Me.InputKeyboard1.Name = "InputKeyboard1"
        Me.InputKeyboard1.ShowCaps = True
        Me.InputKeyboard1.Size = New System.Drawing.Size(850, 191)
        Me.InputKeyboard1.SuspendPaint = False
        Me.InputKeyboard1.TabIndex = 9
        Me.InputKeyboard1.Visible = False
        '
        'frmRunAppInWindow
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(857, 642)
        Me.Controls.Add(Me.InputKeyboard1)
        Me.Controls.Add(Me.Panel1)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmRunAppInWindow"
        Me.WantExitButton = False
        Me.WantOKButton = False
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.InputKeyboard1, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents InputKeyboard1 As CustomControl.OnScreenKeyboard
End Class
