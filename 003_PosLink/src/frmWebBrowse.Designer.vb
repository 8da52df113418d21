<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWebBrowse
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWebBrowse))
        Me.InputKeyboard1 = New CustomControl.OnScreenKeyboard()
        Me.txtUrl = New System.Windows.Forms.TextBox()
        Me.btnLeft = New CustomControl.fsButton()
        Me.btnRight = New CustomControl.fsButton()
        Me.btnGo = New CustomControl.fsButton()
        Me.WebKitBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.SuspendLayout()
        '
        'InputKeyboard1
        '
        Me.InputKeyboard1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InputKeyboard1.ArrowKeys = False
        Me.InputKeyboard1.BackColor = System.Drawing.Color.Transparent
        Me.InputKeyboard1.BeepDisabled = False
        Me.InputKeyboard1.ButtonColour = System.Drawing.Color.LightGray
        Me.InputKeyboard1.ButtonTheme = CustomControl.fsButton.Themes.Custom
        Me.InputKeyboard1.CapsLock = False
        Me.InputKeyboard1.DontShiftNumbers = False
        Me.InputKeyboard1.FocusControl = Nothing
        Me.InputKeyboard1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InputKeyboard1.KeyPadding = 0
        Me.InputKeyboard1.Location = New System.Drawing.Point(10, 396)
        Me.InputKeyboard1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.InputKeyboard1.MaxChars = 0
        Me.InputKeyboard1.MultiLine = False
        Me.InputKeyboard1.Name = "InputKeyboard1"
        Me.InputKeyboard1.ShowCaps = True
        Me.InputKeyboard1.Size = New System.Drawing.Size(783, 191)
        Me.InputKeyboard1.SuspendPaint = False
        Me.InputKeyboard1.TabIndex = 5
        '
        'txtUrl
        '
        Me.txtUrl.Location = New System.Drawing.Point(5, 12)
        Me.txtUrl.Name = "txtUrl"
        Me.txtUrl.Size = New System.Drawing.Size(554, 26)
        Me.txtUrl.TabIndex = 7
        '
        'btnLeft
        '
        Me.btnLeft.ButtonImage = CType(resources.GetObject("btnLeft.ButtonImage"), System.Drawing.Bitmap)
        Me.btnLeft.ButtonTheme = CustomControl.fsButton.Themes.Custom
        Me.btnLeft.Location = New System.Drawing.Point(642, 8)
        Me.btnLeft.Name = "btnLeft"
        Me.btnLeft.Size = New System.Drawing.Size(55, 27)
        Me.btnLeft.TabIndex = 9
        Me.btnLeft.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnRight
        '
        Me.btnRight.ButtonImage = CType(resources.GetObject("btnRight.ButtonImage"), System.Drawing.Bitmap)
        Me.btnRight.ButtonTheme = CustomControl.fsButton.Themes.Custom
        Me.btnRight.Location = New System.Drawing.Point(703, 7)
        Me.btnRight.Name = "btnRight"
        Me.btnRight.Size = New System.Drawing.Size(55, 28)
        Me.btnRight.TabIndex = 8
        Me.btnRight.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnGo
        '
        Me.btnGo.ButtonImage = CType(resources.GetObject("btnGo.ButtonImage"), System.Drawing.Bitmap)
        Me.btnGo.ButtonTheme = CustomControl.fsButton.Themes.Custom
        Me.btnGo.ImagePosition = CustomControl.Theme.ImagePosition.ImageInPlaceOfText
        Me.btnGo.Location = New System.Drawing.Point(565, 8)
        Me.btnGo.Name = "btnGo"
        Me.btnGo.Size = New System.Drawing.Size(72, 27)
        Me.btnGo.TabIndex = 10
        Me.btnGo.Text = "Go"
        Me.btnGo.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'WebKitBrowser1
        '
        Me.WebKitBrowser1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WebKitBrowser1.Location = New System.Drawing.Point(5, 44)
        Me.WebKitBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebKitBrowser1.Name = "WebKitBrowser1"
        Me.WebKitBrowser1.Size = New System.Drawing.Size(783, 345)
        Me.WebKitBrowser1.TabIndex = 111
        '
        'frmWebBrowse
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(800, 598)
        Me.Controls.Add(Me.WebKitBrowser1)
        Me.Controls.Add(Me.btnGo)
        Me.Controls.Add(Me.btnLeft)
        Me.Controls.Add(Me.btnRight)
        Me.Controls.Add(Me.txtUrl)
        Me.Controls.Add(Me.InputKeyboard1)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmWebBrowse"
        Me.WantExitButton = False
        Me.WantOKButton = False
        Me.Controls.SetChildIndex(Me.InputKeyboard1, 0)
        Me.Controls.SetChildIndex(Me.txtUrl, 0)
        Me.Controls.SetChildIndex(Me.btnRight, 0)
        Me.Controls.SetChildIndex(Me.btnLeft, 0)
        Me.Controls.SetChildIndex(Me.btnGo, 0)
        Me.Controls.SetChildIndex(Me.WebKitBrowser1, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents InputKeyboard1 As CustomControl.OnScreenKeyboard
    Friend WithEvents txtUrl As System.Windows.Forms.TextBox
    Friend WithEvents btnLeft As CustomControl.fsButton
    Friend WithEvents btnRight As CustomControl.fsButton
    Friend WithEvents btnGo As CustomControl.fsButton
    Friend WithEvents WebKitBrowser1 As System.Windows.Forms.WebBrowser
End Class
