<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrintProgram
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
        Me.lstPrograms = New CustomControl.RoundedListview()
        Me.SuspendLayout()
        '
        'lstPrograms
        '
        Me.lstPrograms.AllowHilightItem = True
        Me.lstPrograms.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstPrograms.CancelButtonText = "ESC"
        Me.lstPrograms.Location = New System.Drawing.Point(12, 60)
        Me.lstPrograms.Name = "lstPrograms"
        Me.lstPrograms.OKButtonText = "OK"
        Me.lstPrograms.SearchCol = 2
        Me.lstPrograms.ShowOkCancelKeys = True
        Me.lstPrograms.ShowScrollKeys = True
        Me.lstPrograms.Size = New System.Drawing.Size(726, 375)
        Me.lstPrograms.TabIndex = 5
        '
        'frmPrintProgram
        '
        Me.ClientSize = New System.Drawing.Size(750, 494)
        Me.Controls.Add(Me.lstPrograms)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmPrintProgram"
        Me.Title = "Print Program"
        Me.WantExitButton = False
        Me.WantOKButton = False
        Me.Controls.SetChildIndex(Me.lstPrograms, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lstPrograms As CustomControl.RoundedListview
End Class
