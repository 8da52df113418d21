<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLoyaltyRedeemPoints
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
        Me.Label2 = New System.Windows.Forms.Label
        Me.lblName = New System.Windows.Forms.Label
        Me.lblDisplay = New System.Windows.Forms.Label
        Me.KeyPadControl1 = New CustomControl.Keypad
        Me.Label4 = New System.Windows.Forms.Label
        Me.lblCurrentBal = New System.Windows.Forms.Label
        Me.lblCashVal = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.lblRedemptionCashValue = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.lblBalanceToPay = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(311, 71)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(212, 22)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Name:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblName
        '
        Me.lblName.BackColor = System.Drawing.Color.Transparent
        Me.lblName.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblName.Location = New System.Drawing.Point(529, 71)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(215, 22)
        Me.lblName.TabIndex = 6
        Me.lblName.Text = "lblName"
        Me.lblName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDisplay
        '
        Me.lblDisplay.BackColor = System.Drawing.Color.Transparent
        Me.lblDisplay.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDisplay.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDisplay.Location = New System.Drawing.Point(41, 73)
        Me.lblDisplay.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblDisplay.Name = "lblDisplay"
        Me.lblDisplay.Size = New System.Drawing.Size(260, 37)
        Me.lblDisplay.TabIndex = 8
        Me.lblDisplay.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'KeyPadControl1
        '
        Me.KeyPadControl1.BackColor = System.Drawing.Color.Transparent
        Me.KeyPadControl1.BeepDisabled = False
        Me.KeyPadControl1.ButtonTheme = CustomControl.fsButton.Themes.Elite
        Me.KeyPadControl1.Cols = 3
        Me.KeyPadControl1.DecimalPlaces = 2
        Me.KeyPadControl1.DisplayControl = Nothing
        Me.KeyPadControl1.EnableRaisingEvents = True
        Me.KeyPadControl1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.KeyPadControl1.FontName = "Microsoft Sans Serif"
        Me.KeyPadControl1.FontSize = 10.0!
        Me.KeyPadControl1.FontStyle = System.Drawing.FontStyle.Regular
        Me.KeyPadControl1.FreeDecimal = False
        Me.KeyPadControl1.Keygap = 2
        Me.KeyPadControl1.Location = New System.Drawing.Point(41, 124)
        Me.KeyPadControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.KeyPadControl1.Mask = CustomControl.Keypad.eMaskOptions.None
        Me.KeyPadControl1.MaxEntryLength = 0
        Me.KeyPadControl1.MaxValue = CType(0, Long)
        Me.KeyPadControl1.MinEntryLength = 0
        Me.KeyPadControl1.MouseEventsDisabled = False
        Me.KeyPadControl1.Name = "KeyPadControl1"
        Me.KeyPadControl1.Password = False
        Me.KeyPadControl1.Rows = 4
        Me.KeyPadControl1.Size = New System.Drawing.Size(260, 266)
        Me.KeyPadControl1.SizeToFit = False
        Me.KeyPadControl1.TabIndex = 7
        Me.KeyPadControl1.Value = "0.00"
        Me.KeyPadControl1.WantABCText = False
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(308, 141)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(215, 22)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Current Points Balance:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCurrentBal
        '
        Me.lblCurrentBal.BackColor = System.Drawing.Color.Transparent
        Me.lblCurrentBal.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCurrentBal.Location = New System.Drawing.Point(529, 141)
        Me.lblCurrentBal.Name = "lblCurrentBal"
        Me.lblCurrentBal.Size = New System.Drawing.Size(144, 22)
        Me.lblCurrentBal.TabIndex = 11
        Me.lblCurrentBal.Text = "lblCurrentBal"
        Me.lblCurrentBal.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCashVal
        '
        Me.lblCashVal.BackColor = System.Drawing.Color.Transparent
        Me.lblCashVal.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCashVal.Location = New System.Drawing.Point(529, 176)
        Me.lblCashVal.Name = "lblCashVal"
        Me.lblCashVal.Size = New System.Drawing.Size(144, 22)
        Me.lblCashVal.TabIndex = 13
        Me.lblCashVal.Text = "lblCashVal"
        Me.lblCashVal.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(308, 176)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(215, 22)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "Current Cash Value:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblRedemptionCashValue
        '
        Me.lblRedemptionCashValue.BackColor = System.Drawing.Color.Transparent
        Me.lblRedemptionCashValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRedemptionCashValue.Location = New System.Drawing.Point(529, 211)
        Me.lblRedemptionCashValue.Name = "lblRedemptionCashValue"
        Me.lblRedemptionCashValue.Size = New System.Drawing.Size(144, 22)
        Me.lblRedemptionCashValue.TabIndex = 15
        Me.lblRedemptionCashValue.Text = "lblRedemptionCashValue"
        Me.lblRedemptionCashValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(308, 211)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(215, 22)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = "Redemption Cash Value:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblBalanceToPay
        '
        Me.lblBalanceToPay.BackColor = System.Drawing.Color.Transparent
        Me.lblBalanceToPay.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBalanceToPay.Location = New System.Drawing.Point(529, 107)
        Me.lblBalanceToPay.Name = "lblBalanceToPay"
        Me.lblBalanceToPay.Size = New System.Drawing.Size(144, 22)
        Me.lblBalanceToPay.TabIndex = 17
        Me.lblBalanceToPay.Text = "lblBalanceToPay"
        Me.lblBalanceToPay.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(308, 107)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(215, 22)
        Me.Label6.TabIndex = 16
        Me.Label6.Text = "Balance To Pay:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmLoyaltyRedeemPoints
        '
        Me.ClientSize = New System.Drawing.Size(757, 427)
        Me.Controls.Add(Me.lblBalanceToPay)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.lblRedemptionCashValue)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.lblCashVal)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblCurrentBal)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lblDisplay)
        Me.Controls.Add(Me.KeyPadControl1)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.Label2)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmLoyaltyRedeemPoints"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Title = "Enter Points To Redeem"
        Me.WantExitButton = False
        Me.WantOKButton = False
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.lblName, 0)
        Me.Controls.SetChildIndex(Me.KeyPadControl1, 0)
        Me.Controls.SetChildIndex(Me.lblDisplay, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.lblCurrentBal, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.lblCashVal, 0)
        Me.Controls.SetChildIndex(Me.Label5, 0)
        Me.Controls.SetChildIndex(Me.lblRedemptionCashValue, 0)
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.lblBalanceToPay, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents lblDisplay As System.Windows.Forms.Label
    Friend WithEvents KeyPadControl1 As CustomControl.Keypad
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblCurrentBal As System.Windows.Forms.Label
    Friend WithEvents lblCashVal As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblRedemptionCashValue As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblBalanceToPay As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label

End Class
