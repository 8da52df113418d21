<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCashDec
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
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblTotal = New System.Windows.Forms.Label()
        Me.lstMedias = New CustomControl.RoundedListview()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(332, 472)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(62, 24)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Total:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblTotal
        '
        Me.lblTotal.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTotal.BackColor = System.Drawing.Color.Transparent
        Me.lblTotal.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotal.Location = New System.Drawing.Point(400, 472)
        Me.lblTotal.Name = "lblTotal"
        Me.lblTotal.Size = New System.Drawing.Size(131, 27)
        Me.lblTotal.TabIndex = 5
        Me.lblTotal.Text = "0.00"
        Me.lblTotal.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lstMedias
        '
        Me.lstMedias.AllowHilightItem = True
        Me.lstMedias.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstMedias.BackColor = System.Drawing.Color.Transparent
        Me.lstMedias.BackGroundColour = System.Drawing.Color.Black
        Me.lstMedias.BeepDisabled = False
        Me.lstMedias.CancelButtonText = "ESC"
        Me.lstMedias.ClearBufferDelay = 3
        Me.lstMedias.EnableKineticScroll = False
        Me.lstMedias.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstMedias.HeaderHeight = 30
        Me.lstMedias.HilightBackColour = System.Drawing.Color.White
        Me.lstMedias.HilightForeColour = System.Drawing.Color.Black
        Me.lstMedias.ItemPadding = 0
        Me.lstMedias.Location = New System.Drawing.Point(12, 67)
        Me.lstMedias.MultiSelectMode = False
        Me.lstMedias.MultiToggleMode = False
        Me.lstMedias.Name = "lstMedias"
        Me.lstMedias.NoRecordsText = ""
        Me.lstMedias.OKButtonText = "OK"
        Me.lstMedias.SearchCol = 2
        Me.lstMedias.SelectedIndex = 0
        Me.lstMedias.ShowFooters = False
        Me.lstMedias.ShowHeaders = False
        Me.lstMedias.ShowOkCancelKeys = True
        Me.lstMedias.ShowScrollKeys = True
        Me.lstMedias.Size = New System.Drawing.Size(537, 397)
        Me.lstMedias.TabIndex = 6
        Me.lstMedias.Text = "RoundedListview1"
        Me.lstMedias.TopIndex = 0
        Me.lstMedias.UseFilteredSearch = False
        '
        'frmCashDec
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(561, 511)
        Me.Controls.Add(Me.lstMedias)
        Me.Controls.Add(Me.lblTotal)
        Me.Controls.Add(Me.Label2)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmCashDec"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Title = "Cash Declaration"
        Me.WantExitButton = False
        Me.WantOKButton = False
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.lblTotal, 0)
        Me.Controls.SetChildIndex(Me.lstMedias, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblTotal As System.Windows.Forms.Label
    Friend WithEvents lstMedias As CustomControl.RoundedListview
End Class
