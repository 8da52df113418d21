<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEmployeeSearch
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
        Me.InputKeyboard1 = New CustomControl.OnScreenKeyboard
        Me.LabelEx1 = New CustomControl.LabelEx
        Me.txtFirstName = New CustomControl.InputBox
        Me.txtLastName = New CustomControl.InputBox
        Me.LabelEx2 = New CustomControl.LabelEx
        Me.txtCode = New CustomControl.InputBox
        Me.LabelEx3 = New CustomControl.LabelEx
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
        Me.InputKeyboard1.ButtonTheme = CustomControl.fsButton.Themes.Gradient
        Me.InputKeyboard1.CapsLock = False
        Me.InputKeyboard1.DontShiftNumbers = False
        Me.InputKeyboard1.FocusControl = Nothing
        Me.InputKeyboard1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InputKeyboard1.Location = New System.Drawing.Point(12, 180)
        Me.InputKeyboard1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.InputKeyboard1.MaxChars = 0L
        Me.InputKeyboard1.MultiLine = False
        Me.InputKeyboard1.Name = "InputKeyboard1"
        Me.InputKeyboard1.ShowCaps = True
        Me.InputKeyboard1.Size = New System.Drawing.Size(721, 201)
        Me.InputKeyboard1.SuspendPaint = False
        Me.InputKeyboard1.TabIndex = 4
        '
        'LabelEx1
        '
        Me.LabelEx1.BackColor = System.Drawing.Color.Transparent
        Me.LabelEx1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelEx1.Location = New System.Drawing.Point(83, 91)
        Me.LabelEx1.Name = "LabelEx1"
        Me.LabelEx1.Size = New System.Drawing.Size(132, 34)
        Me.LabelEx1.TabIndex = 6
        Me.LabelEx1.Text = "First Name:"
        Me.LabelEx1.TextAlign = CustomControl.LabelEx.eContentAlignment.MiddleRight
        '
        'txtFirstName
        '
        Me.txtFirstName.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtFirstName.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFirstName.Location = New System.Drawing.Point(230, 91)
        Me.txtFirstName.LookFeel = CustomControl.InputBox.enumLookAndFeel.Style2
        Me.txtFirstName.Name = "txtFirstName"
        Me.txtFirstName.Size = New System.Drawing.Size(390, 34)
        Me.txtFirstName.TabIndex = 7
        Me.txtFirstName.WantButton = False
        '
        'txtLastName
        '
        Me.txtLastName.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtLastName.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLastName.Location = New System.Drawing.Point(230, 131)
        Me.txtLastName.LookFeel = CustomControl.InputBox.enumLookAndFeel.Style2
        Me.txtLastName.Name = "txtLastName"
        Me.txtLastName.Size = New System.Drawing.Size(390, 34)
        Me.txtLastName.TabIndex = 9
        Me.txtLastName.WantButton = False
        '
        'LabelEx2
        '
        Me.LabelEx2.BackColor = System.Drawing.Color.Transparent
        Me.LabelEx2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelEx2.Location = New System.Drawing.Point(83, 131)
        Me.LabelEx2.Name = "LabelEx2"
        Me.LabelEx2.Size = New System.Drawing.Size(132, 34)
        Me.LabelEx2.TabIndex = 8
        Me.LabelEx2.Text = "Last Name:"
        Me.LabelEx2.TextAlign = CustomControl.LabelEx.eContentAlignment.MiddleRight
        '
        'txtCode
        '
        Me.txtCode.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCode.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCode.Location = New System.Drawing.Point(230, 51)
        Me.txtCode.LookFeel = CustomControl.InputBox.enumLookAndFeel.Style2
        Me.txtCode.Name = "txtCode"
        Me.txtCode.Size = New System.Drawing.Size(390, 34)
        Me.txtCode.TabIndex = 11
        Me.txtCode.WantButton = False
        '
        'LabelEx3
        '
        Me.LabelEx3.BackColor = System.Drawing.Color.Transparent
        Me.LabelEx3.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelEx3.Location = New System.Drawing.Point(83, 51)
        Me.LabelEx3.Name = "LabelEx3"
        Me.LabelEx3.Size = New System.Drawing.Size(132, 34)
        Me.LabelEx3.TabIndex = 10
        Me.LabelEx3.Text = "Code:"
        Me.LabelEx3.TextAlign = CustomControl.LabelEx.eContentAlignment.MiddleRight
        '
        'frmEmployeeSearch
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(753, 436)
        Me.Controls.Add(Me.txtCode)
        Me.Controls.Add(Me.LabelEx3)
        Me.Controls.Add(Me.txtLastName)
        Me.Controls.Add(Me.LabelEx2)
        Me.Controls.Add(Me.txtFirstName)
        Me.Controls.Add(Me.LabelEx1)
        Me.Controls.Add(Me.InputKeyboard1)
        Me.Margin = New System.Windows.Forms.Padding(8, 10, 8, 10)
        Me.Name = "frmEmployeeSearch"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Title = "Employee Search"
        Me.Controls.SetChildIndex(Me.InputKeyboard1, 0)
        Me.Controls.SetChildIndex(Me.LabelEx1, 0)
        Me.Controls.SetChildIndex(Me.txtFirstName, 0)
        Me.Controls.SetChildIndex(Me.LabelEx2, 0)
        Me.Controls.SetChildIndex(Me.txtLastName, 0)
        Me.Controls.SetChildIndex(Me.LabelEx3, 0)
        Me.Controls.SetChildIndex(Me.txtCode, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents InputKeyboard1 As CustomControl.OnScreenKeyboard
    Friend WithEvents LabelEx1 As CustomControl.LabelEx
    Friend WithEvents txtFirstName As CustomControl.InputBox
    Friend WithEvents txtLastName As CustomControl.InputBox
    Friend WithEvents LabelEx2 As CustomControl.LabelEx
    Friend WithEvents txtCode As CustomControl.InputBox
    Friend WithEvents LabelEx3 As CustomControl.LabelEx
End Class
