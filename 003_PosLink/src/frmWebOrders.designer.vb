<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWebOrders
    Inherits PosLink.frmPopupBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If Me.m_objTimer IsNot Nothing Then
            Me.m_objTimer.Stop()
            Me.m_objTimer.Dispose()
            Me.m_objTimer = Nothing
        End If

        If (Me.m_objService IsNot Nothing) Then
            Me.m_objService.Dispose()
            Me.m_objService = Nothing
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
        Me.RoundedListview1 = New CustomControl.RoundedListview
        Me.btnStatus = New CustomControl.fsButton()
        Me.comDatePicker = New CustomControl.ComboBoxEx2()
        Me.btnPrintReceipt = New CustomControl.fsButton()
        Me.btnRejectOrder = New CustomControl.fsButton()
        Me.lblKPTime = New System.Windows.Forms.Label()
        Me.lblAddress = New System.Windows.Forms.Label()
        Me.btnAcceptOrder = New CustomControl.fsButton()
        Me.btnSendToKitchen = New CustomControl.fsButton()
        Me.btnShowAll = New CustomControl.mirabyte.Mobile.TouchControls2.TouchCheckBoxControl()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.comSeatingArea = New CustomControl.ComboBoxEx2()
        Me.Label2 = New System.Windows.Forms.Label()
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
        Me.RoundedListview1.ButtonTheme = CustomControl.fsButton.Themes.eThemeOrange3
        Me.RoundedListview1.CancelButtonText = "ESC"
        Me.RoundedListview1.ClearBufferDelay = 3
        Me.RoundedListview1.DefaultFontName = "Microsoft Sans Serif"
        Me.RoundedListview1.DefaultFontSize = 12.0!
        Me.RoundedListview1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RoundedListview1.HeaderHeight = 30
        Me.RoundedListview1.HilightBackColour = System.Drawing.Color.White
        Me.RoundedListview1.HilightForeColour = System.Drawing.Color.Black
        Me.RoundedListview1.ItemPadding = 15
        Me.RoundedListview1.Location = New System.Drawing.Point(13, 135)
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
        Me.RoundedListview1.Size = New System.Drawing.Size(811, 347)
        Me.RoundedListview1.TabIndex = 5
        Me.RoundedListview1.Text = "RoundedListview1"
        Me.RoundedListview1.TopIndex = CType(0, Long)
        Me.RoundedListview1.UseFilteredSearch = False
        Me.RoundedListview1.WantGraphicToggle = False
        '
        'btnStatus
        '
        Me.btnStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnStatus.BackColor = System.Drawing.Color.Transparent
        Me.btnStatus.Location = New System.Drawing.Point(13, 491)
        Me.btnStatus.Name = "btnStatus"
        Me.btnStatus.Size = New System.Drawing.Size(129, 46)
        Me.btnStatus.TabIndex = 6
        Me.btnStatus.Text = "Status"
        '
        'comDatePicker
        '
        Me.comDatePicker.BackgroundColour = System.Drawing.Color.White
        Me.comDatePicker.BeepDisabled = False
        Me.comDatePicker.ButtonColour = System.Drawing.Color.Empty
        Me.comDatePicker.ButtonTextColour = System.Drawing.Color.Empty
        Me.comDatePicker.ButtonTheme = CustomControl.fsButton.Themes.eThemeGreen3
        Me.comDatePicker.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comDatePicker.Location = New System.Drawing.Point(13, 54)
        Me.comDatePicker.MaxDropItems = 10
        Me.comDatePicker.Name = "comDatePicker"
        Me.comDatePicker.SelectedIndex = 0
        Me.comDatePicker.SelectedItem = Nothing
        Me.comDatePicker.SingleClickSelection = True
        Me.comDatePicker.Size = New System.Drawing.Size(233, 44)
        Me.comDatePicker.TabIndex = 7
        Me.comDatePicker.Text = "ComboBoxEx21"
        '
        'btnPrintReceipt
        '
        Me.btnPrintReceipt.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnPrintReceipt.BackColor = System.Drawing.Color.Transparent
        Me.btnPrintReceipt.Location = New System.Drawing.Point(149, 491)
        Me.btnPrintReceipt.Name = "btnPrintReceipt"
        Me.btnPrintReceipt.Size = New System.Drawing.Size(129, 46)
        Me.btnPrintReceipt.TabIndex = 8
        Me.btnPrintReceipt.Text = "Print Receipt"
        '
        'btnRejectOrder
        '
        Me.btnRejectOrder.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRejectOrder.BackColor = System.Drawing.Color.Transparent
        Me.btnRejectOrder.Location = New System.Drawing.Point(314, 491)
        Me.btnRejectOrder.Name = "btnRejectOrder"
        Me.btnRejectOrder.Size = New System.Drawing.Size(129, 46)
        Me.btnRejectOrder.TabIndex = 10
        Me.btnRejectOrder.Text = "Reject Order"
        '
        'lblKPTime
        '
        Me.lblKPTime.BackColor = System.Drawing.Color.Transparent
        Me.lblKPTime.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblKPTime.Location = New System.Drawing.Point(16, 101)
        Me.lblKPTime.Name = "lblKPTime"
        Me.lblKPTime.Size = New System.Drawing.Size(177, 28)
        Me.lblKPTime.TabIndex = 11
        Me.lblKPTime.Text = "Label1"
        Me.lblKPTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblAddress
        '
        Me.lblAddress.BackColor = System.Drawing.Color.Transparent
        Me.lblAddress.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblAddress.Location = New System.Drawing.Point(252, 39)
        Me.lblAddress.Name = "lblAddress"
        Me.lblAddress.Size = New System.Drawing.Size(138, 64)
        Me.lblAddress.TabIndex = 13
        Me.lblAddress.Text = "Label1"
        Me.lblAddress.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnAcceptOrder
        '
        Me.btnAcceptOrder.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAcceptOrder.BackColor = System.Drawing.Color.Transparent
        Me.btnAcceptOrder.Location = New System.Drawing.Point(450, 490)
        Me.btnAcceptOrder.Name = "btnAcceptOrder"
        Me.btnAcceptOrder.Size = New System.Drawing.Size(129, 46)
        Me.btnAcceptOrder.TabIndex = 14
        Me.btnAcceptOrder.Text = "Accept Order"
        '
        'btnSendToKitchen
        '
        Me.btnSendToKitchen.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnSendToKitchen.BackColor = System.Drawing.Color.Transparent
        Me.btnSendToKitchen.Location = New System.Drawing.Point(634, 488)
        Me.btnSendToKitchen.Name = "btnSendToKitchen"
        Me.btnSendToKitchen.Size = New System.Drawing.Size(129, 46)
        Me.btnSendToKitchen.TabIndex = 15
        Me.btnSendToKitchen.Text = "Send To Kitchen"
        Me.btnSendToKitchen.Visible = False
        '
        'btnShowAll
        '
        Me.btnShowAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnShowAll.BackColor = System.Drawing.Color.Transparent
        Me.btnShowAll.Checked = False
        Me.btnShowAll.Location = New System.Drawing.Point(749, 101)
        Me.btnShowAll.Name = "btnShowAll"
        Me.btnShowAll.Size = New System.Drawing.Size(75, 28)
        Me.btnShowAll.SpaceLeft = 4
        Me.btnShowAll.TabIndex = 16
        Me.btnShowAll.Text = "TouchCheckBoxControl1"
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label1.Location = New System.Drawing.Point(548, 101)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(177, 28)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "Show All For Today"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comSeatingArea
        '
        Me.comSeatingArea.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comSeatingArea.BackgroundColour = System.Drawing.Color.White
        Me.comSeatingArea.BeepDisabled = False
        Me.comSeatingArea.ButtonColour = System.Drawing.Color.Empty
        Me.comSeatingArea.ButtonTextColour = System.Drawing.Color.Empty
        Me.comSeatingArea.ButtonTheme = CustomControl.fsButton.Themes.eThemeGreen3
        Me.comSeatingArea.Location = New System.Drawing.Point(551, 54)
        Me.comSeatingArea.MaxDropItems = 10
        Me.comSeatingArea.Name = "comSeatingArea"
        Me.comSeatingArea.SelectedIndex = 0
        Me.comSeatingArea.SelectedItem = Nothing
        Me.comSeatingArea.SingleClickSelection = True
        Me.comSeatingArea.Size = New System.Drawing.Size(273, 41)
        Me.comSeatingArea.TabIndex = 18
        Me.comSeatingArea.Text = "ComboBoxEx21"
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label2.Location = New System.Drawing.Point(408, 54)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(137, 41)
        Me.Label2.TabIndex = 19
        Me.Label2.Text = "Order Seating Area:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmWebOrders
        '
        Me.ClientSize = New System.Drawing.Size(836, 550)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.comSeatingArea)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnShowAll)
        Me.Controls.Add(Me.btnSendToKitchen)
        Me.Controls.Add(Me.btnAcceptOrder)
        Me.Controls.Add(Me.lblAddress)
        Me.Controls.Add(Me.lblKPTime)
        Me.Controls.Add(Me.btnRejectOrder)
        Me.Controls.Add(Me.btnPrintReceipt)
        Me.Controls.Add(Me.comDatePicker)
        Me.Controls.Add(Me.btnStatus)
        Me.Controls.Add(Me.RoundedListview1)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmWebOrders"
        Me.ShowInTaskbar = True
        Me.WantExitButton = False
        Me.WantOKButton = False
        Me.Controls.SetChildIndex(Me.RoundedListview1, 0)
        Me.Controls.SetChildIndex(Me.btnStatus, 0)
        Me.Controls.SetChildIndex(Me.comDatePicker, 0)
        Me.Controls.SetChildIndex(Me.btnPrintReceipt, 0)
        Me.Controls.SetChildIndex(Me.btnRejectOrder, 0)
        Me.Controls.SetChildIndex(Me.lblKPTime, 0)
        Me.Controls.SetChildIndex(Me.lblAddress, 0)
        Me.Controls.SetChildIndex(Me.btnAcceptOrder, 0)
        Me.Controls.SetChildIndex(Me.btnSendToKitchen, 0)
        Me.Controls.SetChildIndex(Me.btnShowAll, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.comSeatingArea, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RoundedListview1 As CustomControl.RoundedListview
    Friend WithEvents btnStatus As CustomControl.fsButton
    Friend WithEvents comDatePicker As CustomControl.ComboBoxEx2
    Friend WithEvents btnPrintReceipt As CustomControl.fsButton
    Friend WithEvents btnRejectOrder As CustomControl.fsButton
    Friend WithEvents lblKPTime As System.Windows.Forms.Label
    Friend WithEvents lblAddress As System.Windows.Forms.Label
    Friend WithEvents btnAcceptOrder As CustomControl.fsButton
    Friend WithEvents btnSendToKitchen As CustomControl.fsButton
    Friend WithEvents btnShowAll As CustomControl.mirabyte.Mobile.TouchControls2.TouchCheckBoxControl
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents comSeatingArea As CustomControl.ComboBoxEx2
    Friend WithEvents Label2 As System.Windows.Forms.Label

End Class
