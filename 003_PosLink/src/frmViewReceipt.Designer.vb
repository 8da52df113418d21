<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmViewReceipt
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
        Me.ReportView1 = New CustomControl.ReportView()
        Me.ledMasterStatus = New CustomControl.Led()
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
        Me.ReportView1.ButtonTheme = CustomControl.fsButton.Themes.eUpper
        Me.ReportView1.Location = New System.Drawing.Point(21, 63)
        Me.ReportView1.Name = "ReportView1"
        Me.ReportView1.PageKeysTriggerEvents = False
        Me.ReportView1.ReportVisible = True
        Me.ReportView1.ShowScrollKeys = True
        Me.ReportView1.Size = New System.Drawing.Size(642, 353)
        Me.ReportView1.TabIndex = 4
        Me.ReportView1.Text = "ReportView1"
        '
        'ledMasterStatus
        '
        Me.ledMasterStatus.Active = True
        Me.ledMasterStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ledMasterStatus.BackColor = System.Drawing.Color.Transparent
        Me.ledMasterStatus.ColorOff = System.Drawing.Color.Red
        Me.ledMasterStatus.ColorOn = System.Drawing.Color.Lime
        Me.ledMasterStatus.Flash = False
        Me.ledMasterStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ledMasterStatus.Location = New System.Drawing.Point(21, 36)
        Me.ledMasterStatus.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ledMasterStatus.Name = "ledMasterStatus"
        Me.ledMasterStatus.Size = New System.Drawing.Size(18, 20)
        Me.ledMasterStatus.TabIndex = 12
        '
        'frmViewReceipt
        '
        Me.ClientSize = New System.Drawing.Size(679, 471)
        Me.Controls.Add(Me.ledMasterStatus)
        Me.Controls.Add(Me.ReportView1)
        Me.Margin = New System.Windows.Forms.Padding(8, 10, 8, 10)
        Me.Name = "frmViewReceipt"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Title = "View Receipt"
        Me.WantExitButton = False
        Me.Controls.SetChildIndex(Me.ReportView1, 0)
        Me.Controls.SetChildIndex(Me.ledMasterStatus, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ReportView1 As CustomControl.ReportView
    Friend WithEvents ledMasterStatus As CustomControl.Led
End Class
