<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmKVTicketInfo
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
        Me.lstOrders = New CustomControl.RoundedListview()
        Me.SuspendLayout()
        '
        'lstOrders
        '
        Me.lstOrders.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstOrders.Location = New System.Drawing.Point(12, 60)
        Me.lstOrders.Name = "lstOrders"
        Me.lstOrders.ShowHeaders = True
        Me.lstOrders.ShowOkCancelKeys = False
        Me.lstOrders.ShowScrollKeys = True
        Me.lstOrders.Size = New System.Drawing.Size(726, 375)
        Me.lstOrders.TabIndex = 5
        '
        'frmKVTicketInfo
        '
        Me.ClientSize = New System.Drawing.Size(750, 494)
        Me.Controls.Add(Me.lstOrders)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmKVTicketInfo"
        Me.Title = "Ticket Info"
        Me.WantOKButton = False
        Me.Controls.SetChildIndex(Me.lstOrders, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lstOrders As CustomControl.RoundedListview
End Class
