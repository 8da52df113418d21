<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPlayLinkAreas
    Inherits PosLink.frmProgramBase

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
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtOffset = New System.Windows.Forms.TextBox()
        Me.txtDescription = New CustomControl.InputBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.txtMinBookingQty = New CustomControl.InputBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtBookingEndMin = New CustomControl.InputBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtBookingEndHour = New CustomControl.InputBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtBookingStartMin = New CustomControl.InputBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtBookingStartHour = New CustomControl.InputBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtMaxBookings = New CustomControl.InputBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtMaxCapacity = New CustomControl.InputBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtPlayDuration = New CustomControl.InputBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtMaxTables = New CustomControl.InputBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtSeatsPerTable = New CustomControl.InputBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.FlagsControl1 = New CustomControl.FlagsControl()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.txtReceiptLine10 = New CustomControl.InputBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.txtReceiptLine9 = New CustomControl.InputBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.txtReceiptLine8 = New CustomControl.InputBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.txtReceiptLine7 = New CustomControl.InputBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtReceiptLine6 = New CustomControl.InputBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtReceiptLine5 = New CustomControl.InputBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.txtReceiptLine4 = New CustomControl.InputBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtReceiptLine3 = New CustomControl.InputBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtReceiptLine2 = New CustomControl.InputBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtReceiptLine1 = New CustomControl.InputBox()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(49, 37)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(212, 23)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Offset:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(267, 37)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(106, 24)
        Me.txtOffset.TabIndex = 76
        '
        'txtDescription
        '
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.Location = New System.Drawing.Point(267, 68)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.Win2000style
        Me.txtDescription.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtDescription.Size = New System.Drawing.Size(423, 26)
        Me.txtDescription.TabIndex = 78
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(49, 68)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(211, 24)
        Me.Label2.TabIndex = 77
        Me.Label2.Text = "Description"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(15, 102)
        Me.TabControl1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(769, 540)
        Me.TabControl1.TabIndex = 100
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.txtMinBookingQty)
        Me.TabPage1.Controls.Add(Me.Label12)
        Me.TabPage1.Controls.Add(Me.txtBookingEndMin)
        Me.TabPage1.Controls.Add(Me.Label11)
        Me.TabPage1.Controls.Add(Me.txtBookingEndHour)
        Me.TabPage1.Controls.Add(Me.Label10)
        Me.TabPage1.Controls.Add(Me.txtBookingStartMin)
        Me.TabPage1.Controls.Add(Me.Label9)
        Me.TabPage1.Controls.Add(Me.txtBookingStartHour)
        Me.TabPage1.Controls.Add(Me.Label8)
        Me.TabPage1.Controls.Add(Me.txtMaxBookings)
        Me.TabPage1.Controls.Add(Me.Label7)
        Me.TabPage1.Controls.Add(Me.txtMaxCapacity)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.txtPlayDuration)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.txtMaxTables)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.txtSeatsPerTable)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 27)
        Me.TabPage1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabPage1.Size = New System.Drawing.Size(761, 509)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Details"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'txtMinBookingQty
        '
        Me.txtMinBookingQty.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMinBookingQty.Location = New System.Drawing.Point(249, 187)
        Me.txtMinBookingQty.LookFeel = CustomControl.InputBox.enumLookAndFeel.Win2000style
        Me.txtMinBookingQty.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtMinBookingQty.MaxLength = 4
        Me.txtMinBookingQty.Name = "txtMinBookingQty"
        Me.txtMinBookingQty.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtMinBookingQty.Size = New System.Drawing.Size(141, 26)
        Me.txtMinBookingQty.TabIndex = 119
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(24, 187)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(217, 24)
        Me.Label12.TabIndex = 118
        Me.Label12.Text = "Min Booking Qty:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtBookingEndMin
        '
        Me.txtBookingEndMin.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtBookingEndMin.Location = New System.Drawing.Point(249, 322)
        Me.txtBookingEndMin.LookFeel = CustomControl.InputBox.enumLookAndFeel.Win2000style
        Me.txtBookingEndMin.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtBookingEndMin.MaxLength = 4
        Me.txtBookingEndMin.Name = "txtBookingEndMin"
        Me.txtBookingEndMin.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtBookingEndMin.Size = New System.Drawing.Size(141, 26)
        Me.txtBookingEndMin.TabIndex = 117
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(24, 322)
        Me.Label11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(217, 24)
        Me.Label11.TabIndex = 116
        Me.Label11.Text = "Bookings End Min:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtBookingEndHour
        '
        Me.txtBookingEndHour.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtBookingEndHour.Location = New System.Drawing.Point(249, 288)
        Me.txtBookingEndHour.LookFeel = CustomControl.InputBox.enumLookAndFeel.Win2000style
        Me.txtBookingEndHour.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtBookingEndHour.MaxLength = 4
        Me.txtBookingEndHour.Name = "txtBookingEndHour"
        Me.txtBookingEndHour.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtBookingEndHour.Size = New System.Drawing.Size(141, 26)
        Me.txtBookingEndHour.TabIndex = 115
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(24, 288)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(217, 24)
        Me.Label10.TabIndex = 114
        Me.Label10.Text = "Bookings End Hour:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtBookingStartMin
        '
        Me.txtBookingStartMin.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtBookingStartMin.Location = New System.Drawing.Point(249, 254)
        Me.txtBookingStartMin.LookFeel = CustomControl.InputBox.enumLookAndFeel.Win2000style
        Me.txtBookingStartMin.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtBookingStartMin.MaxLength = 4
        Me.txtBookingStartMin.Name = "txtBookingStartMin"
        Me.txtBookingStartMin.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtBookingStartMin.Size = New System.Drawing.Size(141, 26)
        Me.txtBookingStartMin.TabIndex = 113
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(24, 254)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(217, 24)
        Me.Label9.TabIndex = 112
        Me.Label9.Text = "Bookings Start Min:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtBookingStartHour
        '
        Me.txtBookingStartHour.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtBookingStartHour.Location = New System.Drawing.Point(249, 221)
        Me.txtBookingStartHour.LookFeel = CustomControl.InputBox.enumLookAndFeel.Win2000style
        Me.txtBookingStartHour.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtBookingStartHour.MaxLength = 4
        Me.txtBookingStartHour.Name = "txtBookingStartHour"
        Me.txtBookingStartHour.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtBookingStartHour.Size = New System.Drawing.Size(141, 26)
        Me.txtBookingStartHour.TabIndex = 111
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(24, 221)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(217, 24)
        Me.Label8.TabIndex = 110
        Me.Label8.Text = "Bookings Start Hour:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMaxBookings
        '
        Me.txtMaxBookings.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMaxBookings.Location = New System.Drawing.Point(249, 154)
        Me.txtMaxBookings.LookFeel = CustomControl.InputBox.enumLookAndFeel.Win2000style
        Me.txtMaxBookings.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtMaxBookings.MaxLength = 4
        Me.txtMaxBookings.Name = "txtMaxBookings"
        Me.txtMaxBookings.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtMaxBookings.Size = New System.Drawing.Size(141, 26)
        Me.txtMaxBookings.TabIndex = 109
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(24, 154)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(217, 24)
        Me.Label7.TabIndex = 108
        Me.Label7.Text = "Max Bookings Per Slot:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMaxCapacity
        '
        Me.txtMaxCapacity.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMaxCapacity.Location = New System.Drawing.Point(249, 120)
        Me.txtMaxCapacity.LookFeel = CustomControl.InputBox.enumLookAndFeel.Win2000style
        Me.txtMaxCapacity.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtMaxCapacity.MaxLength = 4
        Me.txtMaxCapacity.Name = "txtMaxCapacity"
        Me.txtMaxCapacity.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtMaxCapacity.Size = New System.Drawing.Size(141, 26)
        Me.txtMaxCapacity.TabIndex = 107
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(24, 120)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(217, 24)
        Me.Label5.TabIndex = 106
        Me.Label5.Text = "Max Capacity (Units):"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPlayDuration
        '
        Me.txtPlayDuration.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtPlayDuration.Location = New System.Drawing.Point(249, 86)
        Me.txtPlayDuration.LookFeel = CustomControl.InputBox.enumLookAndFeel.Win2000style
        Me.txtPlayDuration.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtPlayDuration.MaxLength = 4
        Me.txtPlayDuration.Name = "txtPlayDuration"
        Me.txtPlayDuration.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtPlayDuration.Size = New System.Drawing.Size(141, 26)
        Me.txtPlayDuration.TabIndex = 105
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(24, 86)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(217, 24)
        Me.Label4.TabIndex = 104
        Me.Label4.Text = "Play Duration:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMaxTables
        '
        Me.txtMaxTables.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMaxTables.Location = New System.Drawing.Point(249, 53)
        Me.txtMaxTables.LookFeel = CustomControl.InputBox.enumLookAndFeel.Win2000style
        Me.txtMaxTables.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtMaxTables.MaxLength = 4
        Me.txtMaxTables.Name = "txtMaxTables"
        Me.txtMaxTables.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtMaxTables.Size = New System.Drawing.Size(141, 26)
        Me.txtMaxTables.TabIndex = 103
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(24, 53)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(217, 24)
        Me.Label3.TabIndex = 102
        Me.Label3.Text = "Max Tables:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSeatsPerTable
        '
        Me.txtSeatsPerTable.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtSeatsPerTable.Location = New System.Drawing.Point(249, 19)
        Me.txtSeatsPerTable.LookFeel = CustomControl.InputBox.enumLookAndFeel.Win2000style
        Me.txtSeatsPerTable.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtSeatsPerTable.MaxLength = 4
        Me.txtSeatsPerTable.Name = "txtSeatsPerTable"
        Me.txtSeatsPerTable.PopupType = CustomControl.InputBox.MaskOptions.Numeric
        Me.txtSeatsPerTable.Size = New System.Drawing.Size(141, 26)
        Me.txtSeatsPerTable.TabIndex = 101
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(24, 19)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(217, 24)
        Me.Label1.TabIndex = 100
        Me.Label1.Text = "Seats Per Table:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.FlagsControl1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 27)
        Me.TabPage2.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabPage2.Size = New System.Drawing.Size(761, 509)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Flags"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'FlagsControl1
        '
        Me.FlagsControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlagsControl1.Flag = CType(0, Long)
        Me.FlagsControl1.Location = New System.Drawing.Point(8, 7)
        Me.FlagsControl1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.FlagsControl1.Name = "FlagsControl1"
        Me.FlagsControl1.SingleColMode = False
        Me.FlagsControl1.Size = New System.Drawing.Size(743, 492)
        Me.FlagsControl1.TabIndex = 98
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.Label21)
        Me.TabPage3.Controls.Add(Me.txtReceiptLine10)
        Me.TabPage3.Controls.Add(Me.Label22)
        Me.TabPage3.Controls.Add(Me.txtReceiptLine9)
        Me.TabPage3.Controls.Add(Me.Label23)
        Me.TabPage3.Controls.Add(Me.txtReceiptLine8)
        Me.TabPage3.Controls.Add(Me.Label24)
        Me.TabPage3.Controls.Add(Me.txtReceiptLine7)
        Me.TabPage3.Controls.Add(Me.Label16)
        Me.TabPage3.Controls.Add(Me.txtReceiptLine6)
        Me.TabPage3.Controls.Add(Me.Label17)
        Me.TabPage3.Controls.Add(Me.txtReceiptLine5)
        Me.TabPage3.Controls.Add(Me.Label18)
        Me.TabPage3.Controls.Add(Me.txtReceiptLine4)
        Me.TabPage3.Controls.Add(Me.Label15)
        Me.TabPage3.Controls.Add(Me.txtReceiptLine3)
        Me.TabPage3.Controls.Add(Me.Label14)
        Me.TabPage3.Controls.Add(Me.txtReceiptLine2)
        Me.TabPage3.Controls.Add(Me.Label13)
        Me.TabPage3.Controls.Add(Me.txtReceiptLine1)
        Me.TabPage3.Location = New System.Drawing.Point(4, 27)
        Me.TabPage3.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(761, 509)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Receipt"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(12, 331)
        Me.Label21.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(172, 24)
        Me.Label21.TabIndex = 23
        Me.Label21.Text = "Receipt Line 10:"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtReceiptLine10
        '
        Me.txtReceiptLine10.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtReceiptLine10.Location = New System.Drawing.Point(192, 331)
        Me.txtReceiptLine10.LookFeel = CustomControl.InputBox.enumLookAndFeel.Win2000style
        Me.txtReceiptLine10.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtReceiptLine10.MaxLength = 48
        Me.txtReceiptLine10.Name = "txtReceiptLine10"
        Me.txtReceiptLine10.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtReceiptLine10.Size = New System.Drawing.Size(415, 28)
        Me.txtReceiptLine10.TabIndex = 22
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(12, 296)
        Me.Label22.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(172, 24)
        Me.Label22.TabIndex = 21
        Me.Label22.Text = "Receipt Line 9:"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtReceiptLine9
        '
        Me.txtReceiptLine9.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtReceiptLine9.Location = New System.Drawing.Point(192, 296)
        Me.txtReceiptLine9.LookFeel = CustomControl.InputBox.enumLookAndFeel.Win2000style
        Me.txtReceiptLine9.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtReceiptLine9.MaxLength = 48
        Me.txtReceiptLine9.Name = "txtReceiptLine9"
        Me.txtReceiptLine9.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtReceiptLine9.Size = New System.Drawing.Size(415, 28)
        Me.txtReceiptLine9.TabIndex = 20
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(12, 262)
        Me.Label23.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(172, 24)
        Me.Label23.TabIndex = 19
        Me.Label23.Text = "Receipt Line 8:"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtReceiptLine8
        '
        Me.txtReceiptLine8.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtReceiptLine8.Location = New System.Drawing.Point(192, 262)
        Me.txtReceiptLine8.LookFeel = CustomControl.InputBox.enumLookAndFeel.Win2000style
        Me.txtReceiptLine8.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtReceiptLine8.MaxLength = 48
        Me.txtReceiptLine8.Name = "txtReceiptLine8"
        Me.txtReceiptLine8.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtReceiptLine8.Size = New System.Drawing.Size(415, 28)
        Me.txtReceiptLine8.TabIndex = 18
        '
        'Label24
        '
        Me.Label24.Location = New System.Drawing.Point(12, 227)
        Me.Label24.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(172, 24)
        Me.Label24.TabIndex = 17
        Me.Label24.Text = "Receipt Line 7:"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtReceiptLine7
        '
        Me.txtReceiptLine7.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtReceiptLine7.Location = New System.Drawing.Point(192, 227)
        Me.txtReceiptLine7.LookFeel = CustomControl.InputBox.enumLookAndFeel.Win2000style
        Me.txtReceiptLine7.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtReceiptLine7.MaxLength = 48
        Me.txtReceiptLine7.Name = "txtReceiptLine7"
        Me.txtReceiptLine7.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtReceiptLine7.Size = New System.Drawing.Size(415, 28)
        Me.txtReceiptLine7.TabIndex = 16
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(12, 192)
        Me.Label16.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(172, 24)
        Me.Label16.TabIndex = 15
        Me.Label16.Text = "Receipt Line 6:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtReceiptLine6
        '
        Me.txtReceiptLine6.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtReceiptLine6.Location = New System.Drawing.Point(192, 192)
        Me.txtReceiptLine6.LookFeel = CustomControl.InputBox.enumLookAndFeel.Win2000style
        Me.txtReceiptLine6.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtReceiptLine6.MaxLength = 48
        Me.txtReceiptLine6.Name = "txtReceiptLine6"
        Me.txtReceiptLine6.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtReceiptLine6.Size = New System.Drawing.Size(415, 28)
        Me.txtReceiptLine6.TabIndex = 14
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(12, 157)
        Me.Label17.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(172, 24)
        Me.Label17.TabIndex = 13
        Me.Label17.Text = "Receipt Line 5:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtReceiptLine5
        '
        Me.txtReceiptLine5.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtReceiptLine5.Location = New System.Drawing.Point(192, 157)
        Me.txtReceiptLine5.LookFeel = CustomControl.InputBox.enumLookAndFeel.Win2000style
        Me.txtReceiptLine5.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtReceiptLine5.MaxLength = 48
        Me.txtReceiptLine5.Name = "txtReceiptLine5"
        Me.txtReceiptLine5.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtReceiptLine5.Size = New System.Drawing.Size(415, 28)
        Me.txtReceiptLine5.TabIndex = 12
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(12, 122)
        Me.Label18.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(172, 24)
        Me.Label18.TabIndex = 11
        Me.Label18.Text = "Receipt Line 4:"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtReceiptLine4
        '
        Me.txtReceiptLine4.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtReceiptLine4.Location = New System.Drawing.Point(192, 122)
        Me.txtReceiptLine4.LookFeel = CustomControl.InputBox.enumLookAndFeel.Win2000style
        Me.txtReceiptLine4.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtReceiptLine4.MaxLength = 48
        Me.txtReceiptLine4.Name = "txtReceiptLine4"
        Me.txtReceiptLine4.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtReceiptLine4.Size = New System.Drawing.Size(415, 28)
        Me.txtReceiptLine4.TabIndex = 10
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(12, 88)
        Me.Label15.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(172, 24)
        Me.Label15.TabIndex = 9
        Me.Label15.Text = "Receipt Line 3:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtReceiptLine3
        '
        Me.txtReceiptLine3.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtReceiptLine3.Location = New System.Drawing.Point(192, 88)
        Me.txtReceiptLine3.LookFeel = CustomControl.InputBox.enumLookAndFeel.Win2000style
        Me.txtReceiptLine3.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtReceiptLine3.MaxLength = 48
        Me.txtReceiptLine3.Name = "txtReceiptLine3"
        Me.txtReceiptLine3.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtReceiptLine3.Size = New System.Drawing.Size(415, 28)
        Me.txtReceiptLine3.TabIndex = 8
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(12, 53)
        Me.Label14.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(172, 24)
        Me.Label14.TabIndex = 7
        Me.Label14.Text = "Receipt Line 2:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtReceiptLine2
        '
        Me.txtReceiptLine2.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtReceiptLine2.Location = New System.Drawing.Point(192, 53)
        Me.txtReceiptLine2.LookFeel = CustomControl.InputBox.enumLookAndFeel.Win2000style
        Me.txtReceiptLine2.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtReceiptLine2.MaxLength = 48
        Me.txtReceiptLine2.Name = "txtReceiptLine2"
        Me.txtReceiptLine2.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtReceiptLine2.Size = New System.Drawing.Size(415, 28)
        Me.txtReceiptLine2.TabIndex = 6
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(12, 18)
        Me.Label13.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(172, 24)
        Me.Label13.TabIndex = 5
        Me.Label13.Text = "Receipt Line 1:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtReceiptLine1
        '
        Me.txtReceiptLine1.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtReceiptLine1.Location = New System.Drawing.Point(192, 18)
        Me.txtReceiptLine1.LookFeel = CustomControl.InputBox.enumLookAndFeel.Win2000style
        Me.txtReceiptLine1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtReceiptLine1.MaxLength = 48
        Me.txtReceiptLine1.Name = "txtReceiptLine1"
        Me.txtReceiptLine1.PopupType = CustomControl.InputBox.MaskOptions.AlphaNumeric
        Me.txtReceiptLine1.Size = New System.Drawing.Size(415, 28)
        Me.txtReceiptLine1.TabIndex = 4
        '
        'frmPlayLinkAreas
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(800, 700)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "frmPlayLinkAreas"
        Me.OKButtonVisible = True
        Me.Title = "PlayLink Areas"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents txtMinBookingQty As CustomControl.InputBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtBookingEndMin As CustomControl.InputBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtBookingEndHour As CustomControl.InputBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtBookingStartMin As CustomControl.InputBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtBookingStartHour As CustomControl.InputBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtMaxBookings As CustomControl.InputBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtMaxCapacity As CustomControl.InputBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtPlayDuration As CustomControl.InputBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtMaxTables As CustomControl.InputBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtSeatsPerTable As CustomControl.InputBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents FlagsControl1 As CustomControl.FlagsControl
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents txtReceiptLine10 As CustomControl.InputBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents txtReceiptLine9 As CustomControl.InputBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents txtReceiptLine8 As CustomControl.InputBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents txtReceiptLine7 As CustomControl.InputBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtReceiptLine6 As CustomControl.InputBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents txtReceiptLine5 As CustomControl.InputBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents txtReceiptLine4 As CustomControl.InputBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents txtReceiptLine3 As CustomControl.InputBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtReceiptLine2 As CustomControl.InputBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtReceiptLine1 As CustomControl.InputBox
End Class
