Imports PosLink
Namespace Global.PosLink
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmShowKitchenOrders
    Inherits PosLink.frmPopupBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If m_objTimer IsNot Nothing Then
            m_objTimer.Stop()
            m_objTimer.Dispose()
            m_objTimer = Nothing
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
        Me.RoundedListview1 = New CustomControl.RoundedListview()
        Me.btnAcceptOrder = New CustomControl.fsButton()
        Me.SuspendLayout()
        '
        'RoundedListview1
        '
        Me.RoundedListview1.AllowHilightItem = True
        Me.RoundedListview1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.RoundedListview1.BackColor = System.Drawing.Color.Transparent
        Me.RoundedListview1.BackGroundColour = System.Drawing.Color.Black
        Me.RoundedListview1.BeepDisabled = False
        Me.RoundedListview1.ButtonTheme = CustomControl.fsButton.Themes.UnSelectedItem
        Me.RoundedListview1.CancelButtonText = "ESC"
        Me.RoundedListview1.ClearBufferDelay = 3
        Me.RoundedListview1.DefaultFontName = "Microsoft Sans Serif"
        Me.RoundedListview1.DefaultFontSize = 12.0!
        Me.RoundedListview1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RoundedListview1.HeaderHeight = 30
        Me.RoundedListview1.HilightBackColour = System.Drawing.Color.White
        Me.RoundedListview1.HilightForeColour = System.Drawing.Color.Black
        Me.RoundedListview1.ItemPadding = 15
        Me.RoundedListview1.Location = New System.Drawing.Point(13, 67)
        Me.RoundedListview1.MultiSelectMode = False
        Me.RoundedListview1.MultiToggleMode = False
        Me.RoundedListview1.Name = "RoundedListview1"
        Me.RoundedListview1.NoRecordsText = ""
        Me.RoundedListview1.OKButtonText = "OK"
        Me.RoundedListview1.ResizeColNo = 0
        Me.RoundedListview1.SearchCol = 2
        Me.RoundedListview1.SelectedIndex = 0
        Me.RoundedListview1.ShowOkCancelKeys = True
        Me.RoundedListview1.ShowScrollKeys = True
        Me.RoundedListview1.Size = New System.Drawing.Size(750, 415)
        Me.RoundedListview1.TabIndex = 5
        Me.RoundedListview1.Text = "RoundedListview1"
        Me.RoundedListview1.TopIndex = 0
        Me.RoundedListview1.UseFilteredSearch = False
        Me.RoundedListview1.WantGraphicToggle = False
        '
        'btnAcceptOrder
        '
        Me.btnAcceptOrder.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAcceptOrder.Location = New System.Drawing.Point(12, 492)
        Me.btnAcceptOrder.Name = "btnAcceptOrder"
        Me.btnAcceptOrder.Size = New System.Drawing.Size(129, 46)
        Me.btnAcceptOrder.TabIndex = 14
        Me.btnAcceptOrder.Text = "Accept Order"
        '
        'frmShowKitchenOrders
        '
        Me.ClientSize = New System.Drawing.Size(775, 550)
        Me.Controls.Add(Me.btnAcceptOrder)
        Me.Controls.Add(Me.RoundedListview1)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmShowKitchenOrders"
        Me.ShowInTaskbar = True
        Me.WantOKButton = False
        Me.Controls.SetChildIndex(Me.RoundedListview1, 0)
        Me.Controls.SetChildIndex(Me.btnAcceptOrder, 0)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents RoundedListview1 As CustomControl.RoundedListview
    Friend WithEvents btnAcceptOrder As CustomControl.fsButton
End Class
End Namespace
