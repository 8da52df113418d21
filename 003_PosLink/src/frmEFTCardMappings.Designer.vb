<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEFTCardMappings
    Inherits frmProgramBase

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
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtOffset = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtDescription = New CustomControl.InputBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.comMedias = New CustomControl.ComboBoxEx()
        Me.FlagsControl1 = New CustomControl.FlagsControl()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(49, 37)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(143, 26)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Mapping No:"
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
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(82, 102)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(109, 26)
        Me.Label2.TabIndex = 79
        Me.Label2.Text = "Media:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDescription
        '
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.Location = New System.Drawing.Point(198, 68)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtDescription.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtDescription.MaxLength = 50
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.strName
        Me.txtDescription.Size = New System.Drawing.Size(423, 26)
        Me.txtDescription.TabIndex = 78
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(82, 68)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(109, 26)
        Me.Label4.TabIndex = 77
        Me.Label4.Text = "Media String:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comMedias
        '
        Me.comMedias.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comMedias.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comMedias.FormattingEnabled = True
        Me.comMedias.Location = New System.Drawing.Point(201, 103)
        Me.comMedias.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.comMedias.Name = "comMedias"
        Me.comMedias.Size = New System.Drawing.Size(419, 25)
        Me.comMedias.TabIndex = 80
        '
        'FlagsControl1
        '
        Me.FlagsControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlagsControl1.Flag = CType(0, Long)
        Me.FlagsControl1.Location = New System.Drawing.Point(15, 151)
        Me.FlagsControl1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.FlagsControl1.Name = "FlagsControl1"
        Me.FlagsControl1.SingleColMode = False
        Me.FlagsControl1.Size = New System.Drawing.Size(766, 316)
        Me.FlagsControl1.TabIndex = 86
        '
        'frmEFTCardMappings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(800, 600)
        Me.Controls.Add(Me.FlagsControl1)
        Me.Controls.Add(Me.comMedias)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "frmEFTCardMappings"
        Me.OKButtonVisible = True
        Me.Title = "EFT Card Mappings"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.comMedias, 0)
        Me.Controls.SetChildIndex(Me.FlagsControl1, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents comMedias As CustomControl.ComboBoxEx
    Friend WithEvents FlagsControl1 As CustomControl.FlagsControl
End Class
