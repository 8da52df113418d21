<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEnterDelivery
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
        Me.lstItems = New CustomControl.RoundedListview
        Me.txtOrderDate = New CustomControl.InputBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.txtChargeDate = New CustomControl.InputBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtExpectedDate = New CustomControl.InputBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnSendCount = New CustomControl.fsButton
        Me.SuspendLayout()
        '
        'lstItems
        '
        Me.lstItems.AllowHilightItem = True
        Me.lstItems.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lstItems.BackGroundColour = System.Drawing.Color.Black
        Me.lstItems.BeepDisabled = False
        Me.lstItems.ButtonTheme = CustomControl.fsButton.Themes.Theme_Green
        Me.lstItems.CancelButtonText = "ESC"
        Me.lstItems.ClearBufferDelay = 1
        Me.lstItems.DefaultFontName = "Microsoft Sans Serif"
        Me.lstItems.DefaultFontSize = 9.75!
        Me.lstItems.HeaderHeight = 30
        Me.lstItems.HilightBackColour = System.Drawing.Color.White
        Me.lstItems.HilightForeColour = System.Drawing.Color.Black
        Me.lstItems.ItemPadding = 0
        Me.lstItems.Location = New System.Drawing.Point(19, 58)
        Me.lstItems.MultiSelectMode = False
        Me.lstItems.MultiToggleMode = False
        Me.lstItems.Name = "lstItems"
        Me.lstItems.NoRecordsText = ""
        Me.lstItems.OKButtonText = "OK"
        Me.lstItems.ResizeColNo = 0
        Me.lstItems.SearchCol = 2
        Me.lstItems.SelectedIndex = 0
        Me.lstItems.ShowOkCancelKeys = False
        Me.lstItems.ShowScrollKeys = True
        Me.lstItems.Size = New System.Drawing.Size(928, 496)
        Me.lstItems.TabIndex = 6
        Me.lstItems.Text = "lstItems"
        Me.lstItems.TopIndex = CType(0, Long)
        Me.lstItems.UseFilteredSearch = False
        '
        'txtOrderDate
        '
        Me.txtOrderDate.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtOrderDate.ISReadonly = True
        Me.txtOrderDate.Location = New System.Drawing.Point(104, 21)
        Me.txtOrderDate.LookFeel = CustomControl.InputBox.enumLookAndFeel.enumTheme
        Me.txtOrderDate.Name = "txtOrderDate"
        Me.txtOrderDate.PopupType = CustomControl.InputBox.MaskOptions.enumCalendar
        Me.txtOrderDate.Size = New System.Drawing.Size(163, 21)
        Me.txtOrderDate.TabIndex = 111
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.Color.Transparent
        Me.Label15.Location = New System.Drawing.Point(21, 21)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(78, 21)
        Me.Label15.TabIndex = 110
        Me.Label15.Text = "Order Date:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtChargeDate
        '
        Me.txtChargeDate.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtChargeDate.ISReadonly = True
        Me.txtChargeDate.Location = New System.Drawing.Point(385, 21)
        Me.txtChargeDate.LookFeel = CustomControl.InputBox.enumLookAndFeel.enumTheme
        Me.txtChargeDate.Name = "txtChargeDate"
        Me.txtChargeDate.PopupType = CustomControl.InputBox.MaskOptions.enumCalendar
        Me.txtChargeDate.Size = New System.Drawing.Size(163, 21)
        Me.txtChargeDate.TabIndex = 113
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(276, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(104, 21)
        Me.Label1.TabIndex = 112
        Me.Label1.Text = "Charge Date:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtExpectedDate
        '
        Me.txtExpectedDate.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtExpectedDate.ISReadonly = True
        Me.txtExpectedDate.Location = New System.Drawing.Point(685, 21)
        Me.txtExpectedDate.LookFeel = CustomControl.InputBox.enumLookAndFeel.enumTheme
        Me.txtExpectedDate.Name = "txtExpectedDate"
        Me.txtExpectedDate.PopupType = CustomControl.InputBox.MaskOptions.enumCalendar
        Me.txtExpectedDate.Size = New System.Drawing.Size(163, 21)
        Me.txtExpectedDate.TabIndex = 115
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(576, 21)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(104, 21)
        Me.Label2.TabIndex = 114
        Me.Label2.Text = "Expected Date:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnSendCount
        '
        Me.btnSendCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnSendCount.BackColor = System.Drawing.Color.Transparent
        Me.btnSendCount.ButtonTheme = CustomControl.fsButton.Themes.Theme_Green
        Me.btnSendCount.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSendCount.ImagePosition = CustomControl.Theme.ImagePosition.Image_Left
        Me.btnSendCount.Location = New System.Drawing.Point(19, 559)
        Me.btnSendCount.Margin = New System.Windows.Forms.Padding(2)
        Me.btnSendCount.Name = "btnSendCount"
        Me.btnSendCount.Size = New System.Drawing.Size(90, 33)
        Me.btnSendCount.TabIndex = 116
        Me.btnSendCount.TabStop = False
        Me.btnSendCount.Text = "Send Delivery"
        Me.btnSendCount.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'frmEnterDelivery
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(967, 602)
        Me.Controls.Add(Me.btnSendCount)
        Me.Controls.Add(Me.txtExpectedDate)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtChargeDate)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtOrderDate)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.lstItems)
        Me.DeleteButtonText = "Clear"
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmEnterDelivery"
        Me.WantAddNewButton = True
        Me.WantDeleteButton = True
        Me.Controls.SetChildIndex(Me.lstItems, 0)
        Me.Controls.SetChildIndex(Me.Label15, 0)
        Me.Controls.SetChildIndex(Me.txtOrderDate, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.txtChargeDate, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtExpectedDate, 0)
        Me.Controls.SetChildIndex(Me.btnSendCount, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lstItems As CustomControl.RoundedListview
    Friend WithEvents txtOrderDate As CustomControl.InputBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents txtChargeDate As CustomControl.InputBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtExpectedDate As CustomControl.InputBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnSendCount As CustomControl.fsButton
End Class
