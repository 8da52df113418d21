<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectTransaction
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
        Me.lstGuests = New CustomControl.RoundedListview()
        Me.SuspendLayout()
        '
        'lstGuests
        '
        Me.lstGuests.AllowHilightItem = True
        Me.lstGuests.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lstGuests.BackColor = System.Drawing.Color.Transparent
        Me.lstGuests.BackGroundColour = System.Drawing.Color.Black
        Me.lstGuests.BeepDisabled = False
        Me.lstGuests.CancelButtonText = "ESC"
        Me.lstGuests.ClearBufferDelay = 3
        Me.lstGuests.EnableKineticScroll = False
        Me.lstGuests.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstGuests.HeaderHeight = 30
        Me.lstGuests.HilightBackColour = System.Drawing.Color.White
        Me.lstGuests.HilightForeColour = System.Drawing.Color.Black
        Me.lstGuests.ItemPadding = 0
        Me.lstGuests.Location = New System.Drawing.Point(12, 53)
        Me.lstGuests.MultiSelectMode = False
        Me.lstGuests.MultiToggleMode = False
        Me.lstGuests.Name = "lstGuests"
        Me.lstGuests.NoRecordsText = ""
        Me.lstGuests.OKButtonText = "OK"
        Me.lstGuests.SearchCol = 2
        Me.lstGuests.SelectedIndex = 0
        Me.lstGuests.ShowFooters = False
        Me.lstGuests.ShowHeaders = True
        Me.lstGuests.ShowOkCancelKeys = True
        Me.lstGuests.ShowScrollKeys = True
        Me.lstGuests.Size = New System.Drawing.Size(720, 386)
        Me.lstGuests.TabIndex = 5
        Me.lstGuests.Text = "RoundedListview1"
        Me.lstGuests.TopIndex = 0
        Me.lstGuests.UseFilteredSearch = False
        '
        'frmSelectTransaction
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(744, 451)
        Me.Controls.Add(Me.lstGuests)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmSelectTransaction"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Title = "Select Transaction"
        Me.WantExitButton = False
        Me.WantOKButton = False
        Me.Controls.SetChildIndex(Me.lstGuests, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lstGuests As CustomControl.RoundedListview
End Class
