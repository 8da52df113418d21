<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrintSpooler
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
        Me.lstSpooled = New CustomControl.RoundedListview()
        Me.SuspendLayout()
        '
        'lstSpooled
        '
        Me.lstSpooled.AllowHilightItem = True
        Me.lstSpooled.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstSpooled.Location = New System.Drawing.Point(12, 60)
        Me.lstSpooled.Name = "lstSpooled"
        Me.lstSpooled.ShowHeaders = True
        Me.lstSpooled.ShowOkCancelKeys = False
        Me.lstSpooled.ShowScrollKeys = True
        Me.lstSpooled.Size = New System.Drawing.Size(726, 375)
        Me.lstSpooled.TabIndex = 5
        '
        'frmPrintSpooler
        '
        Me.ClientSize = New System.Drawing.Size(750, 494)
        Me.Controls.Add(Me.lstSpooled)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmPrintSpooler"
        Me.Title = "Print Spooler"
        Me.WantOKButton = False
        Me.WantPrintButton = True
        Me.Controls.SetChildIndex(Me.lstSpooled, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lstSpooled As CustomControl.RoundedListview
End Class
