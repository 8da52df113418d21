<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPaymentCodeEntry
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
        Me.lblSerialNo = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.lblLicenceNo = New System.Windows.Forms.Label
        Me.InputKeyboard1 = New CustomControl.OnScreenKeyboard
        Me.txtDisplay = New CustomControl.InputBox
        Me.Led1 = New CustomControl.Led
        Me.SuspendLayout()
        '
        'lblSerialNo
        '
        Me.lblSerialNo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSerialNo.BackColor = System.Drawing.Color.Transparent
        Me.lblSerialNo.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSerialNo.Location = New System.Drawing.Point(178, 82)
        Me.lblSerialNo.Name = "lblSerialNo"
        Me.lblSerialNo.Size = New System.Drawing.Size(590, 24)
        Me.lblSerialNo.TabIndex = 5
        Me.lblSerialNo.Text = "0000"
        Me.lblSerialNo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(10, 49)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(162, 24)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Licence No:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(10, 82)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(162, 24)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Serial No:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblLicenceNo
        '
        Me.lblLicenceNo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblLicenceNo.BackColor = System.Drawing.Color.Transparent
        Me.lblLicenceNo.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLicenceNo.Location = New System.Drawing.Point(178, 49)
        Me.lblLicenceNo.Name = "lblLicenceNo"
        Me.lblLicenceNo.Size = New System.Drawing.Size(590, 24)
        Me.lblLicenceNo.TabIndex = 7
        Me.lblLicenceNo.Text = "0000"
        Me.lblLicenceNo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'InputKeyboard1
        '
        Me.InputKeyboard1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InputKeyboard1.ArrowKeys = False
        Me.InputKeyboard1.BackColor = System.Drawing.Color.Transparent
        Me.InputKeyboard1.BeepDisabled = False
        Me.InputKeyboard1.ButtonColour = System.Drawing.Color.LightGray
        Me.InputKeyboard1.ButtonTheme = 9
        Me.InputKeyboard1.CapsLock = True
        Me.InputKeyboard1.DontShiftNumbers = True
        Me.InputKeyboard1.FocusControl = Nothing
        Me.InputKeyboard1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InputKeyboard1.Location = New System.Drawing.Point(12, 162)
        Me.InputKeyboard1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.InputKeyboard1.MaxChars = CType(0, Long)
        Me.InputKeyboard1.MultiLine = False
        Me.InputKeyboard1.Name = "InputKeyboard1"
        Me.InputKeyboard1.ShowCaps = False
        Me.InputKeyboard1.Size = New System.Drawing.Size(756, 264)
        Me.InputKeyboard1.SuspendPaint = False
        Me.InputKeyboard1.TabIndex = 9
        '
        'txtDisplay
        '
        Me.txtDisplay.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDisplay.BackColor = System.Drawing.Color.Transparent
        Me.txtDisplay.BeepDisabled = False
        Me.txtDisplay.DallasFilterEnabled = False
        Me.txtDisplay.DateTimeValue = New Date(CType(0, Long))
        Me.txtDisplay.DecimalPlaces = 0
        Me.txtDisplay.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDisplay.Location = New System.Drawing.Point(12, 122)
        Me.txtDisplay.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtDisplay.MaxLength = 0
        Me.txtDisplay.MultiLine = False
        Me.txtDisplay.Name = "txtDisplay"
        Me.txtDisplay.PopupButtonColour = System.Drawing.Color.Empty
        Me.txtDisplay.PopupColour1 = System.Drawing.Color.Empty
        Me.txtDisplay.PopupColour2 = System.Drawing.Color.Empty
        Me.txtDisplay.PopupFontName = ""
        Me.txtDisplay.PopupFontSize = 0.0!
        Me.txtDisplay.PopupFontStyle = System.Drawing.FontStyle.Regular
        Me.txtDisplay.PopupForeColour = System.Drawing.Color.Empty
        Me.txtDisplay.PopupTheme = 0
        Me.txtDisplay.PopupType = 0
        Me.txtDisplay.Size = New System.Drawing.Size(756, 36)
        Me.txtDisplay.SwipeCardFilterEnabled = False
        Me.txtDisplay.TabIndex = 10
        Me.txtDisplay.Title = ""
        Me.txtDisplay.WantButton = False
        '
        'Led1
        '
        Me.Led1.Active = True
        Me.Led1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Led1.BackColor = System.Drawing.Color.Transparent
        Me.Led1.ColorOff = System.Drawing.Color.Red
        Me.Led1.ColorOn = System.Drawing.Color.Lime
        Me.Led1.Flash = False
        Me.Led1.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Led1.Location = New System.Drawing.Point(733, 9)
        Me.Led1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Led1.Name = "Led1"
        Me.Led1.Size = New System.Drawing.Size(35, 36)
        Me.Led1.TabIndex = 11
        '
        'frmPaymentCodeEntry
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(780, 475)
        Me.Controls.Add(Me.Led1)
        Me.Controls.Add(Me.txtDisplay)
        Me.Controls.Add(Me.InputKeyboard1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblLicenceNo)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblSerialNo)
        Me.Margin = New System.Windows.Forms.Padding(8, 10, 8, 10)
        Me.Name = "frmPaymentCodeEntry"
        Me.Title = "Enter Payment Code"
        Me.Controls.SetChildIndex(Me.lblSerialNo, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.lblLicenceNo, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.InputKeyboard1, 0)
        Me.Controls.SetChildIndex(Me.txtDisplay, 0)
        Me.Controls.SetChildIndex(Me.Led1, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblSerialNo As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblLicenceNo As System.Windows.Forms.Label
    Friend WithEvents InputKeyboard1 As CustomControl.OnScreenKeyboard
    Friend WithEvents txtDisplay As CustomControl.InputBox
    Friend WithEvents Led1 As CustomControl.Led
End Class
