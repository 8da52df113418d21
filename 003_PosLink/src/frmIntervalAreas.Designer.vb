<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmIntervalAreas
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
        Me.txtDescription = New CustomControl.InputBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.chkKPRedirect = New System.Windows.Forms.CheckBox()
        Me.KPFlags = New CustomControl.FlagsControl()
        Me.chkWantBillNumbers = New System.Windows.Forms.CheckBox()
        Me.txtjournalDescription = New CustomControl.InputBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.KVFlags = New CustomControl.FlagsControl()
        Me.chkKVRedirect = New System.Windows.Forms.CheckBox()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(61, 40)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(111, 19)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Interval Area No:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(177, 40)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(83, 21)
        Me.txtOffset.TabIndex = 76
        '
        'txtDescription
        '
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.Location = New System.Drawing.Point(177, 76)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.Label
        Me.txtDescription.MaxLength = 100
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.KeyPad
        Me.txtDescription.Size = New System.Drawing.Size(410, 22)
        Me.txtDescription.TabIndex = 78
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(87, 76)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(85, 20)
        Me.Label2.TabIndex = 77
        Me.Label2.Text = "Description"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkKPRedirect
        '
        Me.chkKPRedirect.AutoSize = True
        Me.chkKPRedirect.Location = New System.Drawing.Point(15, 6)
        Me.chkKPRedirect.Name = "chkKPRedirect"
        Me.chkKPRedirect.Size = New System.Drawing.Size(91, 19)
        Me.chkKPRedirect.TabIndex = 79
        Me.chkKPRedirect.Text = "KP Redirect"
        Me.chkKPRedirect.UseVisualStyleBackColor = True
        '
        'KPFlags
        '
        Me.KPFlags.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.KPFlags.Flag = CType(0, Long)
        Me.KPFlags.Location = New System.Drawing.Point(6, 31)
        Me.KPFlags.Name = "KPFlags"
        Me.KPFlags.SingleColMode = False
        Me.KPFlags.Size = New System.Drawing.Size(658, 201)
        Me.KPFlags.TabIndex = 80
        '
        'chkWantBillNumbers
        '
        Me.chkWantBillNumbers.AutoSize = True
        Me.chkWantBillNumbers.Location = New System.Drawing.Point(177, 130)
        Me.chkWantBillNumbers.Name = "chkWantBillNumbers"
        Me.chkWantBillNumbers.Size = New System.Drawing.Size(157, 19)
        Me.chkWantBillNumbers.TabIndex = 81
        Me.chkWantBillNumbers.Text = "Assign Interval Order No"
        Me.chkWantBillNumbers.UseVisualStyleBackColor = True
        '
        'txtjournalDescription
        '
        Me.txtjournalDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtjournalDescription.Location = New System.Drawing.Point(177, 102)
        Me.txtjournalDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.Label
        Me.txtjournalDescription.MaxLength = 30
        Me.txtjournalDescription.Name = "txtjournalDescription"
        Me.txtjournalDescription.PopupType = CustomControl.InputBox.MaskOptions.KeyPad
        Me.txtjournalDescription.Size = New System.Drawing.Size(410, 22)
        Me.txtjournalDescription.TabIndex = 83
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(29, 102)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(143, 20)
        Me.Label3.TabIndex = 82
        Me.Label3.Text = "Journal Description:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(12, 155)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(678, 266)
        Me.TabControl1.TabIndex = 84
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.KPFlags)
        Me.TabPage1.Controls.Add(Me.chkKPRedirect)
        Me.TabPage1.Location = New System.Drawing.Point(4, 24)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(670, 238)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "KP Flags"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.KVFlags)
        Me.TabPage2.Controls.Add(Me.chkKVRedirect)
        Me.TabPage2.Location = New System.Drawing.Point(4, 24)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(670, 238)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "KV Flags"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'KVFlags
        '
        Me.KVFlags.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.KVFlags.Flag = CType(0, Long)
        Me.KVFlags.Location = New System.Drawing.Point(6, 31)
        Me.KVFlags.Name = "KVFlags"
        Me.KVFlags.SingleColMode = False
        Me.KVFlags.Size = New System.Drawing.Size(658, 201)
        Me.KVFlags.TabIndex = 82
        '
        'chkKVRedirect
        '
        Me.chkKVRedirect.AutoSize = True
        Me.chkKVRedirect.Location = New System.Drawing.Point(15, 6)
        Me.chkKVRedirect.Name = "chkKVRedirect"
        Me.chkKVRedirect.Size = New System.Drawing.Size(90, 19)
        Me.chkKVRedirect.TabIndex = 81
        Me.chkKVRedirect.Text = "KV Redirect"
        Me.chkKVRedirect.UseVisualStyleBackColor = True
        '
        'frmIntervalAreas
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(705, 473)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.txtjournalDescription)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.chkWantBillNumbers)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmIntervalAreas"
        Me.OKButtonVisible = True
        Me.Title = "Interval Areas"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.chkWantBillNumbers, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.txtjournalDescription, 0)
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents chkKPRedirect As System.Windows.Forms.CheckBox
    Friend WithEvents KPFlags As CustomControl.FlagsControl
    Friend WithEvents chkWantBillNumbers As System.Windows.Forms.CheckBox
    Friend WithEvents txtjournalDescription As CustomControl.InputBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents KVFlags As CustomControl.FlagsControl
    Friend WithEvents chkKVRedirect As System.Windows.Forms.CheckBox
End Class
