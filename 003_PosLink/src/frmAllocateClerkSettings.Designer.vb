<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAllocateClerkSettings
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
        Me.Label16 = New System.Windows.Forms.Label()
        Me.comOnlyAllowedOnEcr = New CustomControl.ComboBoxEx2()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.comCashDrawer = New CustomControl.ComboBoxEx2()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.comOnlyAllowedOnLocation = New CustomControl.ComboBoxEx2()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.comPaymentOnlyTerminal = New CustomControl.ComboBoxEx2()
        Me.lblClerkName = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label16
        '
        Me.Label16.BackColor = System.Drawing.Color.Transparent
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(6, 109)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(305, 44)
        Me.Label16.TabIndex = 95
        Me.Label16.Text = "Terminal Restriction:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comOnlyAllowedOnEcr
        '
        Me.comOnlyAllowedOnEcr.BackgroundColour = System.Drawing.Color.White
        Me.comOnlyAllowedOnEcr.BeepDisabled = False
        Me.comOnlyAllowedOnEcr.ButtonColour = System.Drawing.Color.Empty
        Me.comOnlyAllowedOnEcr.ButtonTextColour = System.Drawing.Color.Empty
        Me.comOnlyAllowedOnEcr.ButtonTheme = CustomControl.fsButton.Themes.Default_Theme
        Me.comOnlyAllowedOnEcr.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comOnlyAllowedOnEcr.Location = New System.Drawing.Point(317, 109)
        Me.comOnlyAllowedOnEcr.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comOnlyAllowedOnEcr.MaxDropItems = 10
        Me.comOnlyAllowedOnEcr.Name = "comOnlyAllowedOnEcr"
        Me.comOnlyAllowedOnEcr.SelectedIndex = 0
        Me.comOnlyAllowedOnEcr.SelectedItem = Nothing
        Me.comOnlyAllowedOnEcr.SingleClickSelection = True
        Me.comOnlyAllowedOnEcr.Size = New System.Drawing.Size(390, 44)
        Me.comOnlyAllowedOnEcr.TabIndex = 94
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(17, 59)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(294, 44)
        Me.Label1.TabIndex = 97
        Me.Label1.Text = "Clerk:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(6, 258)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(305, 44)
        Me.Label2.TabIndex = 100
        Me.Label2.Text = "Cash Drawer:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comCashDrawer
        '
        Me.comCashDrawer.BackgroundColour = System.Drawing.Color.White
        Me.comCashDrawer.BeepDisabled = False
        Me.comCashDrawer.ButtonColour = System.Drawing.Color.Empty
        Me.comCashDrawer.ButtonTextColour = System.Drawing.Color.Empty
        Me.comCashDrawer.ButtonTheme = CustomControl.fsButton.Themes.Default_Theme
        Me.comCashDrawer.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comCashDrawer.Location = New System.Drawing.Point(317, 258)
        Me.comCashDrawer.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comCashDrawer.MaxDropItems = 10
        Me.comCashDrawer.Name = "comCashDrawer"
        Me.comCashDrawer.SelectedIndex = 0
        Me.comCashDrawer.SelectedItem = Nothing
        Me.comCashDrawer.SingleClickSelection = True
        Me.comCashDrawer.Size = New System.Drawing.Size(390, 44)
        Me.comCashDrawer.TabIndex = 99
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(6, 159)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(305, 44)
        Me.Label3.TabIndex = 102
        Me.Label3.Text = "Location Restriction:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comOnlyAllowedOnLocation
        '
        Me.comOnlyAllowedOnLocation.BackgroundColour = System.Drawing.Color.White
        Me.comOnlyAllowedOnLocation.BeepDisabled = False
        Me.comOnlyAllowedOnLocation.ButtonColour = System.Drawing.Color.Empty
        Me.comOnlyAllowedOnLocation.ButtonTextColour = System.Drawing.Color.Empty
        Me.comOnlyAllowedOnLocation.ButtonTheme = CustomControl.fsButton.Themes.Default_Theme
        Me.comOnlyAllowedOnLocation.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comOnlyAllowedOnLocation.Location = New System.Drawing.Point(317, 159)
        Me.comOnlyAllowedOnLocation.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comOnlyAllowedOnLocation.MaxDropItems = 10
        Me.comOnlyAllowedOnLocation.Name = "comOnlyAllowedOnLocation"
        Me.comOnlyAllowedOnLocation.SelectedIndex = 0
        Me.comOnlyAllowedOnLocation.SelectedItem = Nothing
        Me.comOnlyAllowedOnLocation.SingleClickSelection = True
        Me.comOnlyAllowedOnLocation.Size = New System.Drawing.Size(390, 44)
        Me.comOnlyAllowedOnLocation.TabIndex = 101
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(6, 208)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(305, 44)
        Me.Label4.TabIndex = 104
        Me.Label4.Text = "Payment Terminal:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comPaymentOnlyTerminal
        '
        Me.comPaymentOnlyTerminal.BackgroundColour = System.Drawing.Color.White
        Me.comPaymentOnlyTerminal.BeepDisabled = False
        Me.comPaymentOnlyTerminal.ButtonColour = System.Drawing.Color.Empty
        Me.comPaymentOnlyTerminal.ButtonTextColour = System.Drawing.Color.Empty
        Me.comPaymentOnlyTerminal.ButtonTheme = CustomControl.fsButton.Themes.Default_Theme
        Me.comPaymentOnlyTerminal.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comPaymentOnlyTerminal.Location = New System.Drawing.Point(317, 208)
        Me.comPaymentOnlyTerminal.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comPaymentOnlyTerminal.MaxDropItems = 10
        Me.comPaymentOnlyTerminal.Name = "comPaymentOnlyTerminal"
        Me.comPaymentOnlyTerminal.SelectedIndex = 0
        Me.comPaymentOnlyTerminal.SelectedItem = Nothing
        Me.comPaymentOnlyTerminal.SingleClickSelection = True
        Me.comPaymentOnlyTerminal.Size = New System.Drawing.Size(390, 44)
        Me.comPaymentOnlyTerminal.TabIndex = 103
        '
        'lblClerkName
        '
        Me.lblClerkName.BackColor = System.Drawing.Color.Transparent
        Me.lblClerkName.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblClerkName.Location = New System.Drawing.Point(317, 59)
        Me.lblClerkName.Name = "lblClerkName"
        Me.lblClerkName.Size = New System.Drawing.Size(390, 44)
        Me.lblClerkName.TabIndex = 105
        Me.lblClerkName.Text = "lblClerkName"
        Me.lblClerkName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmAllocateClerkSettings
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(736, 504)
        Me.Controls.Add(Me.lblClerkName)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.comPaymentOnlyTerminal)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.comOnlyAllowedOnLocation)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.comCashDrawer)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.comOnlyAllowedOnEcr)
        Me.Margin = New System.Windows.Forms.Padding(8, 10, 8, 10)
        Me.Name = "frmAllocateClerkSettings"
        Me.Title = "Allocate Clerk Settings"
        Me.Controls.SetChildIndex(Me.comOnlyAllowedOnEcr, 0)
        Me.Controls.SetChildIndex(Me.Label16, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.comCashDrawer, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.comOnlyAllowedOnLocation, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.comPaymentOnlyTerminal, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.lblClerkName, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents comOnlyAllowedOnEcr As CustomControl.ComboBoxEx2
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents comCashDrawer As CustomControl.ComboBoxEx2
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents comOnlyAllowedOnLocation As CustomControl.ComboBoxEx2
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents comPaymentOnlyTerminal As CustomControl.ComboBoxEx2
    Friend WithEvents lblClerkName As System.Windows.Forms.Label
End Class
