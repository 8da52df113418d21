<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmResWalkin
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
        Me.LabelEx1 = New CustomControl.LabelEx
        Me.LabelEx2 = New CustomControl.LabelEx
        Me.lblTime = New CustomControl.LabelEx
        Me.lblTable = New CustomControl.LabelEx
        Me.LabelEx4 = New CustomControl.LabelEx
        Me.OnScreenKeyboard1 = New CustomControl.OnScreenKeyboard
        Me.LabelEx3 = New CustomControl.LabelEx
        Me.txtName = New System.Windows.Forms.TextBox
        Me.txtCovers = New CustomControl.InputBox
        Me.SuspendLayout()
        '
        'LabelEx1
        '
        Me.LabelEx1.BackColor = System.Drawing.Color.Transparent
        Me.LabelEx1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelEx1.Location = New System.Drawing.Point(12, 45)
        Me.LabelEx1.Name = "LabelEx1"
        Me.LabelEx1.Size = New System.Drawing.Size(89, 22)
        Me.LabelEx1.TabIndex = 8
        Me.LabelEx1.Text = "Covers:"
        Me.LabelEx1.TextAlign = CustomControl.LabelEx.eContentAlignment.MiddleRight
        '
        'LabelEx2
        '
        Me.LabelEx2.BackColor = System.Drawing.Color.Transparent
        Me.LabelEx2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelEx2.Location = New System.Drawing.Point(12, 87)
        Me.LabelEx2.Name = "LabelEx2"
        Me.LabelEx2.Size = New System.Drawing.Size(89, 30)
        Me.LabelEx2.TabIndex = 18
        Me.LabelEx2.Text = "Time:"
        Me.LabelEx2.TextAlign = CustomControl.LabelEx.eContentAlignment.MiddleRight
        '
        'lblTime
        '
        Me.lblTime.BackColor = System.Drawing.Color.Transparent
        Me.lblTime.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblTime.Location = New System.Drawing.Point(107, 87)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.Size = New System.Drawing.Size(89, 30)
        Me.lblTime.TabIndex = 19
        Me.lblTime.Text = "00:00:00"
        Me.lblTime.TextAlign = CustomControl.LabelEx.eContentAlignment.MiddleLeft
        '
        'lblTable
        '
        Me.lblTable.BackColor = System.Drawing.Color.Transparent
        Me.lblTable.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblTable.Location = New System.Drawing.Point(107, 133)
        Me.lblTable.Name = "lblTable"
        Me.lblTable.Size = New System.Drawing.Size(330, 30)
        Me.lblTable.TabIndex = 21
        Me.lblTable.Text = "T1"
        Me.lblTable.TextAlign = CustomControl.LabelEx.eContentAlignment.MiddleLeft
        '
        'LabelEx4
        '
        Me.LabelEx4.BackColor = System.Drawing.Color.Transparent
        Me.LabelEx4.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelEx4.Location = New System.Drawing.Point(12, 133)
        Me.LabelEx4.Name = "LabelEx4"
        Me.LabelEx4.Size = New System.Drawing.Size(89, 30)
        Me.LabelEx4.TabIndex = 20
        Me.LabelEx4.Text = "Table:"
        Me.LabelEx4.TextAlign = CustomControl.LabelEx.eContentAlignment.MiddleRight
        '
        'OnScreenKeyboard1
        '
        Me.OnScreenKeyboard1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OnScreenKeyboard1.ArrowKeys = False
        Me.OnScreenKeyboard1.BackColor = System.Drawing.Color.Transparent
        Me.OnScreenKeyboard1.BeepDisabled = False
        Me.OnScreenKeyboard1.ButtonColour = System.Drawing.Color.Transparent
        Me.OnScreenKeyboard1.ButtonTheme = CustomControl.fsButton.Themes.Theme5
        Me.OnScreenKeyboard1.CapsLock = False
        Me.OnScreenKeyboard1.DontShiftNumbers = False
        Me.OnScreenKeyboard1.FocusControl = Nothing
        Me.OnScreenKeyboard1.KeyPadding = 2
        Me.OnScreenKeyboard1.Location = New System.Drawing.Point(12, 232)
        Me.OnScreenKeyboard1.MainWindowHandle = CType(0, Long)
        Me.OnScreenKeyboard1.MaxChars = CType(0, Long)
        Me.OnScreenKeyboard1.MultiLine = False
        Me.OnScreenKeyboard1.Name = "OnScreenKeyboard1"
        Me.OnScreenKeyboard1.ShowCaps = True
        Me.OnScreenKeyboard1.Size = New System.Drawing.Size(803, 310)
        Me.OnScreenKeyboard1.SuspendPaint = False
        Me.OnScreenKeyboard1.TabIndex = 82
        Me.OnScreenKeyboard1.Text = "OnScreenKeyboard1"
        '
        'LabelEx3
        '
        Me.LabelEx3.BackColor = System.Drawing.Color.Transparent
        Me.LabelEx3.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelEx3.Location = New System.Drawing.Point(12, 180)
        Me.LabelEx3.Name = "LabelEx3"
        Me.LabelEx3.Size = New System.Drawing.Size(89, 22)
        Me.LabelEx3.TabIndex = 83
        Me.LabelEx3.Text = "Name:"
        Me.LabelEx3.TextAlign = CustomControl.LabelEx.eContentAlignment.MiddleRight
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(108, 180)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(329, 22)
        Me.txtName.TabIndex = 84
        '
        'txtCovers
        '
        Me.txtCovers.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCovers.ClearIsBackSpace = False
        Me.txtCovers.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtCovers.Location = New System.Drawing.Point(110, 45)
        Me.txtCovers.LookFeel = CustomControl.InputBox.enumLookAndFeel.Masked_Input_Box
        Me.txtCovers.Name = "txtCovers"
        Me.txtCovers.PopupType = CustomControl.InputBox.MaskOptions.NumberPad
        Me.txtCovers.Size = New System.Drawing.Size(109, 22)
        Me.txtCovers.TabIndex = 85
        '
        'frmResWalkin
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(830, 590)
        Me.Controls.Add(Me.txtCovers)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.LabelEx3)
        Me.Controls.Add(Me.OnScreenKeyboard1)
        Me.Controls.Add(Me.lblTable)
        Me.Controls.Add(Me.LabelEx4)
        Me.Controls.Add(Me.lblTime)
        Me.Controls.Add(Me.LabelEx2)
        Me.Controls.Add(Me.LabelEx1)
        Me.Margin = New System.Windows.Forms.Padding(8, 10, 8, 10)
        Me.Name = "frmResWalkin"
        Me.Title = "Walk In"
        Me.Controls.SetChildIndex(Me.LabelEx1, 0)
        Me.Controls.SetChildIndex(Me.LabelEx2, 0)
        Me.Controls.SetChildIndex(Me.lblTime, 0)
        Me.Controls.SetChildIndex(Me.LabelEx4, 0)
        Me.Controls.SetChildIndex(Me.lblTable, 0)
        Me.Controls.SetChildIndex(Me.OnScreenKeyboard1, 0)
        Me.Controls.SetChildIndex(Me.LabelEx3, 0)
        Me.Controls.SetChildIndex(Me.txtName, 0)
        Me.Controls.SetChildIndex(Me.txtCovers, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelEx1 As CustomControl.LabelEx
    Friend WithEvents LabelEx2 As CustomControl.LabelEx
    Friend WithEvents lblTime As CustomControl.LabelEx
    Friend WithEvents lblTable As CustomControl.LabelEx
    Friend WithEvents LabelEx4 As CustomControl.LabelEx
    Friend WithEvents OnScreenKeyboard1 As CustomControl.OnScreenKeyboard
    Friend WithEvents LabelEx3 As CustomControl.LabelEx
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents txtCovers As CustomControl.InputBox
End Class
