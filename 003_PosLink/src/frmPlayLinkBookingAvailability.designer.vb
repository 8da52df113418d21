<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPlayLinkBookingAvailability
    Inherits frmPopupBase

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
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.lblDeposit = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.btnErrorCorrect = New System.Windows.Forms.Button()
        Me.CustomJournal1 = New CustomControl.CustomJournal()
        Me.MainKeyboard = New CustomControl.KeyboardControl()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.btnLookup = New System.Windows.Forms.Button()
        Me.dtDOB = New CustomControl.InputBox()
        Me.txtBookingTime = New CustomControl.InputBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtBookingDate = New CustomControl.InputBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtAreaEntry = New CustomControl.InputBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtSurName = New CustomControl.InputBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtForeName = New CustomControl.InputBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtTitle = New CustomControl.InputBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.btnFindCustomer = New System.Windows.Forms.Button()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtEmail = New CustomControl.InputBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtMobile = New CustomControl.InputBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtTelephone = New CustomControl.InputBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtPostCode = New CustomControl.InputBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtAddress4 = New CustomControl.InputBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtAddress3 = New CustomControl.InputBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtAddress2 = New CustomControl.InputBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtAddress1 = New CustomControl.InputBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.btnCheckinParty = New System.Windows.Forms.Button()
        Me.InputKeyboard1 = New CustomControl.OnScreenKeyboard()
        Me.TabControl1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Location = New System.Drawing.Point(12, 43)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(877, 631)
        Me.TabControl1.TabIndex = 99
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.lblDeposit)
        Me.TabPage2.Controls.Add(Me.Label16)
        Me.TabPage2.Controls.Add(Me.btnErrorCorrect)
        Me.TabPage2.Controls.Add(Me.CustomJournal1)
        Me.TabPage2.Controls.Add(Me.MainKeyboard)
        Me.TabPage2.Location = New System.Drawing.Point(4, 29)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(869, 598)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Admissions"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'lblDeposit
        '
        Me.lblDeposit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblDeposit.AutoSize = True
        Me.lblDeposit.Location = New System.Drawing.Point(70, 539)
        Me.lblDeposit.Name = "lblDeposit"
        Me.lblDeposit.Size = New System.Drawing.Size(40, 20)
        Me.lblDeposit.TabIndex = 68
        Me.lblDeposit.Text = "0.00"
        '
        'Label16
        '
        Me.Label16.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(6, 539)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(72, 20)
        Me.Label16.TabIndex = 67
        Me.Label16.Text = "Deposit:"
        '
        'btnErrorCorrect
        '
        Me.btnErrorCorrect.Location = New System.Drawing.Point(731, 543)
        Me.btnErrorCorrect.Name = "btnErrorCorrect"
        Me.btnErrorCorrect.Size = New System.Drawing.Size(132, 45)
        Me.btnErrorCorrect.TabIndex = 66
        Me.btnErrorCorrect.Text = "Error Correct"
        Me.btnErrorCorrect.UseVisualStyleBackColor = True
        '
        'CustomJournal1
        '
        Me.CustomJournal1.AltSubTotalCurrencyString = ""
        Me.CustomJournal1.AltSubTotalExchRate = 0.0R
        Me.CustomJournal1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CustomJournal1.BackColor = System.Drawing.Color.White
        Me.CustomJournal1.BackGroundColour = System.Drawing.Color.White
        Me.CustomJournal1.BillText = "Bill"
        Me.CustomJournal1.BorderGap = 0
        Me.CustomJournal1.ChangeCurrencySymbol = ""
        Me.CustomJournal1.CHANGEText = "CHANGE"
        Me.CustomJournal1.CoversText = "Covers"
        Me.CustomJournal1.EnableRaisingEvents = True
        Me.CustomJournal1.EngineerModeText = "Engineer Mode"
        Me.CustomJournal1.JournalTextColour = System.Drawing.Color.Black
        Me.CustomJournal1.HeaderBackColour = System.Drawing.Color.FromArgb(CType(CType(172, Byte), Integer), CType(CType(168, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.CustomJournal1.HeaderFontName = "Microsoft Sans Serif"
        Me.CustomJournal1.HeaderFontSize = 8.25!
        Me.CustomJournal1.HeaderFontStyle = System.Drawing.FontStyle.Regular
        Me.CustomJournal1.HeaderSize = 39
        Me.CustomJournal1.HeaderTextColour = System.Drawing.Color.Black
        Me.CustomJournal1.HideRunningTotals = False
        Me.CustomJournal1.IsHandHeld = False
        Me.CustomJournal1.ItemSpace = 2
        Me.CustomJournal1.JournalFormat = CustomControl.CustomJournal.enumFormat.eImagesBackColourOnTotals
        Me.CustomJournal1.KioskMode = False
        Me.CustomJournal1.LocalModeText = "Local Mode"
        Me.CustomJournal1.Location = New System.Drawing.Point(524, 6)
        Me.CustomJournal1.Margin = New System.Windows.Forms.Padding(2)
        Me.CustomJournal1.Mode = CustomControl.CustomJournal.eJournalMode.eJournalModeText
        Me.CustomJournal1.ModeText = ""
        Me.CustomJournal1.MultiSelectMode = False
        Me.CustomJournal1.Name = "CustomJournal1"
        Me.CustomJournal1.NoTransactionText = "No Transaction"
        Me.CustomJournal1.SeatingArea = ""
        Me.CustomJournal1.SelectionSelectsCondiments = False
        Me.CustomJournal1.SHORTText = "SHORT"
        Me.CustomJournal1.ShowAdjustedTimes = False
        Me.CustomJournal1.ShowAltSubTotal = False
        Me.CustomJournal1.ShowScrollKeys = True
        Me.CustomJournal1.ShowSubTotal = True
        Me.CustomJournal1.ShowTransactionSelector = False
        Me.CustomJournal1.SideInfoWidth = 0
        Me.CustomJournal1.Size = New System.Drawing.Size(340, 528)
        Me.CustomJournal1.SubTotal = 0.0R
        Me.CustomJournal1.SubTotalAsChange = False
        Me.CustomJournal1.SubTotalCurrencyString = ""
        Me.CustomJournal1.SubTotalFontSize = 12.0!
        Me.CustomJournal1.SubTotalIsShortMedia = False
        Me.CustomJournal1.SuspendUpdate = False
        Me.CustomJournal1.TabIndex = 31
        Me.CustomJournal1.TableText = "Table"
        Me.CustomJournal1.TabText = "Tab"
        Me.CustomJournal1.Text = "CustomJournal1"
        Me.CustomJournal1.Training = False
        Me.CustomJournal1.TrainingTransactionText = "Training Transaction"
        Me.CustomJournal1.TransactionName = ""
        Me.CustomJournal1.TransactionOffsetNo = CType(0, Long)
        Me.CustomJournal1.TransactionType = CustomControl.CustomJournal.eTransType.eNoTransaction
        '
        'MainKeyboard
        '
        Me.MainKeyboard.AllowDrop = True
        Me.MainKeyboard.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.MainKeyboard.BackgroundImageFile = ""
        Me.MainKeyboard.BeepDisabled = False
        Me.MainKeyboard.CurrentPage = 0
        Me.MainKeyboard.DecimalPlaces = 0
        Me.MainKeyboard.DefaultButtonColor = System.Drawing.Color.LightGray
        Me.MainKeyboard.DefaultFontColor = System.Drawing.Color.Black
        Me.MainKeyboard.DefaultFontName = Nothing
        Me.MainKeyboard.DefaultFontSize = 0.0!
        Me.MainKeyboard.DefaultFontStyle = System.Drawing.FontStyle.Regular
        Me.MainKeyboard.EnableDragAwayKey = ""
        Me.MainKeyboard.FlashWhenStockQtyBelow = 0
        Me.MainKeyboard.ScreenMode = CustomControl.KeyboardControl.eScreenMode.eNormalScreen
        Me.MainKeyboard.HeaderBackColour = System.Drawing.Color.FromArgb(CType(CType(172, Byte), Integer), CType(CType(168, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.MainKeyboard.HeaderBitMapImage = Nothing
        Me.MainKeyboard.HeaderFontName = "Microsoft Sans Serif"
        Me.MainKeyboard.HeaderFontSize = 8.25!
        Me.MainKeyboard.HeaderFontStyle = System.Drawing.FontStyle.Regular
        Me.MainKeyboard.HeaderSize = 40
        Me.MainKeyboard.HeaderTextColour = System.Drawing.Color.Black
        Me.MainKeyboard.HilightEnabled = True
        Me.MainKeyboard.HomeButtonLocation = System.Drawing.StringAlignment.Far
        Me.MainKeyboard.IgnoreSetStickeyKey = False
        Me.MainKeyboard.ImageScaleFormat = CustomControl.KeyboardControl.eImageScaleMode.eScaleToAspectRatio
        Me.MainKeyboard.KeyboardGroupsKeyboard = False
        Me.MainKeyboard.KeyboardTheme = CustomControl.fsButton.Themes.eFlatLight
        Me.MainKeyboard.KeyGap = 0
        Me.MainKeyboard.KeysAccross = 6
        Me.MainKeyboard.KeysDown = 10
        Me.MainKeyboard.Location = New System.Drawing.Point(8, 6)
        Me.MainKeyboard.MouseEventsDisabled = False
        Me.MainKeyboard.Name = "MainKeyboard"
        Me.MainKeyboard.OutlineStickeyKeys = False
        Me.MainKeyboard.PaneText1 = ""
        Me.MainKeyboard.PaneText2 = ""
        Me.MainKeyboard.Password = False
        Me.MainKeyboard.PriceLevel = 0
        Me.MainKeyboard.QtyText = ""
        Me.MainKeyboard.QuickService = False
        Me.MainKeyboard.ShowInuseKeys = False
        Me.MainKeyboard.ShowPageScrollKeys = CustomControl.KeyboardControl.ePageScrollPos.eRight
        Me.MainKeyboard.Size = New System.Drawing.Size(511, 528)
        Me.MainKeyboard.SmallDevice = False
        Me.MainKeyboard.SuspendUpdate = False
        Me.MainKeyboard.TabIndex = 28
        Me.MainKeyboard.TextPane = False
        Me.MainKeyboard.Title = ""
        Me.MainKeyboard.TitleBar = True
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.InputKeyboard1)
        Me.TabPage4.Controls.Add(Me.btnLookup)
        Me.TabPage4.Controls.Add(Me.dtDOB)
        Me.TabPage4.Controls.Add(Me.txtBookingTime)
        Me.TabPage4.Controls.Add(Me.Label2)
        Me.TabPage4.Controls.Add(Me.txtBookingDate)
        Me.TabPage4.Controls.Add(Me.Label15)
        Me.TabPage4.Controls.Add(Me.txtAreaEntry)
        Me.TabPage4.Controls.Add(Me.Label11)
        Me.TabPage4.Controls.Add(Me.txtSurName)
        Me.TabPage4.Controls.Add(Me.Label3)
        Me.TabPage4.Controls.Add(Me.txtForeName)
        Me.TabPage4.Controls.Add(Me.Label1)
        Me.TabPage4.Controls.Add(Me.txtTitle)
        Me.TabPage4.Controls.Add(Me.Label4)
        Me.TabPage4.Controls.Add(Me.btnFindCustomer)
        Me.TabPage4.Controls.Add(Me.Label14)
        Me.TabPage4.Controls.Add(Me.txtEmail)
        Me.TabPage4.Controls.Add(Me.Label12)
        Me.TabPage4.Controls.Add(Me.txtMobile)
        Me.TabPage4.Controls.Add(Me.Label13)
        Me.TabPage4.Controls.Add(Me.txtTelephone)
        Me.TabPage4.Controls.Add(Me.Label10)
        Me.TabPage4.Controls.Add(Me.txtPostCode)
        Me.TabPage4.Controls.Add(Me.Label9)
        Me.TabPage4.Controls.Add(Me.txtAddress4)
        Me.TabPage4.Controls.Add(Me.Label8)
        Me.TabPage4.Controls.Add(Me.txtAddress3)
        Me.TabPage4.Controls.Add(Me.Label7)
        Me.TabPage4.Controls.Add(Me.txtAddress2)
        Me.TabPage4.Controls.Add(Me.Label6)
        Me.TabPage4.Controls.Add(Me.txtAddress1)
        Me.TabPage4.Controls.Add(Me.Label5)
        Me.TabPage4.Location = New System.Drawing.Point(4, 29)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(869, 598)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Details"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'btnLookup
        '
        Me.btnLookup.Location = New System.Drawing.Point(256, 297)
        Me.btnLookup.Name = "btnLookup"
        Me.btnLookup.Size = New System.Drawing.Size(91, 35)
        Me.btnLookup.TabIndex = 113
        Me.btnLookup.Text = "Lookup"
        Me.btnLookup.UseVisualStyleBackColor = True
        '
        'dtDOB
        '
        Me.dtDOB.ButtonTextColour = System.Drawing.Color.Empty
        Me.dtDOB.ISReadonly = True
        Me.dtDOB.Location = New System.Drawing.Point(461, 189)
        Me.dtDOB.LookFeel = CustomControl.InputBox.enumLookAndFeel.eTouch
        Me.dtDOB.Name = "dtDOB"
        Me.dtDOB.PopupType = CustomControl.InputBox.MaskOptions.eDateOnly
        Me.dtDOB.Size = New System.Drawing.Size(224, 21)
        Me.dtDOB.TabIndex = 112
        '
        'txtBookingTime
        '
        Me.txtBookingTime.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtBookingTime.Location = New System.Drawing.Point(123, 63)
        Me.txtBookingTime.LookFeel = CustomControl.InputBox.enumLookAndFeel.eTouch
        Me.txtBookingTime.Name = "txtBookingTime"
        Me.txtBookingTime.PopupType = CustomControl.InputBox.MaskOptions.eTime
        Me.txtBookingTime.Size = New System.Drawing.Size(224, 21)
        Me.txtBookingTime.TabIndex = 111
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(14, 63)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(104, 21)
        Me.Label2.TabIndex = 110
        Me.Label2.Text = "Booking Time:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtBookingDate
        '
        Me.txtBookingDate.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtBookingDate.ISReadonly = True
        Me.txtBookingDate.Location = New System.Drawing.Point(123, 36)
        Me.txtBookingDate.LookFeel = CustomControl.InputBox.enumLookAndFeel.eTouch
        Me.txtBookingDate.Name = "txtBookingDate"
        Me.txtBookingDate.PopupType = CustomControl.InputBox.MaskOptions.eDateOnly
        Me.txtBookingDate.Size = New System.Drawing.Size(224, 21)
        Me.txtBookingDate.TabIndex = 109
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.Color.Transparent
        Me.Label15.Location = New System.Drawing.Point(14, 36)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(104, 21)
        Me.Label15.TabIndex = 108
        Me.Label15.Text = "Date:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtAreaEntry
        '
        Me.txtAreaEntry.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtAreaEntry.Location = New System.Drawing.Point(123, 9)
        Me.txtAreaEntry.LookFeel = CustomControl.InputBox.enumLookAndFeel.eTouch
        Me.txtAreaEntry.Name = "txtAreaEntry"
        Me.txtAreaEntry.PopupType = CustomControl.InputBox.MaskOptions.eTime
        Me.txtAreaEntry.Size = New System.Drawing.Size(224, 21)
        Me.txtAreaEntry.TabIndex = 107
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.Color.Transparent
        Me.Label11.Location = New System.Drawing.Point(14, 9)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(104, 21)
        Me.Label11.TabIndex = 106
        Me.Label11.Text = "Area:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSurName
        '
        Me.txtSurName.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtSurName.Location = New System.Drawing.Point(123, 149)
        Me.txtSurName.LookFeel = CustomControl.InputBox.enumLookAndFeel.eTouch
        Me.txtSurName.MaxLength = 30
        Me.txtSurName.Name = "txtSurName"
        Me.txtSurName.PopupType = CustomControl.InputBox.MaskOptions.eText
        Me.txtSurName.Size = New System.Drawing.Size(224, 21)
        Me.txtSurName.TabIndex = 71
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(10, 149)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(107, 21)
        Me.Label3.TabIndex = 70
        Me.Label3.Text = "Surname:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtForeName
        '
        Me.txtForeName.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtForeName.Location = New System.Drawing.Point(123, 122)
        Me.txtForeName.LookFeel = CustomControl.InputBox.enumLookAndFeel.eTouch
        Me.txtForeName.MaxLength = 30
        Me.txtForeName.Name = "txtForeName"
        Me.txtForeName.PopupType = CustomControl.InputBox.MaskOptions.eText
        Me.txtForeName.Size = New System.Drawing.Size(224, 21)
        Me.txtForeName.TabIndex = 69
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(11, 122)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(107, 21)
        Me.Label1.TabIndex = 68
        Me.Label1.Text = "Forename:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtTitle
        '
        Me.txtTitle.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtTitle.Location = New System.Drawing.Point(123, 95)
        Me.txtTitle.LookFeel = CustomControl.InputBox.enumLookAndFeel.eTouch
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.PopupType = CustomControl.InputBox.MaskOptions.eText
        Me.txtTitle.Size = New System.Drawing.Size(101, 21)
        Me.txtTitle.TabIndex = 67
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(10, 95)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(107, 21)
        Me.Label4.TabIndex = 66
        Me.Label4.Text = "Title:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnFindCustomer
        '
        Me.btnFindCustomer.Location = New System.Drawing.Point(368, 297)
        Me.btnFindCustomer.Name = "btnFindCustomer"
        Me.btnFindCustomer.Size = New System.Drawing.Size(160, 35)
        Me.btnFindCustomer.TabIndex = 65
        Me.btnFindCustomer.Text = "Customer Search"
        Me.btnFindCustomer.UseVisualStyleBackColor = True
        '
        'Label14
        '
        Me.Label14.BackColor = System.Drawing.Color.Transparent
        Me.Label14.Location = New System.Drawing.Point(352, 189)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(104, 21)
        Me.Label14.TabIndex = 62
        Me.Label14.Text = "DOB:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtEmail
        '
        Me.txtEmail.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtEmail.Location = New System.Drawing.Point(461, 270)
        Me.txtEmail.LookFeel = CustomControl.InputBox.enumLookAndFeel.eTouch
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.PopupType = CustomControl.InputBox.MaskOptions.eText
        Me.txtEmail.Size = New System.Drawing.Size(224, 21)
        Me.txtEmail.TabIndex = 61
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Location = New System.Drawing.Point(351, 270)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(104, 21)
        Me.Label12.TabIndex = 60
        Me.Label12.Text = "e-Mail:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMobile
        '
        Me.txtMobile.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtMobile.Location = New System.Drawing.Point(461, 243)
        Me.txtMobile.LookFeel = CustomControl.InputBox.enumLookAndFeel.eTouch
        Me.txtMobile.Name = "txtMobile"
        Me.txtMobile.PopupType = CustomControl.InputBox.MaskOptions.eText
        Me.txtMobile.Size = New System.Drawing.Size(224, 21)
        Me.txtMobile.TabIndex = 59
        '
        'Label13
        '
        Me.Label13.BackColor = System.Drawing.Color.Transparent
        Me.Label13.Location = New System.Drawing.Point(352, 243)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(104, 21)
        Me.Label13.TabIndex = 58
        Me.Label13.Text = "Mobile:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtTelephone
        '
        Me.txtTelephone.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtTelephone.Location = New System.Drawing.Point(461, 216)
        Me.txtTelephone.LookFeel = CustomControl.InputBox.enumLookAndFeel.eTouch
        Me.txtTelephone.Name = "txtTelephone"
        Me.txtTelephone.PopupType = CustomControl.InputBox.MaskOptions.eText
        Me.txtTelephone.Size = New System.Drawing.Size(224, 21)
        Me.txtTelephone.TabIndex = 55
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Location = New System.Drawing.Point(352, 216)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(104, 21)
        Me.Label10.TabIndex = 54
        Me.Label10.Text = "Telephone:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPostCode
        '
        Me.txtPostCode.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtPostCode.Location = New System.Drawing.Point(122, 297)
        Me.txtPostCode.LookFeel = CustomControl.InputBox.enumLookAndFeel.eTouch
        Me.txtPostCode.Name = "txtPostCode"
        Me.txtPostCode.PopupType = CustomControl.InputBox.MaskOptions.eText
        Me.txtPostCode.Size = New System.Drawing.Size(127, 21)
        Me.txtPostCode.TabIndex = 53
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Location = New System.Drawing.Point(13, 297)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(104, 21)
        Me.Label9.TabIndex = 52
        Me.Label9.Text = "PostCode:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtAddress4
        '
        Me.txtAddress4.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtAddress4.Location = New System.Drawing.Point(122, 270)
        Me.txtAddress4.LookFeel = CustomControl.InputBox.enumLookAndFeel.eTouch
        Me.txtAddress4.Name = "txtAddress4"
        Me.txtAddress4.PopupType = CustomControl.InputBox.MaskOptions.eText
        Me.txtAddress4.Size = New System.Drawing.Size(224, 21)
        Me.txtAddress4.TabIndex = 51
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Location = New System.Drawing.Point(13, 270)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(104, 21)
        Me.Label8.TabIndex = 50
        Me.Label8.Text = "County:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtAddress3
        '
        Me.txtAddress3.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtAddress3.Location = New System.Drawing.Point(122, 243)
        Me.txtAddress3.LookFeel = CustomControl.InputBox.enumLookAndFeel.eTouch
        Me.txtAddress3.Name = "txtAddress3"
        Me.txtAddress3.PopupType = CustomControl.InputBox.MaskOptions.eText
        Me.txtAddress3.Size = New System.Drawing.Size(224, 21)
        Me.txtAddress3.TabIndex = 49
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(13, 243)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(104, 21)
        Me.Label7.TabIndex = 48
        Me.Label7.Text = "Town:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtAddress2
        '
        Me.txtAddress2.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtAddress2.Location = New System.Drawing.Point(122, 216)
        Me.txtAddress2.LookFeel = CustomControl.InputBox.enumLookAndFeel.eTouch
        Me.txtAddress2.Name = "txtAddress2"
        Me.txtAddress2.PopupType = CustomControl.InputBox.MaskOptions.eText
        Me.txtAddress2.Size = New System.Drawing.Size(224, 21)
        Me.txtAddress2.TabIndex = 47
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(13, 216)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(104, 21)
        Me.Label6.TabIndex = 46
        Me.Label6.Text = "District:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtAddress1
        '
        Me.txtAddress1.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtAddress1.Location = New System.Drawing.Point(122, 189)
        Me.txtAddress1.LookFeel = CustomControl.InputBox.enumLookAndFeel.eTouch
        Me.txtAddress1.Name = "txtAddress1"
        Me.txtAddress1.PopupType = CustomControl.InputBox.MaskOptions.eText
        Me.txtAddress1.Size = New System.Drawing.Size(224, 21)
        Me.txtAddress1.TabIndex = 45
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Location = New System.Drawing.Point(13, 189)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(104, 21)
        Me.Label5.TabIndex = 44
        Me.Label5.Text = "Street:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnCheckinParty
        '
        Me.btnCheckinParty.Location = New System.Drawing.Point(12, 700)
        Me.btnCheckinParty.Name = "btnCheckinParty"
        Me.btnCheckinParty.Size = New System.Drawing.Size(132, 33)
        Me.btnCheckinParty.TabIndex = 72
        Me.btnCheckinParty.Text = "Check In Party"
        Me.btnCheckinParty.UseVisualStyleBackColor = True
        '
        'InputKeyboard1
        '
        Me.InputKeyboard1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InputKeyboard1.ArrowKeys = False
        Me.InputKeyboard1.BackColor = System.Drawing.Color.Transparent
        Me.InputKeyboard1.BeepDisabled = False
        Me.InputKeyboard1.ButtonColour = System.Drawing.Color.LightGray
        Me.InputKeyboard1.ButtonTheme = CustomControl.fsButton.Themes.eFlatLight
        Me.InputKeyboard1.CapsLock = False
        Me.InputKeyboard1.DontShiftNumbers = False
        Me.InputKeyboard1.FocusControl = Nothing
        Me.InputKeyboard1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InputKeyboard1.KeyPadding = 0
        Me.InputKeyboard1.Location = New System.Drawing.Point(14, 343)
        Me.InputKeyboard1.MainWindowHandle = 0
        Me.InputKeyboard1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.InputKeyboard1.MaxChars = 0
        Me.InputKeyboard1.MultiLine = False
        Me.InputKeyboard1.Name = "InputKeyboard1"
        Me.InputKeyboard1.ShowCaps = True
        Me.InputKeyboard1.Size = New System.Drawing.Size(838, 245)
        Me.InputKeyboard1.SuspendPaint = False
        Me.InputKeyboard1.TabIndex = 114
        '
        'frmPlayLinkBookingAvailability
        '
        Me.ClientSize = New System.Drawing.Size(904, 742)
        Me.Controls.Add(Me.btnCheckinParty)
        Me.Controls.Add(Me.TabControl1)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmPlayLinkBookingAvailability"
        Me.Title = "Booking Availability"
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.Controls.SetChildIndex(Me.btnCheckinParty, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents MainKeyboard As CustomControl.KeyboardControl
    Friend WithEvents CustomJournal1 As CustomControl.CustomJournal
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtEmail As CustomControl.InputBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtMobile As CustomControl.InputBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtTelephone As CustomControl.InputBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtPostCode As CustomControl.InputBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtAddress4 As CustomControl.InputBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtAddress3 As CustomControl.InputBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtAddress2 As CustomControl.InputBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtAddress1 As CustomControl.InputBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnFindCustomer As System.Windows.Forms.Button
    Friend WithEvents txtSurName As CustomControl.InputBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtForeName As CustomControl.InputBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtTitle As CustomControl.InputBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnCheckinParty As System.Windows.Forms.Button
    Friend WithEvents btnErrorCorrect As System.Windows.Forms.Button
    Friend WithEvents txtBookingTime As CustomControl.InputBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtBookingDate As CustomControl.InputBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents txtAreaEntry As CustomControl.InputBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents dtDOB As CustomControl.InputBox
    Friend WithEvents lblDeposit As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents btnLookup As System.Windows.Forms.Button
    Friend WithEvents InputKeyboard1 As CustomControl.OnScreenKeyboard
End Class
