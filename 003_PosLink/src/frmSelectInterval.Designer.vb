<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectInterval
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
        Me.lstIntervals = New CustomControl.RoundedListview
        Me.SuspendLayout()
        '
        'lstIntervals
        '
        Me.lstIntervals.AllowHilightItem = True
        Me.lstIntervals.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstIntervals.BackColor = System.Drawing.Color.Transparent
        Me.lstIntervals.BackGroundColour = System.Drawing.Color.Black
        Me.lstIntervals.BeepDisabled = False
        Me.lstIntervals.CancelButtonText = "ESC"
        Me.lstIntervals.ClearBufferDelay = 3
        Me.lstIntervals.EnableKineticScroll = False
        Me.lstIntervals.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstIntervals.HeaderHeight = 30
        Me.lstIntervals.HilightBackColour = System.Drawing.Color.White
        Me.lstIntervals.HilightForeColour = System.Drawing.Color.Black
        Me.lstIntervals.ItemPadding = 0
        Me.lstIntervals.Location = New System.Drawing.Point(12, 60)
        Me.lstIntervals.MultiSelectMode = False
        Me.lstIntervals.MultiToggleMode = False
        Me.lstIntervals.Name = "lstIntervals"
        Me.lstIntervals.NoRecordsText = ""
        Me.lstIntervals.OKButtonText = "OK"
        Me.lstIntervals.SearchCol = 2
        Me.lstIntervals.SelectedIndex = 0
        Me.lstIntervals.ShowFooters = False
        Me.lstIntervals.ShowHeaders = False
        Me.lstIntervals.ShowOkCancelKeys = True
        Me.lstIntervals.ShowScrollKeys = True
        Me.lstIntervals.Size = New System.Drawing.Size(605, 351)
        Me.lstIntervals.TabIndex = 5
        Me.lstIntervals.Text = "RoundedListview1"
        Me.lstIntervals.TopIndex = CType(0, Long)
        Me.lstIntervals.UseFilteredSearch = False
        '
        'frmSelectInterval
        '
        Me.ClientSize = New System.Drawing.Size(633, 470)
        Me.Controls.Add(Me.lstIntervals)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmSelectInterval"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Title = "Select Interval"
        Me.WantExitButton = False
        Me.WantOKButton = False
        Me.Controls.SetChildIndex(Me.lstIntervals, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lstIntervals As CustomControl.RoundedListview
End Class
