<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTAWebWindow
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
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.OnScreenKeyboard1 = New CustomControl.OnScreenKeyboard()
        Me.SuspendLayout()
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WebBrowser1.Location = New System.Drawing.Point(12, 12)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.Size = New System.Drawing.Size(797, 420)
        Me.WebBrowser1.TabIndex = 6
        Me.WebBrowser1.Url = New System.Uri("https://www.timeportal.example/index.aspx?companycode=X", System.UriKind.Absolute)
        '
        'OnScreenKeyboard1
        '
        Me.OnScreenKeyboard1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OnScreenKeyboard1.ArrowKeys = False
        Me.OnScreenKeyboard1.BackColor = System.Drawing.Color.Transparent
        Me.OnScreenKeyboard1.BeepDisabled = False
        Me.OnScreenKeyboard1.ButtonColour = System.Drawing.Color.LightGray
        Me.OnScreenKeyboard1.ButtonTheme = CustomControl.fsButton.Themes.Royal
        Me.OnScreenKeyboard1.CapsLock = False
        Me.OnScreenKeyboard1.DontShiftNumbers = False
        Me.OnScreenKeyboard1.FocusControl = Nothing
        Me.OnScreenKeyboard1.Location = New System.Drawing.Point(12, 450)
        Me.OnScreenKeyboard1.MaxChars = CType(0, Long)
        Me.OnScreenKeyboard1.MultiLine = False
        Me.OnScreenKeyboard1.Name = "OnScreenKeyboard1"
        Me.OnScreenKeyboard1.ShowCaps = True
        Me.OnScreenKeyboard1.Size = New System.Drawing.Size(797, 241)
        Me.OnScreenKeyboard1.SuspendPaint = False
        Me.OnScreenKeyboard1.TabIndex = 7
        Me.OnScreenKeyboard1.Text = "OnScreenKeyboard1"
        '
        'frmTAWebWindow
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(824, 739)
        Me.Controls.Add(Me.OnScreenKeyboard1)
        Me.Controls.Add(Me.WebBrowser1)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmTAWebWindow"
        Me.WantOKButton = False
        Me.Controls.SetChildIndex(Me.WebBrowser1, 0)
        Me.Controls.SetChildIndex(Me.OnScreenKeyboard1, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
    Friend WithEvents OnScreenKeyboard1 As CustomControl.OnScreenKeyboard
End Class
