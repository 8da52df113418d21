<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAllocateClerkPin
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
        Me.lblTerminalRestriction = New System.Windows.Forms.Label
        Me.comOnlyAllowedOnEcr = New CustomControl.ComboBoxEx2
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblDisplay = New System.Windows.Forms.Label
        Me.KeyPadControl1 = New CustomControl.Keypad
        Me.lblLocationRestriction = New System.Windows.Forms.Label
        Me.comOnlyAllowedOnPosLocation = New CustomControl.ComboBoxEx2
        Me.lblPaymentRestriction = New System.Windows.Forms.Label
        Me.comPaymentTerminal = New CustomControl.ComboBoxEx2
        Me.lblClerkDescription = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblTerminalRestriction
        '
        Me.lblTerminalRestriction.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTerminalRestriction.BackColor = System.Drawing.Color.Transparent
        Me.lblTerminalRestriction.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTerminalRestriction.Location = New System.Drawing.Point(32, 439)
        Me.lblTerminalRestriction.Name = "lblTerminalRestriction"
        Me.lblTerminalRestriction.Size = New System.Drawing.Size(279, 44)
        Me.lblTerminalRestriction.TabIndex = 95
        Me.lblTerminalRestriction.Text = "Terminal Restriction:"
        Me.lblTerminalRestriction.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comOnlyAllowedOnEcr
        '
        Me.comOnlyAllowedOnEcr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comOnlyAllowedOnEcr.BackgroundColour = System.Drawing.Color.White
        Me.comOnlyAllowedOnEcr.BeepDisabled = False
        Me.comOnlyAllowedOnEcr.ButtonColour = System.Drawing.Color.Empty
        Me.comOnlyAllowedOnEcr.ButtonTextColour = System.Drawing.Color.Empty
        Me.comOnlyAllowedOnEcr.ButtonTheme = CustomControl.fsButton.Themes.MultiColour1
        Me.comOnlyAllowedOnEcr.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comOnlyAllowedOnEcr.Location = New System.Drawing.Point(320, 439)
        Me.comOnlyAllowedOnEcr.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comOnlyAllowedOnEcr.MaxDropItems = 10
        Me.comOnlyAllowedOnEcr.Name = "comOnlyAllowedOnEcr"
        Me.comOnlyAllowedOnEcr.SelectedIndex = 0
        Me.comOnlyAllowedOnEcr.SelectedItem = Nothing
        Me.comOnlyAllowedOnEcr.SingleClickSelection = True
        Me.comOnlyAllowedOnEcr.Size = New System.Drawing.Size(420, 44)
        Me.comOnlyAllowedOnEcr.TabIndex = 94
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(90, 44)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(83, 44)
        Me.Label1.TabIndex = 97
        Me.Label1.Text = "Clerk:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblDisplay
        '
        Me.lblDisplay.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDisplay.BackColor = System.Drawing.Color.Transparent
        Me.lblDisplay.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDisplay.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDisplay.Location = New System.Drawing.Point(189, 101)
        Me.lblDisplay.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblDisplay.Name = "lblDisplay"
        Me.lblDisplay.Size = New System.Drawing.Size(401, 37)
        Me.lblDisplay.TabIndex = 100
        Me.lblDisplay.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'KeyPadControl1
        '
        Me.KeyPadControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.KeyPadControl1.BackColor = System.Drawing.Color.Transparent
        Me.KeyPadControl1.BeepDisabled = False
        Me.KeyPadControl1.ButtonTheme = CustomControl.fsButton.Themes.TransparentWithBorder
        Me.KeyPadControl1.Cols = 3
        Me.KeyPadControl1.DecimalPlaces = 0
        Me.KeyPadControl1.DisplayControl = Nothing
        Me.KeyPadControl1.EnableRaisingEvents = True
        Me.KeyPadControl1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.KeyPadControl1.FontName = "Microsoft Sans Serif"
        Me.KeyPadControl1.FontSize = 10.0!
        Me.KeyPadControl1.FontStyle = System.Drawing.FontStyle.Regular
        Me.KeyPadControl1.FreeDecimal = False
        Me.KeyPadControl1.Keygap = 0
        Me.KeyPadControl1.Location = New System.Drawing.Point(189, 142)
        Me.KeyPadControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.KeyPadControl1.Mask = CustomControl.Keypad.eMaskOptions.Password
        Me.KeyPadControl1.MaxEntryLength = 0
        Me.KeyPadControl1.MaxValue = CType(0, Long)
        Me.KeyPadControl1.MinEntryLength = 0
        Me.KeyPadControl1.MouseEventsDisabled = False
        Me.KeyPadControl1.Name = "KeyPadControl1"
        Me.KeyPadControl1.Password = False
        Me.KeyPadControl1.Rows = 4
        Me.KeyPadControl1.Size = New System.Drawing.Size(401, 291)
        Me.KeyPadControl1.SizeToFit = False
        Me.KeyPadControl1.TabIndex = 99
        Me.KeyPadControl1.Value = ""
        Me.KeyPadControl1.WantABCText = False
        '
        'lblLocationRestriction
        '
        Me.lblLocationRestriction.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblLocationRestriction.BackColor = System.Drawing.Color.Transparent
        Me.lblLocationRestriction.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLocationRestriction.Location = New System.Drawing.Point(32, 487)
        Me.lblLocationRestriction.Name = "lblLocationRestriction"
        Me.lblLocationRestriction.Size = New System.Drawing.Size(282, 44)
        Me.lblLocationRestriction.TabIndex = 102
        Me.lblLocationRestriction.Text = "Location Restriction:"
        Me.lblLocationRestriction.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comOnlyAllowedOnPosLocation
        '
        Me.comOnlyAllowedOnPosLocation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comOnlyAllowedOnPosLocation.BackgroundColour = System.Drawing.Color.White
        Me.comOnlyAllowedOnPosLocation.BeepDisabled = False
        Me.comOnlyAllowedOnPosLocation.ButtonColour = System.Drawing.Color.Empty
        Me.comOnlyAllowedOnPosLocation.ButtonTextColour = System.Drawing.Color.Empty
        Me.comOnlyAllowedOnPosLocation.ButtonTheme = CustomControl.fsButton.Themes.MultiColour1
        Me.comOnlyAllowedOnPosLocation.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comOnlyAllowedOnPosLocation.Location = New System.Drawing.Point(320, 487)
        Me.comOnlyAllowedOnPosLocation.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comOnlyAllowedOnPosLocation.MaxDropItems = 10
        Me.comOnlyAllowedOnPosLocation.Name = "comOnlyAllowedOnPosLocation"
        Me.comOnlyAllowedOnPosLocation.SelectedIndex = 0
        Me.comOnlyAllowedOnPosLocation.SelectedItem = Nothing
        Me.comOnlyAllowedOnPosLocation.SingleClickSelection = True
        Me.comOnlyAllowedOnPosLocation.Size = New System.Drawing.Size(420, 44)
        Me.comOnlyAllowedOnPosLocation.TabIndex = 101
        '
        'lblPaymentRestriction
        '
        Me.lblPaymentRestriction.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPaymentRestriction.BackColor = System.Drawing.Color.Transparent
        Me.lblPaymentRestriction.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPaymentRestriction.Location = New System.Drawing.Point(32, 535)
        Me.lblPaymentRestriction.Name = "lblPaymentRestriction"
        Me.lblPaymentRestriction.Size = New System.Drawing.Size(282, 44)
        Me.lblPaymentRestriction.TabIndex = 104
        Me.lblPaymentRestriction.Text = "Payment Restriction:"
        Me.lblPaymentRestriction.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comPaymentTerminal
        '
        Me.comPaymentTerminal.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comPaymentTerminal.BackgroundColour = System.Drawing.Color.White
        Me.comPaymentTerminal.BeepDisabled = False
        Me.comPaymentTerminal.ButtonColour = System.Drawing.Color.Empty
        Me.comPaymentTerminal.ButtonTextColour = System.Drawing.Color.Empty
        Me.comPaymentTerminal.ButtonTheme = CustomControl.fsButton.Themes.MultiColour1
        Me.comPaymentTerminal.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comPaymentTerminal.Location = New System.Drawing.Point(320, 535)
        Me.comPaymentTerminal.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comPaymentTerminal.MaxDropItems = 10
        Me.comPaymentTerminal.Name = "comPaymentTerminal"
        Me.comPaymentTerminal.SelectedIndex = 0
        Me.comPaymentTerminal.SelectedItem = Nothing
        Me.comPaymentTerminal.SingleClickSelection = True
        Me.comPaymentTerminal.Size = New System.Drawing.Size(420, 44)
        Me.comPaymentTerminal.TabIndex = 103
        '
        'lblClerkDescription
        '
        Me.lblClerkDescription.BackColor = System.Drawing.Color.Transparent
        Me.lblClerkDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblClerkDescription.Location = New System.Drawing.Point(185, 44)
        Me.lblClerkDescription.Name = "lblClerkDescription"
        Me.lblClerkDescription.Size = New System.Drawing.Size(405, 44)
        Me.lblClerkDescription.TabIndex = 105
        Me.lblClerkDescription.Text = "lblClerkDescription"
        Me.lblClerkDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmAllocateClerkPin
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(768, 713)
        Me.Controls.Add(Me.lblClerkDescription)
        Me.Controls.Add(Me.lblPaymentRestriction)
        Me.Controls.Add(Me.comPaymentTerminal)
        Me.Controls.Add(Me.lblLocationRestriction)
        Me.Controls.Add(Me.comOnlyAllowedOnPosLocation)
        Me.Controls.Add(Me.lblDisplay)
        Me.Controls.Add(Me.KeyPadControl1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblTerminalRestriction)
        Me.Controls.Add(Me.comOnlyAllowedOnEcr)
        Me.Margin = New System.Windows.Forms.Padding(8, 10, 8, 10)
        Me.Name = "frmAllocateClerkPin"
        Me.Title = "Allocate Clerk Pin"
        Me.Controls.SetChildIndex(Me.comOnlyAllowedOnEcr, 0)
        Me.Controls.SetChildIndex(Me.lblTerminalRestriction, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.KeyPadControl1, 0)
        Me.Controls.SetChildIndex(Me.lblDisplay, 0)
        Me.Controls.SetChildIndex(Me.comOnlyAllowedOnPosLocation, 0)
        Me.Controls.SetChildIndex(Me.lblLocationRestriction, 0)
        Me.Controls.SetChildIndex(Me.comPaymentTerminal, 0)
        Me.Controls.SetChildIndex(Me.lblPaymentRestriction, 0)
        Me.Controls.SetChildIndex(Me.lblClerkDescription, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblTerminalRestriction As System.Windows.Forms.Label
    Friend WithEvents comOnlyAllowedOnEcr As CustomControl.ComboBoxEx2
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblDisplay As System.Windows.Forms.Label
    Friend WithEvents KeyPadControl1 As CustomControl.Keypad
    Friend WithEvents lblLocationRestriction As System.Windows.Forms.Label
    Friend WithEvents comOnlyAllowedOnPosLocation As CustomControl.ComboBoxEx2
    Friend WithEvents lblPaymentRestriction As System.Windows.Forms.Label
    Friend WithEvents comPaymentTerminal As CustomControl.ComboBoxEx2
    Friend WithEvents lblClerkDescription As System.Windows.Forms.Label
End Class
