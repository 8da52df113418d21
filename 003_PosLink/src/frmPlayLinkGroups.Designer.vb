<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPlayLinkGroups
    Inherits PosLink.frmProgramBase

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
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
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtOffset = New System.Windows.Forms.TextBox()
        Me.txtDescription = New CustomControl.InputBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtCapacityUnit = New CustomControl.InputBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.FlagsControl1 = New CustomControl.FlagsControl()
        Me.txtDepositPerc = New CustomControl.InputBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.comDepositType = New CustomControl.ComboBoxEx()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(49, 37)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(143, 23)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Offset:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(198, 37)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(106, 24)
        Me.txtOffset.TabIndex = 76
        '
        'txtDescription
        '
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.Location = New System.Drawing.Point(198, 68)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.eWindows7
        Me.txtDescription.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.eMaskedText
        Me.txtDescription.Size = New System.Drawing.Size(423, 26)
        Me.txtDescription.TabIndex = 78
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(49, 68)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(141, 24)
        Me.Label2.TabIndex = 77
        Me.Label2.Text = "Description"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCapacityUnit
        '
        Me.txtCapacityUnit.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCapacityUnit.Location = New System.Drawing.Point(198, 102)
        Me.txtCapacityUnit.LookFeel = CustomControl.InputBox.enumLookAndFeel.eWindows7
        Me.txtCapacityUnit.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtCapacityUnit.MaxLength = 4
        Me.txtCapacityUnit.Name = "txtCapacityUnit"
        Me.txtCapacityUnit.PopupType = CustomControl.InputBox.MaskOptions.eInteger
        Me.txtCapacityUnit.Size = New System.Drawing.Size(141, 26)
        Me.txtCapacityUnit.TabIndex = 80
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(49, 102)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(141, 24)
        Me.Label1.TabIndex = 79
        Me.Label1.Text = "Capacity Unit:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'FlagsControl1
        '
        Me.FlagsControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlagsControl1.Flag = CType(0, Long)
        Me.FlagsControl1.Location = New System.Drawing.Point(53, 209)
        Me.FlagsControl1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.FlagsControl1.Name = "FlagsControl1"
        Me.FlagsControl1.SingleColMode = False
        Me.FlagsControl1.Size = New System.Drawing.Size(716, 414)
        Me.FlagsControl1.TabIndex = 93
        '
        'txtDepositPerc
        '
        Me.txtDepositPerc.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDepositPerc.DecimalPlaces = 2
        Me.txtDepositPerc.Location = New System.Drawing.Point(198, 136)
        Me.txtDepositPerc.LookFeel = CustomControl.InputBox.enumLookAndFeel.eWindows7
        Me.txtDepositPerc.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtDepositPerc.MaxLength = 4
        Me.txtDepositPerc.Name = "txtDepositPerc"
        Me.txtDepositPerc.PopupType = CustomControl.InputBox.MaskOptions.eInteger
        Me.txtDepositPerc.Size = New System.Drawing.Size(141, 26)
        Me.txtDepositPerc.TabIndex = 95
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(49, 136)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(141, 24)
        Me.Label3.TabIndex = 94
        Me.Label3.Text = "Deposit Value:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comDepositType
        '
        Me.comDepositType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comDepositType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comDepositType.FormattingEnabled = True
        Me.comDepositType.Location = New System.Drawing.Point(198, 169)
        Me.comDepositType.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.comDepositType.Name = "comDepositType"
        Me.comDepositType.Size = New System.Drawing.Size(250, 25)
        Me.comDepositType.TabIndex = 96
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(50, 169)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(141, 24)
        Me.Label4.TabIndex = 97
        Me.Label4.Text = "Deposit Type:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmPlayLinkGroups
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.BackColor = System.Drawing.Color.White
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(800, 700)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.comDepositType)
        Me.Controls.Add(Me.txtDepositPerc)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.FlagsControl1)
        Me.Controls.Add(Me.txtCapacityUnit)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "frmPlayLinkGroups"
        Me.OKButtonVisible = True
        Me.Title = "PlayLink Groups"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.txtCapacityUnit, 0)
        Me.Controls.SetChildIndex(Me.FlagsControl1, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.txtDepositPerc, 0)
        Me.Controls.SetChildIndex(Me.comDepositType, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtCapacityUnit As CustomControl.InputBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents FlagsControl1 As CustomControl.FlagsControl
    Friend WithEvents txtDepositPerc As CustomControl.InputBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents comDepositType As CustomControl.ComboBoxEx
    Friend WithEvents Label4 As System.Windows.Forms.Label
End Class
