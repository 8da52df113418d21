<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmViewReceipts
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
        Me.ReportView1 = New CustomControl.ReportView
        Me.SuspendLayout()
        '
        'ReportView1
        '
        Me.ReportView1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ReportView1.BackColor = System.Drawing.Color.White
        Me.ReportView1.BlockSelectMode = False
        Me.ReportView1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReportView1.Location = New System.Drawing.Point(12, 63)
        Me.ReportView1.Name = "ReportView1"
        Me.ReportView1.PageKeysTriggerEvents = True
        Me.ReportView1.ReportVisible = True
        Me.ReportView1.ShowScrollKeys = True
        Me.ReportView1.Size = New System.Drawing.Size(551, 311)
        Me.ReportView1.TabIndex = 4
        Me.ReportView1.Text = "ReportView1"
        '
        'frmViewReceipts
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(578, 422)
        Me.Controls.Add(Me.ReportView1)
        Me.Margin = New System.Windows.Forms.Padding(8, 10, 8, 10)
        Me.Name = "frmViewReceipts"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Title = "View Receipts"
        Me.WantExitButton = False
        Me.WantPrintButton = True
        Me.Controls.SetChildIndex(Me.ReportView1, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ReportView1 As CustomControl.ReportView

End Class
