<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEnterTransfer
    Inherits PosLink.frmPopupBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents txtExpectedDate As CustomControl.InputBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtChargeDate As CustomControl.InputBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtOrderDate As CustomControl.InputBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtExpectedDate = New CustomControl.InputBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtChargeDate = New CustomControl.InputBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtOrderDate = New CustomControl.InputBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.btnSendCount = New CustomControl.fsButton()
        Me.lstItems = New CustomControl.RoundedListview()
        Me.comToLocation = New CustomControl.ComboBoxEx2()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'txtExpectedDate
        '
        Me.txtExpectedDate.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtExpectedDate.ISReadonly = True
        Me.txtExpectedDate.Location = New System.Drawing.Point(685, 30)
        Me.txtExpectedDate.LookFeel = CustomControl.InputBox.enumLookAndFeel.Dotted
        Me.txtExpectedDate.Name = "txtExpectedDate"
        Me.txtExpectedDate.PopupType = CustomControl.InputBox.MaskOptions.DateMask
        Me.txtExpectedDate.Size = New System.Drawing.Size(185, 21)
        Me.txtExpectedDate.TabIndex = 121
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(530, 30)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(150, 21)
        Me.Label2.TabIndex = 120
        Me.Label2.Text = "Expected Date:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtChargeDate
        '
        Me.txtChargeDate.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtChargeDate.ISReadonly = True
        Me.txtChargeDate.Location = New System.Drawing.Point(685, 61)
        Me.txtChargeDate.LookFeel = CustomControl.InputBox.enumLookAndFeel.Dotted
        Me.txtChargeDate.Name = "txtChargeDate"
        Me.txtChargeDate.PopupType = CustomControl.InputBox.MaskOptions.DateMask
        Me.txtChargeDate.Size = New System.Drawing.Size(185, 21)
        Me.txtChargeDate.TabIndex = 119
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(534, 61)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(146, 21)
        Me.Label1.TabIndex = 118
        Me.Label1.Text = "Charge Date:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOrderDate
        '
        Me.txtOrderDate.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtOrderDate.ISReadonly = True
        Me.txtOrderDate.Location = New System.Drawing.Point(167, 30)
        Me.txtOrderDate.LookFeel = CustomControl.InputBox.enumLookAndFeel.Dotted
        Me.txtOrderDate.Name = "txtOrderDate"
        Me.txtOrderDate.PopupType = CustomControl.InputBox.MaskOptions.DateMask
        Me.txtOrderDate.Size = New System.Drawing.Size(163, 21)
        Me.txtOrderDate.TabIndex = 117
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.Color.Transparent
        Me.Label15.Location = New System.Drawing.Point(41, 30)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(121, 21)
        Me.Label15.TabIndex = 116
        Me.Label15.Text = "Order Date:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnSendCount
        '
        Me.btnSendCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnSendCount.BackColor = System.Drawing.Color.Transparent
        Me.btnSendCount.ButtonTheme = CustomControl.fsButton.Themes.OrangeForeground
        Me.btnSendCount.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSendCount.ImagePosition = CustomControl.Theme.ImagePosition.RightInside
        Me.btnSendCount.Location = New System.Drawing.Point(19, 558)
        Me.btnSendCount.Margin = New System.Windows.Forms.Padding(2)
        Me.btnSendCount.Name = "btnSendCount"
        Me.btnSendCount.Size = New System.Drawing.Size(130, 33)
        Me.btnSendCount.TabIndex = 123
        Me.btnSendCount.TabStop = False
        Me.btnSendCount.Text = "Send Transfer"
        Me.btnSendCount.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'lstItems
        '
        Me.lstItems.AllowHilightItem = True
        Me.lstItems.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstItems.BackGroundColour = System.Drawing.Color.Black
        Me.lstItems.BeepDisabled = False
        Me.lstItems.ButtonTheme = CustomControl.fsButton.Themes.OrangeForeground
        Me.lstItems.CancelButtonText = "ESC"
        Me.lstItems.ClearBufferDelay = 1
        Me.lstItems.DefaultFontName = "Microsoft Sans Serif"
        Me.lstItems.DefaultFontSize = 9.75!
        Me.lstItems.HeaderHeight = 30
        Me.lstItems.HilightBackColour = System.Drawing.Color.White
        Me.lstItems.HilightForeColour = System.Drawing.Color.Black
        Me.lstItems.ItemPadding = 0
        Me.lstItems.Location = New System.Drawing.Point(19, 92)
        Me.lstItems.MultiSelectMode = False
        Me.lstItems.MultiToggleMode = False
        Me.lstItems.Name = "lstItems"
        Me.lstItems.NoRecordsText = ""
        Me.lstItems.OKButtonText = "OK"
        Me.lstItems.ResizeColNo = CType(0US, UShort)
        Me.lstItems.SearchCol = 2
        Me.lstItems.SelectedIndex = 0
        Me.lstItems.ShowOkCancelKeys = False
        Me.lstItems.ShowScrollKeys = True
        Me.lstItems.Size = New System.Drawing.Size(928, 461)
        Me.lstItems.TabIndex = 122
        Me.lstItems.Text = "lstItems"
        Me.lstItems.TopIndex = CType(0, Long)
        Me.lstItems.UseFilteredSearch = False
        Me.lstItems.WantGraphicToggle = False
        '
        'comToLocation
        '
        Me.comToLocation.BackgroundColour = System.Drawing.Color.White
        Me.comToLocation.BeepDisabled = False
        Me.comToLocation.ButtonColour = System.Drawing.Color.Empty
        Me.comToLocation.ButtonTextColour = System.Drawing.Color.Empty
        Me.comToLocation.ButtonTheme = CustomControl.fsButton.Themes.Orange
        Me.comToLocation.Location = New System.Drawing.Point(168, 61)
        Me.comToLocation.MaxDropItems = 10
        Me.comToLocation.Name = "comToLocation"
        Me.comToLocation.SelectedIndex = 0
        Me.comToLocation.SelectedItem = Nothing
        Me.comToLocation.SingleClickSelection = True
        Me.comToLocation.Size = New System.Drawing.Size(333, 25)
        Me.comToLocation.TabIndex = 125
        Me.comToLocation.Text = "ComboBoxEx21"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(17, 61)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(145, 25)
        Me.Label3.TabIndex = 124
        Me.Label3.Text = "To Location:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmEnterTransfer
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(966, 602)
        Me.Controls.Add(Me.comToLocation)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.btnSendCount)
        Me.Controls.Add(Me.lstItems)
        Me.Controls.Add(Me.txtExpectedDate)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtChargeDate)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtOrderDate)
        Me.Controls.Add(Me.Label15)
        Me.DeleteButtonText = "Clear"
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmEnterTransfer"
        Me.WantAddNewButton = True
        Me.WantDeleteButton = True
        Me.Controls.SetChildIndex(Me.Label15, 0)
        Me.Controls.SetChildIndex(Me.txtOrderDate, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.txtChargeDate, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtExpectedDate, 0)
        Me.Controls.SetChildIndex(Me.lstItems, 0)
        Me.Controls.SetChildIndex(Me.btnSendCount, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.comToLocation, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnSendCount As CustomControl.fsButton
    Friend WithEvents lstItems As CustomControl.RoundedListview
    Friend WithEvents comToLocation As CustomControl.ComboBoxEx2
    Friend WithEvents Label3 As System.Windows.Forms.Label

End Class
