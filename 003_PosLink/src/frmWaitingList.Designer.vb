<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWaitingList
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
        Me.RoundedListview1 = New CustomControl.RoundedListview()
        Me.SuspendLayout()
        '
        'RoundedListview1
        '
        Me.RoundedListview1.AllowHilightItem = True
        Me.RoundedListview1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.RoundedListview1.BackGroundColour = System.Drawing.Color.Black
        Me.RoundedListview1.ButtonTheme = CustomControl.fsButton.Themes.eListContainer
        Me.RoundedListview1.HeaderHeight = 30
        Me.RoundedListview1.HilightBackColour = System.Drawing.Color.White
        Me.RoundedListview1.HilightForeColour = System.Drawing.Color.Black
        Me.RoundedListview1.ItemPadding = 12
        Me.RoundedListview1.Location = New System.Drawing.Point(13, 54)
        Me.RoundedListview1.Name = "RoundedListview1"
        Me.RoundedListview1.ShowOkCancelKeys = False
        Me.RoundedListview1.ShowScrollKeys = True
        Me.RoundedListview1.Size = New System.Drawing.Size(998, 640)
        Me.RoundedListview1.TabIndex = 5
        '
        'frmWaitingList
        '
        Me.ClientSize = New System.Drawing.Size(1024, 768)
        Me.Controls.Add(Me.RoundedListview1)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmWaitingList"
        Me.Title = "Waiting List"
        Me.Controls.SetChildIndex(Me.RoundedListview1, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RoundedListview1 As CustomControl.RoundedListview
End Class
