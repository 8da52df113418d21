<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmClerkSecurity
    Inherits PosLink.frmProgramBase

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
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Flags1 = New CustomControl.FlagsControl()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.comFloorPlan = New CustomControl.ComboBoxEx()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.comPriceLevel = New CustomControl.ComboBoxEx()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.comKeyLevel = New CustomControl.ComboBoxEx()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Flags2 = New CustomControl.FlagsControl()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.Flags3 = New CustomControl.FlagsControl()
        Me.txtDescription = New CustomControl.InputBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.Flags4 = New CustomControl.FlagsControl()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(6, 31)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(143, 19)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Security Level:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(154, 31)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(83, 21)
        Me.txtOffset.TabIndex = 76
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Location = New System.Drawing.Point(9, 82)
        Me.TabControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(586, 344)
        Me.TabControl1.TabIndex = 79
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Flags1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 24)
        Me.TabPage1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TabPage1.Size = New System.Drawing.Size(578, 316)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Permit Options"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Flags1
        '
        Me.Flags1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Flags1.Flag = CType(0, Long)
        Me.Flags1.Location = New System.Drawing.Point(5, 8)
        Me.Flags1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Flags1.Name = "Flags1"
        Me.Flags1.SingleColMode = False
        Me.Flags1.Size = New System.Drawing.Size(565, 300)
        Me.Flags1.TabIndex = 0
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.comFloorPlan)
        Me.TabPage2.Controls.Add(Me.Label3)
        Me.TabPage2.Controls.Add(Me.comPriceLevel)
        Me.TabPage2.Controls.Add(Me.Label2)
        Me.TabPage2.Controls.Add(Me.comKeyLevel)
        Me.TabPage2.Controls.Add(Me.Label4)
        Me.TabPage2.Location = New System.Drawing.Point(4, 24)
        Me.TabPage2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TabPage2.Size = New System.Drawing.Size(578, 316)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Sign On"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'comFloorPlan
        '
        Me.comFloorPlan.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comFloorPlan.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comFloorPlan.FormattingEnabled = True
        Me.comFloorPlan.Location = New System.Drawing.Point(199, 57)
        Me.comFloorPlan.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comFloorPlan.Name = "comFloorPlan"
        Me.comFloorPlan.Size = New System.Drawing.Size(215, 22)
        Me.comFloorPlan.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(7, 57)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(185, 20)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Default FloorPlan Level:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comPriceLevel
        '
        Me.comPriceLevel.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comPriceLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comPriceLevel.FormattingEnabled = True
        Me.comPriceLevel.Location = New System.Drawing.Point(199, 34)
        Me.comPriceLevel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comPriceLevel.Name = "comPriceLevel"
        Me.comPriceLevel.Size = New System.Drawing.Size(215, 22)
        Me.comPriceLevel.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(7, 34)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(185, 20)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Default Price Level:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKeyLevel
        '
        Me.comKeyLevel.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comKeyLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comKeyLevel.FormattingEnabled = True
        Me.comKeyLevel.Location = New System.Drawing.Point(199, 12)
        Me.comKeyLevel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comKeyLevel.Name = "comKeyLevel"
        Me.comKeyLevel.Size = New System.Drawing.Size(215, 22)
        Me.comKeyLevel.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(7, 13)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(185, 19)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Default Keyboard Level:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.Flags2)
        Me.TabPage3.Location = New System.Drawing.Point(4, 24)
        Me.TabPage3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(578, 316)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Features 1"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'Flags2
        '
        Me.Flags2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Flags2.Flag = CType(0, Long)
        Me.Flags2.Location = New System.Drawing.Point(5, 8)
        Me.Flags2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Flags2.Name = "Flags2"
        Me.Flags2.SingleColMode = False
        Me.Flags2.Size = New System.Drawing.Size(565, 300)
        Me.Flags2.TabIndex = 1
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.Flags3)
        Me.TabPage4.Location = New System.Drawing.Point(4, 24)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(578, 316)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Features 2"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'Flags3
        '
        Me.Flags3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Flags3.Flag = CType(0, Long)
        Me.Flags3.Location = New System.Drawing.Point(5, 8)
        Me.Flags3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Flags3.Name = "Flags3"
        Me.Flags3.SingleColMode = False
        Me.Flags3.Size = New System.Drawing.Size(565, 300)
        Me.Flags3.TabIndex = 2
        '
        'txtDescription
        '
        Me.txtDescription.Location = New System.Drawing.Point(154, 54)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.TextPopup
        Me.txtDescription.Size = New System.Drawing.Size(330, 20)
        Me.txtDescription.TabIndex = 78
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(63, 54)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(85, 17)
        Me.Label5.TabIndex = 77
        Me.Label5.Text = "Description"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.Flags4)
        Me.TabPage5.Location = New System.Drawing.Point(4, 24)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(578, 316)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Features 3"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'Flags4
        '
        Me.Flags4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Flags4.Flag = CType(0, Long)
        Me.Flags4.Location = New System.Drawing.Point(7, 8)
        Me.Flags4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Flags4.Name = "Flags4"
        Me.Flags4.SingleColMode = False
        Me.Flags4.Size = New System.Drawing.Size(565, 300)
        Me.Flags4.TabIndex = 3
        '
        'frmClerkSecurity
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(607, 488)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmClerkSecurity"
        Me.OKButtonVisible = True
        Me.Title = "Clerk Security"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label5, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents Flags1 As CustomControl.FlagsControl
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents comFloorPlan As CustomControl.ComboBoxEx
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents comPriceLevel As CustomControl.ComboBoxEx
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents comKeyLevel As CustomControl.ComboBoxEx
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents Flags2 As CustomControl.FlagsControl
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents Flags3 As CustomControl.FlagsControl
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents Flags4 As CustomControl.FlagsControl
End Class
