<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetPluStockQty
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
        lblDisplay = New System.Windows.Forms.Label
        KeyPadControl1 = New CustomControl.Keypad
        GroupDisable = New System.Windows.Forms.GroupBox
        rdoEnabledOnZero = New System.Windows.Forms.RadioButton
        rdoDisabledOnZero = New System.Windows.Forms.RadioButton
        groupCountDown = New System.Windows.Forms.GroupBox
        RdoCountDownDisabled = New System.Windows.Forms.RadioButton
        RdoCountDownEnabled = New System.Windows.Forms.RadioButton
        GroupDisable.SuspendLayout()
        groupCountDown.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblDisplay
        '
        lblDisplay.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right))
        lblDisplay.BackColor = System.Drawing.Color.Transparent
        lblDisplay.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        lblDisplay.Location = New System.Drawing.Point(19, 76)
        lblDisplay.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        lblDisplay.Name = "lblDisplay"
        lblDisplay.Size = New System.Drawing.Size(260, 27)
        lblDisplay.TabIndex = 4
        lblDisplay.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'KeyPadControl1
        '
        KeyPadControl1.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        KeyPadControl1.BackColor = System.Drawing.Color.Transparent
        KeyPadControl1.BeepDisabled = False
        KeyPadControl1.Cols = 3
        KeyPadControl1.DecimalPlaces = 0
        KeyPadControl1.DisplayControl = Nothing
        KeyPadControl1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        KeyPadControl1.FontName = "Microsoft Sans Serif"
        KeyPadControl1.FontSize = 10.0!
        KeyPadControl1.FontStyle = System.Drawing.FontStyle.Regular
        KeyPadControl1.Location = New System.Drawing.Point(20, 108)
        KeyPadControl1.Margin = New System.Windows.Forms.Padding(4)
        KeyPadControl1.Name = "KeyPadControl1"
        KeyPadControl1.Password = False
        KeyPadControl1.Rows = 4
        KeyPadControl1.Size = New System.Drawing.Size(259, 264)
        KeyPadControl1.TabIndex = 3
        KeyPadControl1.Value = ""
        '
        'GroupDisable
        '
        GroupDisable.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        GroupDisable.BackColor = System.Drawing.Color.Transparent
        GroupDisable.Controls.Add(rdoEnabledOnZero)
        GroupDisable.Controls.Add(rdoDisabledOnZero)
        GroupDisable.Location = New System.Drawing.Point(286, 181)
        GroupDisable.Name = "GroupDisable"
        GroupDisable.Size = New System.Drawing.Size(247, 99)
        GroupDisable.TabIndex = 11
        GroupDisable.TabStop = False
        GroupDisable.Text = "Auto Disable"
        '
        'rdoEnabledOnZero
        '
        rdoEnabledOnZero.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        rdoEnabledOnZero.AutoSize = True
        rdoEnabledOnZero.BackColor = System.Drawing.Color.Transparent
        rdoEnabledOnZero.Location = New System.Drawing.Point(15, 35)
        rdoEnabledOnZero.Name = "rdoEnabledOnZero"
        rdoEnabledOnZero.Size = New System.Drawing.Size(210, 20)
        rdoEnabledOnZero.TabIndex = 12
        rdoEnabledOnZero.TabStop = True
        rdoEnabledOnZero.Text = "Plu Stays Enabled On Zero Qty"
        rdoEnabledOnZero.UseVisualStyleBackColor = False
        '
        'rdoDisabledOnZero
        '
        rdoDisabledOnZero.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        rdoDisabledOnZero.AutoSize = True
        rdoDisabledOnZero.BackColor = System.Drawing.Color.Transparent
        rdoDisabledOnZero.Location = New System.Drawing.Point(15, 61)
        rdoDisabledOnZero.Name = "rdoDisabledOnZero"
        rdoDisabledOnZero.Size = New System.Drawing.Size(169, 20)
        rdoDisabledOnZero.TabIndex = 11
        rdoDisabledOnZero.TabStop = True
        rdoDisabledOnZero.Text = "Disable Plu On Zero Qty"
        rdoDisabledOnZero.UseVisualStyleBackColor = False
        '
        'groupCountDown
        '
        groupCountDown.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        groupCountDown.BackColor = System.Drawing.Color.Transparent
        groupCountDown.Controls.Add(RdoCountDownDisabled)
        groupCountDown.Controls.Add(RdoCountDownEnabled)
        groupCountDown.Location = New System.Drawing.Point(286, 76)
        groupCountDown.Name = "groupCountDown"
        groupCountDown.Size = New System.Drawing.Size(246, 99)
        groupCountDown.TabIndex = 12
        groupCountDown.TabStop = False
        groupCountDown.Text = "Countdown"
        '
        'RdoCountDownDisabled
        '
        RdoCountDownDisabled.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        RdoCountDownDisabled.AutoSize = True
        RdoCountDownDisabled.BackColor = System.Drawing.Color.Transparent
        RdoCountDownDisabled.Location = New System.Drawing.Point(15, 62)
        RdoCountDownDisabled.Name = "RdoCountDownDisabled"
        RdoCountDownDisabled.Size = New System.Drawing.Size(150, 20)
        RdoCountDownDisabled.TabIndex = 10
        RdoCountDownDisabled.TabStop = True
        RdoCountDownDisabled.Text = "Countdown Disabled"
        RdoCountDownDisabled.UseVisualStyleBackColor = False
        '
        'RdoCountDownEnabled
        '
        RdoCountDownEnabled.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        RdoCountDownEnabled.AutoSize = True
        RdoCountDownEnabled.BackColor = System.Drawing.Color.Transparent
        RdoCountDownEnabled.Location = New System.Drawing.Point(15, 34)
        RdoCountDownEnabled.Name = "RdoCountDownEnabled"
        RdoCountDownEnabled.Size = New System.Drawing.Size(146, 20)
        RdoCountDownEnabled.TabIndex = 9
        RdoCountDownEnabled.TabStop = True
        RdoCountDownEnabled.Text = "Countdown Enabled"
        RdoCountDownEnabled.UseVisualStyleBackColor = False
        '
        'frmSetPluStockQty
        '
        Me.ClientSize = New System.Drawing.Size(554, 408)
        Me.Controls.Add(groupCountDown)
        Me.Controls.Add(GroupDisable)
        Me.Controls.Add(lblDisplay)
        Me.Controls.Add(KeyPadControl1)
        Me.Margin = New System.Windows.Forms.Padding(8, 10, 8, 10)
        Me.Name = "frmSetPluStockQty"
        Me.ShowInTaskbar = False
        Me.Title = "Plu Stock Quantity"
        Me.WantExitButton = False
        Me.WantOKButton = False
        Me.Controls.SetChildIndex(Me.KeyPadControl1, 0)
        Me.Controls.SetChildIndex(Me.lblDisplay, 0)
        Me.Controls.SetChildIndex(Me.GroupDisable, 0)
        Me.Controls.SetChildIndex(Me.groupCountDown, 0)
        GroupDisable.ResumeLayout(False)
        GroupDisable.PerformLayout()
        groupCountDown.ResumeLayout(False)
        groupCountDown.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblDisplay As System.Windows.Forms.Label
    Friend WithEvents KeyPadControl1 As CustomControl.Keypad
    Friend WithEvents GroupDisable As System.Windows.Forms.GroupBox
    Friend WithEvents rdoEnabledOnZero As System.Windows.Forms.RadioButton
    Friend WithEvents rdoDisabledOnZero As System.Windows.Forms.RadioButton
    Friend WithEvents groupCountDown As System.Windows.Forms.GroupBox
    Friend WithEvents RdoCountDownDisabled As System.Windows.Forms.RadioButton
    Friend WithEvents RdoCountDownEnabled As System.Windows.Forms.RadioButton
End Class
