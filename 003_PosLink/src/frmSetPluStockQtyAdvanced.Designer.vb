<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetPluStockQtyAdvanced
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
        Me.KeyPadControl1 = New CustomControl.Keypad
        Me.LabelEx1 = New CustomControl.LabelEx
        Me.LabelEx2 = New CustomControl.LabelEx
        Me.LabelEx3 = New CustomControl.LabelEx
        Me.LabelEx4 = New CustomControl.LabelEx
        Me.lblQty = New CustomControl.LabelEx
        Me.lblProduced = New CustomControl.LabelEx
        Me.lblExpiry = New CustomControl.LabelEx
        Me.btnAdjust = New CustomControl.fsButton
        Me.btnWaste = New CustomControl.fsButton
        Me.lblExPireTitle = New CustomControl.LabelEx
        Me.SuspendLayout()
        '
        'KeyPadControl1
        '
        Me.KeyPadControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.KeyPadControl1.BackColor = System.Drawing.Color.Transparent
        Me.KeyPadControl1.BeepDisabled = False
        Me.KeyPadControl1.ButtonPadding = 0
        Me.KeyPadControl1.ButtonTheme = CustomControl.fsButton.Themes.GlossyRoundGradientGreen
        Me.KeyPadControl1.Cols = 6
        Me.KeyPadControl1.DecimalPlaces = 0
        Me.KeyPadControl1.DisplayControl = Nothing
        Me.KeyPadControl1.EnableRaisingEvents = True
        Me.KeyPadControl1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.KeyPadControl1.FontName = "Microsoft Sans Serif"
        Me.KeyPadControl1.FontSize = 10.0!
        Me.KeyPadControl1.FontStyle = System.Drawing.FontStyle.Regular
        Me.KeyPadControl1.FreeDecimal = False
        Me.KeyPadControl1.Keygap = 5
        Me.KeyPadControl1.Location = New System.Drawing.Point(13, 79)
        Me.KeyPadControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.KeyPadControl1.Mask = CustomControl.Keypad.eMaskOptions.NoMask
        Me.KeyPadControl1.MaxEntryLength = 0
        Me.KeyPadControl1.MaxValue = CType(0, Long)
        Me.KeyPadControl1.MinEntryLength = 0
        Me.KeyPadControl1.MouseEventsDisabled = False
        Me.KeyPadControl1.Name = "KeyPadControl1"
        Me.KeyPadControl1.Password = False
        Me.KeyPadControl1.Rows = 1
        Me.KeyPadControl1.Size = New System.Drawing.Size(717, 108)
        Me.KeyPadControl1.SizeToFit = False
        Me.KeyPadControl1.TabIndex = 3
        Me.KeyPadControl1.Value = ""
        Me.KeyPadControl1.WantABCText = False
        '
        'LabelEx1
        '
        Me.LabelEx1.BackColor = System.Drawing.Color.Transparent
        Me.LabelEx1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelEx1.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelEx1.Location = New System.Drawing.Point(13, 194)
        Me.LabelEx1.Name = "LabelEx1"
        Me.LabelEx1.Size = New System.Drawing.Size(268, 23)
        Me.LabelEx1.TabIndex = 6
        Me.LabelEx1.Text = "Latest Production"
        Me.LabelEx1.TextAlign = CustomControl.LabelEx.eContentAlignment.MiddleLeft
        '
        'LabelEx2
        '
        Me.LabelEx2.BackColor = System.Drawing.Color.Transparent
        Me.LabelEx2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelEx2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelEx2.Location = New System.Drawing.Point(13, 223)
        Me.LabelEx2.Name = "LabelEx2"
        Me.LabelEx2.Size = New System.Drawing.Size(95, 23)
        Me.LabelEx2.TabIndex = 7
        Me.LabelEx2.Text = "Quantity"
        Me.LabelEx2.TextAlign = CustomControl.LabelEx.eContentAlignment.MiddleRight
        '
        'LabelEx3
        '
        Me.LabelEx3.BackColor = System.Drawing.Color.Transparent
        Me.LabelEx3.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelEx3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelEx3.Location = New System.Drawing.Point(12, 252)
        Me.LabelEx3.Name = "LabelEx3"
        Me.LabelEx3.Size = New System.Drawing.Size(95, 23)
        Me.LabelEx3.TabIndex = 8
        Me.LabelEx3.Text = "Produced"
        Me.LabelEx3.TextAlign = CustomControl.LabelEx.eContentAlignment.MiddleRight
        '
        'LabelEx4
        '
        Me.LabelEx4.BackColor = System.Drawing.Color.Transparent
        Me.LabelEx4.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelEx4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelEx4.Location = New System.Drawing.Point(13, 281)
        Me.LabelEx4.Name = "LabelEx4"
        Me.LabelEx4.Size = New System.Drawing.Size(95, 23)
        Me.LabelEx4.TabIndex = 9
        Me.LabelEx4.Text = "Expiry"
        Me.LabelEx4.TextAlign = CustomControl.LabelEx.eContentAlignment.MiddleRight
        '
        'lblQty
        '
        Me.lblQty.BackColor = System.Drawing.Color.Transparent
        Me.lblQty.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblQty.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblQty.Location = New System.Drawing.Point(128, 223)
        Me.lblQty.Name = "lblQty"
        Me.lblQty.Size = New System.Drawing.Size(95, 23)
        Me.lblQty.TabIndex = 10
        Me.lblQty.Text = "Quantity"
        Me.lblQty.TextAlign = CustomControl.LabelEx.eContentAlignment.MiddleLeft
        '
        'lblProduced
        '
        Me.lblProduced.BackColor = System.Drawing.Color.Transparent
        Me.lblProduced.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblProduced.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProduced.Location = New System.Drawing.Point(128, 252)
        Me.lblProduced.Name = "lblProduced"
        Me.lblProduced.Size = New System.Drawing.Size(187, 23)
        Me.lblProduced.TabIndex = 11
        Me.lblProduced.Text = "Quantity"
        Me.lblProduced.TextAlign = CustomControl.LabelEx.eContentAlignment.MiddleLeft
        '
        'lblExpiry
        '
        Me.lblExpiry.BackColor = System.Drawing.Color.Transparent
        Me.lblExpiry.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblExpiry.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExpiry.Location = New System.Drawing.Point(128, 281)
        Me.lblExpiry.Name = "lblExpiry"
        Me.lblExpiry.Size = New System.Drawing.Size(187, 23)
        Me.lblExpiry.TabIndex = 12
        Me.lblExpiry.Text = "Quantity"
        Me.lblExpiry.TextAlign = CustomControl.LabelEx.eContentAlignment.MiddleLeft
        '
        'btnAdjust
        '
        Me.btnAdjust.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAdjust.BackColor = System.Drawing.Color.Transparent
        Me.btnAdjust.Location = New System.Drawing.Point(13, 321)
        Me.btnAdjust.Name = "btnAdjust"
        Me.btnAdjust.Size = New System.Drawing.Size(94, 33)
        Me.btnAdjust.TabIndex = 13
        Me.btnAdjust.Text = "Adjust"
        '
        'btnWaste
        '
        Me.btnWaste.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnWaste.BackColor = System.Drawing.Color.Transparent
        Me.btnWaste.Location = New System.Drawing.Point(113, 321)
        Me.btnWaste.Name = "btnWaste"
        Me.btnWaste.Size = New System.Drawing.Size(94, 33)
        Me.btnWaste.TabIndex = 14
        Me.btnWaste.Text = "Waste"
        '
        'lblExPireTitle
        '
        Me.lblExPireTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblExPireTitle.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblExPireTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExPireTitle.Location = New System.Drawing.Point(12, 40)
        Me.lblExPireTitle.Name = "lblExPireTitle"
        Me.lblExPireTitle.Size = New System.Drawing.Size(529, 23)
        Me.lblExPireTitle.TabIndex = 15
        Me.lblExPireTitle.Text = "lblExPireTitle"
        Me.lblExPireTitle.TextAlign = CustomControl.LabelEx.eContentAlignment.MiddleLeft
        '
        'frmSetPluStockQtyAdvanced
        '
        Me.ClientSize = New System.Drawing.Size(750, 364)
        Me.Controls.Add(Me.lblExPireTitle)
        Me.Controls.Add(Me.btnWaste)
        Me.Controls.Add(Me.btnAdjust)
        Me.Controls.Add(Me.lblExpiry)
        Me.Controls.Add(Me.lblProduced)
        Me.Controls.Add(Me.lblQty)
        Me.Controls.Add(Me.LabelEx4)
        Me.Controls.Add(Me.LabelEx3)
        Me.Controls.Add(Me.LabelEx2)
        Me.Controls.Add(Me.LabelEx1)
        Me.Controls.Add(Me.KeyPadControl1)
        Me.Margin = New System.Windows.Forms.Padding(8, 10, 8, 10)
        Me.Name = "frmSetPluStockQtyAdvanced"
        Me.Title = "Plu Stock Quantity"
        Me.Controls.SetChildIndex(Me.KeyPadControl1, 0)
        Me.Controls.SetChildIndex(Me.LabelEx1, 0)
        Me.Controls.SetChildIndex(Me.LabelEx2, 0)
        Me.Controls.SetChildIndex(Me.LabelEx3, 0)
        Me.Controls.SetChildIndex(Me.LabelEx4, 0)
        Me.Controls.SetChildIndex(Me.lblQty, 0)
        Me.Controls.SetChildIndex(Me.lblProduced, 0)
        Me.Controls.SetChildIndex(Me.lblExpiry, 0)
        Me.Controls.SetChildIndex(Me.btnAdjust, 0)
        Me.Controls.SetChildIndex(Me.btnWaste, 0)
        Me.Controls.SetChildIndex(Me.lblExPireTitle, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents KeyPadControl1 As CustomControl.Keypad
    Friend WithEvents LabelEx1 As CustomControl.LabelEx
    Friend WithEvents LabelEx2 As CustomControl.LabelEx
    Friend WithEvents LabelEx3 As CustomControl.LabelEx
    Friend WithEvents LabelEx4 As CustomControl.LabelEx
    Friend WithEvents lblQty As CustomControl.LabelEx
    Friend WithEvents lblProduced As CustomControl.LabelEx
    Friend WithEvents lblExpiry As CustomControl.LabelEx
    Friend WithEvents btnAdjust As CustomControl.fsButton
    Friend WithEvents btnWaste As CustomControl.fsButton
    Friend WithEvents lblExPireTitle As CustomControl.LabelEx
End Class
