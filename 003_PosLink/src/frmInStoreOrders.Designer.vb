<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInStoreOrders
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
        Me.RoundedListview1 = New CustomControl.RoundedListview
        Me.btnCollected = New CustomControl.fsButton
        Me.btnSendToKitchen = New CustomControl.fsButton
        Me.btnCancelOrder = New CustomControl.fsButton
        Me.comFilter = New CustomControl.ComboBoxEx2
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
        Me.RoundedListview1.ButtonTheme = CustomControl.fsButton.Themes.Self
        Me.RoundedListview1.CancelButtonText = "ESC"
        Me.RoundedListview1.ClearBufferDelay = 3
        Me.RoundedListview1.DefaultFontName = "Microsoft Sans Serif"
        Me.RoundedListview1.DefaultFontSize = 12.0!
        Me.RoundedListview1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RoundedListview1.HeaderHeight = 30
        Me.RoundedListview1.HilightBackColour = System.Drawing.Color.White
        Me.RoundedListview1.HilightForeColour = System.Drawing.Color.Black
        Me.RoundedListview1.ItemPadding = 15
        Me.RoundedListview1.Location = New System.Drawing.Point(13, 54)
        Me.RoundedListview1.MultiSelectMode = False
        Me.RoundedListview1.MultiToggleMode = False
        Me.RoundedListview1.Name = "RoundedListview1"
        Me.RoundedListview1.NoRecordsText = ""
        Me.RoundedListview1.OKButtonText = "OK"
        Me.RoundedListview1.ResizeColNo = 0
        Me.RoundedListview1.SearchCol = 2
        Me.RoundedListview1.SelectedIndex = 0
        Me.RoundedListview1.ShowOkCancelKeys = False
        Me.RoundedListview1.ShowScrollKeys = True
        Me.RoundedListview1.Size = New System.Drawing.Size(784, 430)
        Me.RoundedListview1.TabIndex = 5
        Me.RoundedListview1.Text = "RoundedListview1"
        Me.RoundedListview1.TopIndex = CType(0, Long)
        Me.RoundedListview1.UseFilteredSearch = False
        Me.RoundedListview1.WantGraphicToggle = False
        '
        'btnCollected
        '
        Me.btnCollected.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCollected.BackColor = System.Drawing.Color.Transparent
        Me.btnCollected.ButtonTheme = CustomControl.fsButton.Themes.Self
        Me.btnCollected.Location = New System.Drawing.Point(13, 500)
        Me.btnCollected.Name = "btnCollected"
        Me.btnCollected.Size = New System.Drawing.Size(108, 33)
        Me.btnCollected.TabIndex = 6
        Me.btnCollected.Text = "Collected"
        Me.btnCollected.ThemeColor = System.Drawing.SystemColors.Control
        '
        'btnSendToKitchen
        '
        Me.btnSendToKitchen.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnSendToKitchen.BackColor = System.Drawing.Color.Transparent
        Me.btnSendToKitchen.ButtonTheme = CustomControl.fsButton.Themes.Self
        Me.btnSendToKitchen.Location = New System.Drawing.Point(127, 500)
        Me.btnSendToKitchen.Name = "btnSendToKitchen"
        Me.btnSendToKitchen.Size = New System.Drawing.Size(108, 33)
        Me.btnSendToKitchen.TabIndex = 7
        Me.btnSendToKitchen.Text = "Send To Kitchen"
        Me.btnSendToKitchen.ThemeColor = System.Drawing.SystemColors.Control
        '
        'btnCancelOrder
        '
        Me.btnCancelOrder.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCancelOrder.BackColor = System.Drawing.Color.Transparent
        Me.btnCancelOrder.ButtonTheme = CustomControl.fsButton.Themes.Self
        Me.btnCancelOrder.Location = New System.Drawing.Point(241, 500)
        Me.btnCancelOrder.Name = "btnCancelOrder"
        Me.btnCancelOrder.Size = New System.Drawing.Size(108, 33)
        Me.btnCancelOrder.TabIndex = 8
        Me.btnCancelOrder.Text = "Cancel Order"
        Me.btnCancelOrder.ThemeColor = System.Drawing.SystemColors.Control
        '
        'comFilter
        '
        Me.comFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comFilter.BackgroundColour = System.Drawing.Color.White
        Me.comFilter.BeepDisabled = False
        Me.comFilter.ButtonColour = System.Drawing.Color.Empty
        Me.comFilter.ButtonTextColour = System.Drawing.Color.Empty
        Me.comFilter.ButtonTheme = CustomControl.fsButton.Themes.Custom
        Me.comFilter.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comFilter.Location = New System.Drawing.Point(535, 12)
        Me.comFilter.MaxDropItems = 10
        Me.comFilter.Name = "comFilter"
        Me.comFilter.SelectedIndex = 0
        Me.comFilter.SelectedItem = Nothing
        Me.comFilter.SingleClickSelection = True
        Me.comFilter.Size = New System.Drawing.Size(259, 30)
        Me.comFilter.TabIndex = 9
        '
        'frmKioskOrders
        '
        Me.ClientSize = New System.Drawing.Size(809, 543)
        Me.Controls.Add(Me.comFilter)
        Me.Controls.Add(Me.btnCancelOrder)
        Me.Controls.Add(Me.btnSendToKitchen)
        Me.Controls.Add(Me.btnCollected)
        Me.Controls.Add(Me.RoundedListview1)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmKioskOrders"
        Me.WantExitButton = False
        Me.Controls.SetChildIndex(Me.RoundedListview1, 0)
        Me.Controls.SetChildIndex(Me.btnCollected, 0)
        Me.Controls.SetChildIndex(Me.btnSendToKitchen, 0)
        Me.Controls.SetChildIndex(Me.btnCancelOrder, 0)
        Me.Controls.SetChildIndex(Me.comFilter, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RoundedListview1 As CustomControl.RoundedListview
    Friend WithEvents btnCollected As CustomControl.fsButton
    Friend WithEvents btnSendToKitchen As CustomControl.fsButton
    Friend WithEvents btnCancelOrder As CustomControl.fsButton
    Friend WithEvents comFilter As CustomControl.ComboBoxEx2
End Class
