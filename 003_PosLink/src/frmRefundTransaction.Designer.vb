<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRefundTransaction
    Inherits PosLink.frmPopupBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If m_objService IsNot Nothing Then
            m_objService.Dispose()
            m_objService = Nothing
        End If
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
        Me.lstTransactions = New CustomControl.RoundedListview()
        Me.SuspendLayout()
        '
        'lstTransactions
        '
        Me.lstTransactions.AllowHilightItem = True
        Me.lstTransactions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstTransactions.BackColor = System.Drawing.Color.Transparent
        Me.lstTransactions.BackGroundColour = System.Drawing.Color.Black
        Me.lstTransactions.BeepDisabled = False
        Me.lstTransactions.ButtonTheme = CustomControl.fsButton.Themes.System
        Me.lstTransactions.CancelButtonText = "ESC"
        Me.lstTransactions.ClearBufferDelay = 3
        Me.lstTransactions.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstTransactions.HeaderHeight = 30
        Me.lstTransactions.HilightBackColour = System.Drawing.Color.White
        Me.lstTransactions.HilightForeColour = System.Drawing.Color.Black
        Me.lstTransactions.ItemPadding = 0
        Me.lstTransactions.Location = New System.Drawing.Point(12, 67)
        Me.lstTransactions.MultiSelectMode = False
        Me.lstTransactions.MultiToggleMode = False
        Me.lstTransactions.Name = "lstTransactions"
        Me.lstTransactions.NoRecordsText = ""
        Me.lstTransactions.OKButtonText = "OK"
        Me.lstTransactions.ResizeColNo = 0
        Me.lstTransactions.SearchCol = 2
        Me.lstTransactions.SelectedIndex = 0
        Me.lstTransactions.ShowOkCancelKeys = True
        Me.lstTransactions.ShowScrollKeys = True
        Me.lstTransactions.Size = New System.Drawing.Size(750, 397)
        Me.lstTransactions.TabIndex = 6
        Me.lstTransactions.Text = "RoundedListview1"
        Me.lstTransactions.TopIndex = CType(0, Long)
        Me.lstTransactions.UseFilteredSearch = False
        '
        'frmRefundTransaction
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(774, 511)
        Me.Controls.Add(Me.lstTransactions)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmRefundTransaction"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Title = "Transactions"
        Me.WantExitButton = False
        Me.WantOKButton = False
        Me.Controls.SetChildIndex(Me.lstTransactions, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lstTransactions As CustomControl.RoundedListview
End Class
