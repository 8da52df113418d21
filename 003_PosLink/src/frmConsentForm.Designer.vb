<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConsentForm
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
        Me.ReportView1 = New CustomControl.ReportView()
        Me.chkConsent = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'ReportView1
        '
        Me.ReportView1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ReportView1.BackColor = System.Drawing.Color.White
        Me.ReportView1.BeepDisabled = False
        Me.ReportView1.BlockSelectMode = False
        Me.ReportView1.ButtonTheme = CustomControl.fsButton.Themes.White
        Me.ReportView1.Location = New System.Drawing.Point(12, 49)
        Me.ReportView1.Name = "ReportView1"
        Me.ReportView1.PageKeysTriggerEvents = False
        Me.ReportView1.ReportVisible = True
        Me.ReportView1.ShowScrollKeys = True
        Me.ReportView1.Size = New System.Drawing.Size(773, 483)
        Me.ReportView1.TabIndex = 5
        Me.ReportView1.Text = "ReportView1"
        '
        'chkConsent
        '
        Me.chkConsent.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkConsent.AutoSize = True
        Me.chkConsent.BackColor = System.Drawing.Color.Transparent
        Me.chkConsent.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkConsent.Location = New System.Drawing.Point(12, 555)
        Me.chkConsent.Name = "chkConsent"
        Me.chkConsent.Size = New System.Drawing.Size(563, 29)
        Me.chkConsent.TabIndex = 6
        Me.chkConsent.Text = "I give consent to store my fingerprint data on the Epos system"
        Me.chkConsent.UseVisualStyleBackColor = False
        '
        'frmConsentForm
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(800, 600)
        Me.Controls.Add(Me.chkConsent)
        Me.Controls.Add(Me.ReportView1)
        Me.Margin = New System.Windows.Forms.Padding(8, 10, 8, 10)
        Me.Name = "frmConsentForm"
        Me.Title = "Consent Form"
        Me.WantExitButton = False
        Me.WantPrintButton = True
        Me.Controls.SetChildIndex(Me.ReportView1, 0)
        Me.Controls.SetChildIndex(Me.chkConsent, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ReportView1 As CustomControl.ReportView
    Friend WithEvents chkConsent As System.Windows.Forms.CheckBox

End Class
