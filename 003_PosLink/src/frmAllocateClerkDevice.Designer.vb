<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAllocateClerkDevice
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
        Me.lblDisplay = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.comOnlyAllowedOnEcr = New CustomControl.ComboBoxEx2
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.comOnlyAllowedOnPosLocation = New CustomControl.ComboBoxEx2
        Me.Label4 = New System.Windows.Forms.Label
        Me.comPaymentRestriction = New CustomControl.ComboBoxEx2
        Me.lblClerkDescription = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblDisplay
        '
        Me.lblDisplay.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDisplay.BackColor = System.Drawing.Color.Transparent
        Me.lblDisplay.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDisplay.Location = New System.Drawing.Point(17, 112)
        Me.lblDisplay.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblDisplay.Name = "lblDisplay"
        Me.lblDisplay.Size = New System.Drawing.Size(673, 46)
        Me.lblDisplay.TabIndex = 4
        Me.lblDisplay.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(19, 160)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(667, 104)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Swipe Card Or Dallas Key"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label16
        '
        Me.Label16.BackColor = System.Drawing.Color.Transparent
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(10, 277)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(285, 37)
        Me.Label16.TabIndex = 95
        Me.Label16.Text = "Terminal Restriction:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'comOnlyAllowedOnEcr
        '
        Me.comOnlyAllowedOnEcr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comOnlyAllowedOnEcr.BackgroundColour = System.Drawing.Color.White
        Me.comOnlyAllowedOnEcr.BeepDisabled = False
        Me.comOnlyAllowedOnEcr.ButtonColour = System.Drawing.Color.Empty
        Me.comOnlyAllowedOnEcr.ButtonTextColour = System.Drawing.Color.Empty
        Me.comOnlyAllowedOnEcr.ButtonTheme = CustomControl.fsButton.Themes.Unthemed
        Me.comOnlyAllowedOnEcr.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comOnlyAllowedOnEcr.Location = New System.Drawing.Point(301, 277)
        Me.comOnlyAllowedOnEcr.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comOnlyAllowedOnEcr.MaxDropItems = 10
        Me.comOnlyAllowedOnEcr.Name = "comOnlyAllowedOnEcr"
        Me.comOnlyAllowedOnEcr.SelectedIndex = 0
        Me.comOnlyAllowedOnEcr.SelectedItem = Nothing
        Me.comOnlyAllowedOnEcr.SingleClickSelection = True
        Me.comOnlyAllowedOnEcr.Size = New System.Drawing.Size(385, 37)
        Me.comOnlyAllowedOnEcr.TabIndex = 94
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(17, 51)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(126, 44)
        Me.Label1.TabIndex = 97
        Me.Label1.Text = "Clerk:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(10, 318)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(285, 37)
        Me.Label3.TabIndex = 100
        Me.Label3.Text = "Location Restriction:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'comOnlyAllowedOnPosLocation
        '
        Me.comOnlyAllowedOnPosLocation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comOnlyAllowedOnPosLocation.BackgroundColour = System.Drawing.Color.White
        Me.comOnlyAllowedOnPosLocation.BeepDisabled = False
        Me.comOnlyAllowedOnPosLocation.ButtonColour = System.Drawing.Color.Empty
        Me.comOnlyAllowedOnPosLocation.ButtonTextColour = System.Drawing.Color.Empty
        Me.comOnlyAllowedOnPosLocation.ButtonTheme = CustomControl.fsButton.Themes.Unthemed
        Me.comOnlyAllowedOnPosLocation.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comOnlyAllowedOnPosLocation.Location = New System.Drawing.Point(301, 318)
        Me.comOnlyAllowedOnPosLocation.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comOnlyAllowedOnPosLocation.MaxDropItems = 10
        Me.comOnlyAllowedOnPosLocation.Name = "comOnlyAllowedOnPosLocation"
        Me.comOnlyAllowedOnPosLocation.SelectedIndex = 0
        Me.comOnlyAllowedOnPosLocation.SelectedItem = Nothing
        Me.comOnlyAllowedOnPosLocation.SingleClickSelection = True
        Me.comOnlyAllowedOnPosLocation.Size = New System.Drawing.Size(385, 37)
        Me.comOnlyAllowedOnPosLocation.TabIndex = 99
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(10, 359)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(285, 37)
        Me.Label4.TabIndex = 102
        Me.Label4.Text = "Payment Restriction:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'comPaymentRestriction
        '
        Me.comPaymentRestriction.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comPaymentRestriction.BackgroundColour = System.Drawing.Color.White
        Me.comPaymentRestriction.BeepDisabled = False
        Me.comPaymentRestriction.ButtonColour = System.Drawing.Color.Empty
        Me.comPaymentRestriction.ButtonTextColour = System.Drawing.Color.Empty
        Me.comPaymentRestriction.ButtonTheme = CustomControl.fsButton.Themes.Unthemed
        Me.comPaymentRestriction.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comPaymentRestriction.Location = New System.Drawing.Point(301, 359)
        Me.comPaymentRestriction.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comPaymentRestriction.MaxDropItems = 10
        Me.comPaymentRestriction.Name = "comPaymentRestriction"
        Me.comPaymentRestriction.SelectedIndex = 0
        Me.comPaymentRestriction.SelectedItem = Nothing
        Me.comPaymentRestriction.SingleClickSelection = True
        Me.comPaymentRestriction.Size = New System.Drawing.Size(385, 37)
        Me.comPaymentRestriction.TabIndex = 101
        '
        'lblClerkDescription
        '
        Me.lblClerkDescription.BackColor = System.Drawing.Color.Transparent
        Me.lblClerkDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblClerkDescription.Location = New System.Drawing.Point(169, 51)
        Me.lblClerkDescription.Name = "lblClerkDescription"
        Me.lblClerkDescription.Size = New System.Drawing.Size(517, 44)
        Me.lblClerkDescription.TabIndex = 103
        Me.lblClerkDescription.Text = "lblClerkDescription"
        Me.lblClerkDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmAllocateClerkDevice
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(701, 553)
        Me.Controls.Add(Me.lblClerkDescription)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.comPaymentRestriction)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.comOnlyAllowedOnPosLocation)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.comOnlyAllowedOnEcr)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblDisplay)
        Me.Margin = New System.Windows.Forms.Padding(8, 10, 8, 10)
        Me.Name = "frmAllocateClerkDevice"
        Me.Title = "Allocate Clerk Logon Device"
        Me.Controls.SetChildIndex(Me.lblDisplay, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.comOnlyAllowedOnEcr, 0)
        Me.Controls.SetChildIndex(Me.Label16, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.comOnlyAllowedOnPosLocation, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.comPaymentRestriction, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.lblClerkDescription, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblDisplay As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents comOnlyAllowedOnEcr As CustomControl.ComboBoxEx2
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents comOnlyAllowedOnPosLocation As CustomControl.ComboBoxEx2
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents comPaymentRestriction As CustomControl.ComboBoxEx2
    Friend WithEvents lblClerkDescription As System.Windows.Forms.Label
End Class
