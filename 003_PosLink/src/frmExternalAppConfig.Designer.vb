<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExternalAppConfig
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
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage4 = New System.Windows.Forms.TabPage
        Me.KPFlags = New CustomControl.FlagsControl
        Me.TabPage8 = New System.Windows.Forms.TabPage
        Me.KVFlags = New CustomControl.FlagsControl
        Me.TabControl1.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage8.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage8)
        Me.TabControl1.Location = New System.Drawing.Point(6, 38)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(740, 412)
        Me.TabControl1.TabIndex = 9
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.KPFlags)
        Me.TabPage4.Location = New System.Drawing.Point(4, 24)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(732, 384)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Enabled Kp's"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'KPFlags
        '
        Me.KPFlags.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.KPFlags.Flag = 0
        Me.KPFlags.Location = New System.Drawing.Point(3, 3)
        Me.KPFlags.Name = "KPFlags"
        Me.KPFlags.SingleColMode = False
        Me.KPFlags.Size = New System.Drawing.Size(729, 382)
        Me.KPFlags.TabIndex = 1
        '
        'TabPage8
        '
        Me.TabPage8.Controls.Add(Me.KVFlags)
        Me.TabPage8.Location = New System.Drawing.Point(4, 24)
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.Size = New System.Drawing.Size(732, 384)
        Me.TabPage8.TabIndex = 7
        Me.TabPage8.Text = "Enabled KV's"
        Me.TabPage8.UseVisualStyleBackColor = True
        '
        'KVFlags
        '
        Me.KVFlags.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.KVFlags.Flag = 0
        Me.KVFlags.Location = New System.Drawing.Point(3, 3)
        Me.KVFlags.Name = "KVFlags"
        Me.KVFlags.SingleColMode = False
        Me.KVFlags.Size = New System.Drawing.Size(729, 382)
        Me.KVFlags.TabIndex = 2
        '
        'frmExternalAppConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(752, 500)
        Me.Controls.Add(Me.TabControl1)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmExternalAppConfig"
        Me.OKButtonVisible = True
        Me.Title = "External App Configuration"
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage8.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents KPFlags As CustomControl.FlagsControl
    Friend WithEvents TabPage8 As System.Windows.Forms.TabPage
    Friend WithEvents KVFlags As CustomControl.FlagsControl
End Class
