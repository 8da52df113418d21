<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmIRCDiag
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
        Me.lstDetails = New CustomControl.RoundedListview()
        Me.SuspendLayout()
        '
        'lstDetails
        '
        Me.lstDetails.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstDetails.Location = New System.Drawing.Point(12, 60)
        Me.lstDetails.Name = "lstDetails"
        Me.lstDetails.ShowOkCancelKeys = False
        Me.lstDetails.Size = New System.Drawing.Size(726, 375)
        Me.lstDetails.TabIndex = 5
        '
        'frmIRCDiag
        '
        Me.ClientSize = New System.Drawing.Size(750, 494)
        Me.Controls.Add(Me.lstDetails)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmIRCDiag"
        Me.Title = "Terminal Diagnostics"
        Me.WantOKButton = False
        Me.Controls.SetChildIndex(Me.lstDetails, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lstDetails As CustomControl.RoundedListview
End Class
