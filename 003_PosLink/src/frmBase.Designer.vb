Partial Class frmBase
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlProg = New System.Windows.Forms.Panel
        Me.RoundedListview1 = New CustomControl.RoundedListview
        Me.MenuGrid1 = New CustomControl.KeyboardControl
        Me.ButtonOptionsList1 = New CustomControl.ButtonOptionsList
        Me.TerminalLock1 = New CustomControl.TerminalLock
        Me.MenuPad = New CustomControl.Keypad
        Me.NumericKeyboard = New CustomControl.KeyboardControl
        Me.ScreenSaver1 = New CustomControl.ScreenSaver
        Me.QuickServiceKeyboard = New CustomControl.KeyboardControl
        Me.TablePlanKey1 = New CustomControl.TablePlanKey
        Me.TablePlan1 = New CustomControl.TablePlan
        Me.StatusBar2 = New CustomControl.StatusBarControl
        Me.StatusBar1 = New CustomControl.StatusBarControl
        Me.ReportViewer1 = New CustomControl.ReportView
        Me.CustomJournal1 = New CustomControl.CustomJournal
        Me.FunctionBar = New CustomControl.KeyboardControl
        Me.MainKeyboard = New CustomControl.KeyboardControl
        Me.SuspendLayout()
        '
        'pnlProg
        '
        Me.pnlProg.Location = New System.Drawing.Point(109, 238)
        Me.pnlProg.Name = "pnlProg"
        Me.pnlProg.Size = New System.Drawing.Size(239, 127)
        Me.pnlProg.TabIndex = 46
        '
        'RoundedListview1
        '
        Me.RoundedListview1.AllowHilightItem = True
        Me.RoundedListview1.BackGroundColour = System.Drawing.Color.Black
        Me.RoundedListview1.BeepDisabled = False
        Me.RoundedListview1.ButtonTheme = CustomControl.fsButton.Themes.Ice
        Me.RoundedListview1.CancelButtonText = "ESC"
        Me.RoundedListview1.ClearBufferDelay = 1
        Me.RoundedListview1.DefaultFontName = "Microsoft Sans Serif"
        Me.RoundedListview1.DefaultFontSize = 8.25!
        Me.RoundedListview1.HeaderHeight = 30
        Me.RoundedListview1.HilightBackColour = System.Drawing.Color.White
        Me.RoundedListview1.HilightForeColour = System.Drawing.Color.Black
        Me.RoundedListview1.ItemPadding = 0
        Me.RoundedListview1.Location = New System.Drawing.Point(86, 124)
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
        Me.RoundedListview1.Size = New System.Drawing.Size(92, 108)
        Me.RoundedListview1.TabIndex = 52
        Me.RoundedListview1.Text = "RoundedListview1"
        Me.RoundedListview1.TopIndex = CType(0, Long)
        Me.RoundedListview1.UseFilteredSearch = False
        Me.RoundedListview1.WantGraphicToggle = False
        '
        'MenuGrid1
        '
        Me.MenuGrid1.BackgroundImageFile = ""
        Me.MenuGrid1.BeepDisabled = False
        Me.MenuGrid1.CurrentPage = 0
        Me.MenuGrid1.DecimalPlaces = 0
        Me.MenuGrid1.DefaultButtonColor = System.Drawing.Color.LightGray
        Me.MenuGrid1.DefaultFontColor = System.Drawing.Color.Black
        Me.MenuGrid1.DefaultFontName = ""
        Me.MenuGrid1.DefaultFontSize = 0.0!
        Me.MenuGrid1.DefaultFontStyle = System.Drawing.FontStyle.Regular
        Me.MenuGrid1.EnableDragAwayKey = ""
        Me.MenuGrid1.FlashWhenStockQtyBelow = 0
        Me.MenuGrid1.ScreenMode = CustomControl.KeyboardControl.eScreenMode.FullScreen
        Me.MenuGrid1.HeaderBackColour = System.Drawing.Color.FromArgb(CType(CType(172, Byte), Integer), CType(CType(168, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.MenuGrid1.HeaderBitMapImage = Nothing
        Me.MenuGrid1.HeaderFontName = "Microsoft Sans Serif"
        Me.MenuGrid1.HeaderFontSize = 8.25!
        Me.MenuGrid1.HeaderFontStyle = System.Drawing.FontStyle.Regular
        Me.MenuGrid1.HeaderSize = 40
        Me.MenuGrid1.HeaderTextColour = System.Drawing.Color.Black
        Me.MenuGrid1.HilightEnabled = True
        Me.MenuGrid1.HomeButtonLocation = System.Drawing.StringAlignment.Far
        Me.MenuGrid1.IgnoreSetStickeyKey = False
        Me.MenuGrid1.ImageScaleFormat = CustomControl.KeyboardControl.eImageScaleMode.Stretch
        Me.MenuGrid1.KeyboardGroupsKeyboard = False
        Me.MenuGrid1.KeyboardTheme = CustomControl.fsButton.Themes.Ice
        Me.MenuGrid1.KeyGap = 0
        Me.MenuGrid1.KeysAccross = 3
        Me.MenuGrid1.KeysDown = 3
        Me.MenuGrid1.Location = New System.Drawing.Point(446, 170)
        Me.MenuGrid1.MouseEventsDisabled = False
        Me.MenuGrid1.Name = "MenuGrid1"
        Me.MenuGrid1.OutlineStickeyKeys = False
        Me.MenuGrid1.PaneText1 = ""
        Me.MenuGrid1.PaneText2 = ""
        Me.MenuGrid1.Password = False
        Me.MenuGrid1.PriceLevel = 0
        Me.MenuGrid1.QtyText = ""
        Me.MenuGrid1.QuickService = False
        Me.MenuGrid1.ShowInuseKeys = False
        Me.MenuGrid1.ShowPageScrollKeys = CustomControl.KeyboardControl.ePageScrollPos.None
        Me.MenuGrid1.Size = New System.Drawing.Size(135, 112)
        Me.MenuGrid1.SmallDevice = False
        Me.MenuGrid1.SuspendUpdate = False
        Me.MenuGrid1.TabIndex = 51
        Me.MenuGrid1.Text = "KeyboardControl1"
        Me.MenuGrid1.TextPane = False
        Me.MenuGrid1.Title = ""
        Me.MenuGrid1.TitleBar = True
        '
        'ButtonOptionsList1
        '
        Me.ButtonOptionsList1.BackGroundColour = System.Drawing.Color.Black
        Me.ButtonOptionsList1.BeepDisabled = False
        Me.ButtonOptionsList1.ButtonColour = System.Drawing.Color.Blue
        Me.ButtonOptionsList1.ButtonTextColour = System.Drawing.Color.White
        Me.ButtonOptionsList1.ButtonTheme = CustomControl.fsButton.Themes.Ice
        Me.ButtonOptionsList1.ButtonWidth = 8
        Me.ButtonOptionsList1.Cols = CType(10, Byte)
        Me.ButtonOptionsList1.DefaultFontBold = False
        Me.ButtonOptionsList1.DefaultFontName = ""
        Me.ButtonOptionsList1.DefaultFontSize = 10.0!
        Me.ButtonOptionsList1.HeaderItemHeight = 20.0!
        Me.ButtonOptionsList1.HilightForeColour = System.Drawing.Color.Black
        Me.ButtonOptionsList1.ItemPadding = 0
        Me.ButtonOptionsList1.ListItemHeight = 100.0!
        Me.ButtonOptionsList1.Location = New System.Drawing.Point(WM_COPYDATA, 124)
        Me.ButtonOptionsList1.Name = "ButtonOptionsList1"
        Me.ButtonOptionsList1.ProgramMode = False
        Me.ButtonOptionsList1.ScrollButtonSize = 80
        Me.ButtonOptionsList1.Size = New System.Drawing.Size(164, 95)
        Me.ButtonOptionsList1.TabIndex = 50
        Me.ButtonOptionsList1.Text = "ButtonOptionsList1"
        Me.ButtonOptionsList1.TopIndex = CType(0, Long)
        '
        'TerminalLock1
        '
        Me.TerminalLock1.BackColor = System.Drawing.Color.Transparent
        Me.TerminalLock1.BackImageFile = ""
        Me.TerminalLock1.DecimalPlaces = 0
        Me.TerminalLock1.Location = New System.Drawing.Point(234, 255)
        Me.TerminalLock1.MaxLength = CType(0, Long)
        Me.TerminalLock1.Name = "TerminalLock1"
        Me.TerminalLock1.Password = False
        Me.TerminalLock1.PromptFontSize = 14
        Me.TerminalLock1.Size = New System.Drawing.Size(250, 179)
        Me.TerminalLock1.TabIndex = 49
        Me.TerminalLock1.TerminalLocked = False
        Me.TerminalLock1.Title = ""
        Me.TerminalLock1.Value = ""
        Me.TerminalLock1.Visible = False
        '
        'MenuPad
        '
        Me.MenuPad.BackColor = System.Drawing.Color.Transparent
        Me.MenuPad.BeepDisabled = False
        Me.MenuPad.ButtonTheme = CustomControl.fsButton.Themes.Ice
        Me.MenuPad.Cols = CType(1, Byte)
        Me.MenuPad.DecimalPlaces = 0
        Me.MenuPad.DisplayControl = Nothing
        Me.MenuPad.EnableRaisingEvents = True
        Me.MenuPad.FontName = "Microsoft Sans Serif"
        Me.MenuPad.FontSize = 10.0!
        Me.MenuPad.FontStyle = System.Drawing.FontStyle.Regular
        Me.MenuPad.FreeDecimal = False
        Me.MenuPad.Keygap = 0
        Me.MenuPad.Location = New System.Drawing.Point(12, 306)
        Me.MenuPad.Mask = CustomControl.Keypad.eMaskOptions.Currency
        Me.MenuPad.MaxEntryLength = 0
        Me.MenuPad.MaxValue = CType(0, Long)
        Me.MenuPad.MinEntryLength = 0
        Me.MenuPad.MouseEventsDisabled = False
        Me.MenuPad.Name = "MenuPad"
        Me.MenuPad.Password = False
        Me.MenuPad.Rows = CType(4, Byte)
        Me.MenuPad.Size = New System.Drawing.Size(207, 128)
        Me.MenuPad.SizeToFit = False
        Me.MenuPad.TabIndex = 37
        Me.MenuPad.Text = "KeyPad1"
        Me.MenuPad.Value = ""
        Me.MenuPad.WantABCText = False
        '
        'NumericKeyboard
        '
        Me.NumericKeyboard.AllowDrop = True
        Me.NumericKeyboard.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.NumericKeyboard.BackColor = System.Drawing.Color.Transparent
        Me.NumericKeyboard.BackgroundImageFile = ""
        Me.NumericKeyboard.BeepDisabled = False
        Me.NumericKeyboard.CurrentPage = 0
        Me.NumericKeyboard.DecimalPlaces = 0
        Me.NumericKeyboard.DefaultButtonColor = System.Drawing.Color.LightGray
        Me.NumericKeyboard.DefaultFontColor = System.Drawing.Color.Black
        Me.NumericKeyboard.DefaultFontName = Nothing
        Me.NumericKeyboard.DefaultFontSize = 0.0!
        Me.NumericKeyboard.DefaultFontStyle = System.Drawing.FontStyle.Regular
        Me.NumericKeyboard.EnableDragAwayKey = ""
        Me.NumericKeyboard.FlashWhenStockQtyBelow = 0
        Me.NumericKeyboard.ScreenMode = CustomControl.KeyboardControl.eScreenMode.FullScreen
        Me.NumericKeyboard.HeaderBackColour = System.Drawing.Color.FromArgb(CType(CType(172, Byte), Integer), CType(CType(168, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.NumericKeyboard.HeaderBitMapImage = Nothing
        Me.NumericKeyboard.HeaderFontName = "Microsoft Sans Serif"
        Me.NumericKeyboard.HeaderFontSize = 8.25!
        Me.NumericKeyboard.HeaderFontStyle = System.Drawing.FontStyle.Regular
        Me.NumericKeyboard.HeaderSize = 40
        Me.NumericKeyboard.HeaderTextColour = System.Drawing.Color.Black
        Me.NumericKeyboard.HilightEnabled = True
        Me.NumericKeyboard.HomeButtonLocation = System.Drawing.StringAlignment.Far
        Me.NumericKeyboard.IgnoreSetStickeyKey = False
        Me.NumericKeyboard.ImageScaleFormat = CustomControl.KeyboardControl.eImageScaleMode.Stretch
        Me.NumericKeyboard.KeyboardGroupsKeyboard = False
        Me.NumericKeyboard.KeyboardTheme = CustomControl.fsButton.Themes.Ice
        Me.NumericKeyboard.KeyGap = 0
        Me.NumericKeyboard.KeysAccross = 3
        Me.NumericKeyboard.KeysDown = 4
        Me.NumericKeyboard.Location = New System.Drawing.Point(WM_QUERYENDSESSION, 45)
        Me.NumericKeyboard.MouseEventsDisabled = False
        Me.NumericKeyboard.Name = "NumericKeyboard"
        Me.NumericKeyboard.OutlineStickeyKeys = False
        Me.NumericKeyboard.PaneText1 = ""
        Me.NumericKeyboard.PaneText2 = ""
        Me.NumericKeyboard.Password = False
        Me.NumericKeyboard.PriceLevel = 0
        Me.NumericKeyboard.QtyText = ""
        Me.NumericKeyboard.QuickService = False
        Me.NumericKeyboard.ShowInuseKeys = False
        Me.NumericKeyboard.ShowPageScrollKeys = CustomControl.KeyboardControl.ePageScrollPos.None
        Me.NumericKeyboard.Size = New System.Drawing.Size(221, 174)
        Me.NumericKeyboard.SmallDevice = False
        Me.NumericKeyboard.SuspendUpdate = False
        Me.NumericKeyboard.TabIndex = 29
        Me.NumericKeyboard.TextPane = True
        Me.NumericKeyboard.Title = ""
        Me.NumericKeyboard.TitleBar = True
        '
        'ScreenSaver1
        '
        Me.ScreenSaver1.BackColor = System.Drawing.Color.Black
        Me.ScreenSaver1.Font = New System.Drawing.Font("Microsoft Sans Serif", 36.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ScreenSaver1.HideMouseCursor = False
        Me.ScreenSaver1.Location = New System.Drawing.Point(662, 296)
        Me.ScreenSaver1.Mode = CustomControl.ScreenSaver.enumMode.PictureSlideShow
        Me.ScreenSaver1.Name = "ScreenSaver1"
        Me.ScreenSaver1.PictureDelay = 10
        Me.ScreenSaver1.Running = True
        Me.ScreenSaver1.ScrollText = ""
        Me.ScreenSaver1.Size = New System.Drawing.Size(109, 128)
        Me.ScreenSaver1.TabIndex = 48
        Me.ScreenSaver1.TextColour = System.Drawing.Color.Empty
        '
        'QuickServiceKeyboard
        '
        Me.QuickServiceKeyboard.AllowDrop = True
        Me.QuickServiceKeyboard.BackgroundImageFile = ""
        Me.QuickServiceKeyboard.BeepDisabled = False
        Me.QuickServiceKeyboard.CurrentPage = 0
        Me.QuickServiceKeyboard.DecimalPlaces = 0
        Me.QuickServiceKeyboard.DefaultButtonColor = System.Drawing.Color.LightGray
        Me.QuickServiceKeyboard.DefaultFontColor = System.Drawing.Color.Black
        Me.QuickServiceKeyboard.DefaultFontName = Nothing
        Me.QuickServiceKeyboard.DefaultFontSize = 0.0!
        Me.QuickServiceKeyboard.DefaultFontStyle = System.Drawing.FontStyle.Regular
        Me.QuickServiceKeyboard.EnableDragAwayKey = ""
        Me.QuickServiceKeyboard.FlashWhenStockQtyBelow = 0
        Me.QuickServiceKeyboard.ScreenMode = CustomControl.KeyboardControl.eScreenMode.FullScreen
        Me.QuickServiceKeyboard.HeaderBackColour = System.Drawing.Color.FromArgb(CType(CType(172, Byte), Integer), CType(CType(168, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.QuickServiceKeyboard.HeaderBitMapImage = Nothing
        Me.QuickServiceKeyboard.HeaderFontName = "Microsoft Sans Serif"
        Me.QuickServiceKeyboard.HeaderFontSize = 8.25!
        Me.QuickServiceKeyboard.HeaderFontStyle = System.Drawing.FontStyle.Regular
        Me.QuickServiceKeyboard.HeaderSize = 40
        Me.QuickServiceKeyboard.HeaderTextColour = System.Drawing.Color.Black
        Me.QuickServiceKeyboard.HilightEnabled = True
        Me.QuickServiceKeyboard.HomeButtonLocation = System.Drawing.StringAlignment.Far
        Me.QuickServiceKeyboard.IgnoreSetStickeyKey = False
        Me.QuickServiceKeyboard.ImageScaleFormat = CustomControl.KeyboardControl.eImageScaleMode.Stretch
        Me.QuickServiceKeyboard.KeyboardGroupsKeyboard = False
        Me.QuickServiceKeyboard.KeyboardTheme = CustomControl.fsButton.Themes.Ice
        Me.QuickServiceKeyboard.KeyGap = 0
        Me.QuickServiceKeyboard.KeysAccross = 6
        Me.QuickServiceKeyboard.KeysDown = 10
        Me.QuickServiceKeyboard.Location = New System.Drawing.Point(259, 29)
        Me.QuickServiceKeyboard.MouseEventsDisabled = False
        Me.QuickServiceKeyboard.Name = "QuickServiceKeyboard"
        Me.QuickServiceKeyboard.OutlineStickeyKeys = False
        Me.QuickServiceKeyboard.PaneText1 = ""
        Me.QuickServiceKeyboard.PaneText2 = ""
        Me.QuickServiceKeyboard.Password = False
        Me.QuickServiceKeyboard.PriceLevel = 0
        Me.QuickServiceKeyboard.QtyText = ""
        Me.QuickServiceKeyboard.QuickService = False
        Me.QuickServiceKeyboard.ShowInuseKeys = False
        Me.QuickServiceKeyboard.ShowPageScrollKeys = CustomControl.KeyboardControl.ePageScrollPos.None
        Me.QuickServiceKeyboard.Size = New System.Drawing.Size(107, 179)
        Me.QuickServiceKeyboard.SmallDevice = False
        Me.QuickServiceKeyboard.SuspendUpdate = False
        Me.QuickServiceKeyboard.TabIndex = 45
        Me.QuickServiceKeyboard.TextPane = False
        Me.QuickServiceKeyboard.Title = ""
        Me.QuickServiceKeyboard.TitleBar = True
        Me.QuickServiceKeyboard.Visible = False
        '
        'TablePlanKey1
        '
        Me.TablePlanKey1.AllowHilightItem = True
        Me.TablePlanKey1.BackColor = System.Drawing.Color.Transparent
        Me.TablePlanKey1.BackGroundColour = System.Drawing.Color.Black
        Me.TablePlanKey1.BeepDisabled = False
        Me.TablePlanKey1.ClearBufferDelay = 3
        Me.TablePlanKey1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TablePlanKey1.HeaderBackColour = System.Drawing.Color.Red
        Me.TablePlanKey1.HeaderHeight = 30
        Me.TablePlanKey1.HeaderTextColour = System.Drawing.Color.Black
        Me.TablePlanKey1.HilightBackColour = System.Drawing.Color.White
        Me.TablePlanKey1.HilightForeColour = System.Drawing.Color.Black
        Me.TablePlanKey1.ItemPadding = 0
        Me.TablePlanKey1.LevelName = ""
        Me.TablePlanKey1.Location = New System.Drawing.Point(12, 440)
        Me.TablePlanKey1.MouseEventsDisabled = False
        Me.TablePlanKey1.MultiSelectMode = False
        Me.TablePlanKey1.MultiToggleMode = False
        Me.TablePlanKey1.Name = "TablePlanKey1"
        Me.TablePlanKey1.RightText = ""
        Me.TablePlanKey1.SelectedIndex = 0
        Me.TablePlanKey1.ShowHeaders = False
        Me.TablePlanKey1.ShowInfo = True
        Me.TablePlanKey1.ShowScrollKeys = True
        Me.TablePlanKey1.Size = New System.Drawing.Size(775, 95)
        Me.TablePlanKey1.Status_BillPrintedColour = System.Drawing.Color.Blue
        Me.TablePlanKey1.Status_InUseColour = System.Drawing.Color.Red
        Me.TablePlanKey1.Status_NotOpenColour = System.Drawing.Color.White
        Me.TablePlanKey1.Status_StoredColour = System.Drawing.Color.Green
        Me.TablePlanKey1.TabIndex = 39
        Me.TablePlanKey1.TableFontName = ""
        Me.TablePlanKey1.TableFontSize = 8.0!
        Me.TablePlanKey1.TableFontStyle = System.Drawing.FontStyle.Regular
        Me.TablePlanKey1.TableText = ""
        Me.TablePlanKey1.TitleHeaderHeight = 30
        Me.TablePlanKey1.TopIndex = CType(0, Long)
        '
        'TablePlan1
        '
        Me.TablePlan1.AllowDrop = True
        Me.TablePlan1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.TablePlan1.BeepDisabled = False
        Me.TablePlan1.CurrentLevel = 0
        Me.TablePlan1.EnableTimer = False
        Me.TablePlan1.GridSpacing = 10
        Me.TablePlan1.InactivityBillTimeout = 5
        Me.TablePlan1.InactivityMainTimeout = 30
        Me.TablePlan1.Location = New System.Drawing.Point(243, 255)
        Me.TablePlan1.MaxLevels = 0
        Me.TablePlan1.Mode = CustomControl.TablePlan.enumMode.TableSelect
        Me.TablePlan1.MouseEventsDisabled = False
        Me.TablePlan1.MultiSelectMode = False
        Me.TablePlan1.Name = "TablePlan1"
        Me.TablePlan1.ProgramMode = False
        Me.TablePlan1.Running = True
        Me.TablePlan1.ScaleHeight = 0.0R
        Me.TablePlan1.ScaleWidth = 0.0R
        Me.TablePlan1.ShowDataMode = CustomControl.TablePlan.eShowDataMode.TableNo
        Me.TablePlan1.ShowTableNoOnTablePlan = False
        Me.TablePlan1.ShowTrackNameOnTablePlan = False
        Me.TablePlan1.Size = New System.Drawing.Size(147, 137)
        Me.TablePlan1.Status_BillPrintedColour = System.Drawing.Color.Blue
        Me.TablePlan1.Status_FlashColour = System.Drawing.Color.Yellow
        Me.TablePlan1.Status_HoldingColour = System.Drawing.Color.Green
        Me.TablePlan1.Status_InUseColour = System.Drawing.Color.Red
        Me.TablePlan1.Status_NotOpenColour = System.Drawing.Color.White
        Me.TablePlan1.Status_StoredColour = System.Drawing.Color.Green
        Me.TablePlan1.Status_StoredWithItemsColour = System.Drawing.Color.Green
        Me.TablePlan1.TabIndex = 38
        Me.TablePlan1.TableFontName = ""
        Me.TablePlan1.TableFontSize = 8.0!
        Me.TablePlan1.TableFontStyle = System.Drawing.FontStyle.Regular
        '
        'StatusBar2
        '
        Me.StatusBar2.BackColor = System.Drawing.SystemColors.Control
        Me.StatusBar2.BackPaneColor1 = System.Drawing.Color.FromArgb(CType(CType(172, Byte), Integer), CType(CType(168, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.StatusBar2.BackPaneColor2 = System.Drawing.Color.Empty
        Me.StatusBar2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusBar2.Location = New System.Drawing.Point(0, 541)
        Me.StatusBar2.Name = "StatusBar2"
        Me.StatusBar2.ShortDate = False
        Me.StatusBar2.Size = New System.Drawing.Size(821, 23)
        Me.StatusBar2.TabIndex = 35
        Me.StatusBar2.Text = "StatusBar2"
        Me.StatusBar2.WinDblBuffer = False
        '
        'StatusBar1
        '
        Me.StatusBar1.BackColor = System.Drawing.SystemColors.Control
        Me.StatusBar1.BackPaneColor1 = System.Drawing.Color.FromArgb(CType(CType(172, Byte), Integer), CType(CType(168, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.StatusBar1.BackPaneColor2 = System.Drawing.Color.Empty
        Me.StatusBar1.Dock = System.Windows.Forms.DockStyle.Top
        Me.StatusBar1.Location = New System.Drawing.Point(0, 0)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.ShortDate = False
        Me.StatusBar1.Size = New System.Drawing.Size(821, 23)
        Me.StatusBar1.TabIndex = 34
        Me.StatusBar1.Text = "StatusBar1"
        Me.StatusBar1.WinDblBuffer = False
        '
        'ReportViewer1
        '
        Me.ReportViewer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReportViewer1.BackColor = System.Drawing.Color.White
        Me.ReportViewer1.BeepDisabled = False
        Me.ReportViewer1.BlockSelectMode = False
        Me.ReportViewer1.ButtonTheme = CustomControl.fsButton.Themes.Flat
        Me.ReportViewer1.Location = New System.Drawing.Point(259, 112)
        Me.ReportViewer1.Name = "ReportViewer1"
        Me.ReportViewer1.PageKeysTriggerEvents = False
        Me.ReportViewer1.ReportVisible = True
        Me.ReportViewer1.ShowScrollKeys = True
        Me.ReportViewer1.Size = New System.Drawing.Size(147, 107)
        Me.ReportViewer1.TabIndex = 33
        '
        'CustomJournal1
        '
        Me.CustomJournal1.AltSubTotalCurrencyString = ""
        Me.CustomJournal1.AltSubTotalExchRate = 0.0R
        Me.CustomJournal1.Anchor = System.Windows.Forms.AnchorStyles.None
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
        Me.CustomJournal1.JournalFormat = CustomControl.CustomJournal.enumFormat.Detailed
        Me.CustomJournal1.KioskMode = False
        Me.CustomJournal1.LocalModeText = "Local Mode"
        Me.CustomJournal1.Location = New System.Drawing.Point(501, 287)
        Me.CustomJournal1.Margin = New System.Windows.Forms.Padding(2)
        Me.CustomJournal1.Mode = CustomControl.CustomJournal.eJournalMode.Normal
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
        Me.CustomJournal1.Size = New System.Drawing.Size(127, 147)
        Me.CustomJournal1.SubTotal = 0.0R
        Me.CustomJournal1.SubTotalAsChange = False
        Me.CustomJournal1.SubTotalCurrencyString = ""
        Me.CustomJournal1.SubTotalFontSize = 12.0!
        Me.CustomJournal1.SubTotalIsShortMedia = False
        Me.CustomJournal1.SuspendUpdate = False
        Me.CustomJournal1.TabIndex = 30
        Me.CustomJournal1.TableText = "Table"
        Me.CustomJournal1.TabText = "Tab"
        Me.CustomJournal1.Text = "CustomJournal1"
        Me.CustomJournal1.Training = False
        Me.CustomJournal1.TrainingTransactionText = "Training Transaction"
        Me.CustomJournal1.TransactionName = ""
        Me.CustomJournal1.TransactionOffsetNo = CType(0, Long)
        Me.CustomJournal1.TransactionType = CustomControl.CustomJournal.eTransType.Normal
        '
        'FunctionBar
        '
        Me.FunctionBar.AllowDrop = True
        Me.FunctionBar.BackgroundImageFile = ""
        Me.FunctionBar.BeepDisabled = False
        Me.FunctionBar.CurrentPage = 0
        Me.FunctionBar.DecimalPlaces = 0
        Me.FunctionBar.DefaultButtonColor = System.Drawing.Color.LightGray
        Me.FunctionBar.DefaultFontColor = System.Drawing.Color.Black
        Me.FunctionBar.DefaultFontName = Nothing
        Me.FunctionBar.DefaultFontSize = 0.0!
        Me.FunctionBar.DefaultFontStyle = System.Drawing.FontStyle.Regular
        Me.FunctionBar.EnableDragAwayKey = ""
        Me.FunctionBar.FlashWhenStockQtyBelow = 0
        Me.FunctionBar.ScreenMode = CustomControl.KeyboardControl.eScreenMode.FullScreen
        Me.FunctionBar.HeaderBackColour = System.Drawing.Color.FromArgb(CType(CType(172, Byte), Integer), CType(CType(168, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.FunctionBar.HeaderBitMapImage = Nothing
        Me.FunctionBar.HeaderFontName = "Microsoft Sans Serif"
        Me.FunctionBar.HeaderFontSize = 8.25!
        Me.FunctionBar.HeaderFontStyle = System.Drawing.FontStyle.Regular
        Me.FunctionBar.HeaderSize = 40
        Me.FunctionBar.HeaderTextColour = System.Drawing.Color.Black
        Me.FunctionBar.HilightEnabled = True
        Me.FunctionBar.HomeButtonLocation = System.Drawing.StringAlignment.Far
        Me.FunctionBar.IgnoreSetStickeyKey = False
        Me.FunctionBar.ImageScaleFormat = CustomControl.KeyboardControl.eImageScaleMode.Stretch
        Me.FunctionBar.KeyboardGroupsKeyboard = False
        Me.FunctionBar.KeyboardTheme = CustomControl.fsButton.Themes.Ice
        Me.FunctionBar.KeyGap = 0
        Me.FunctionBar.KeysAccross = 2
        Me.FunctionBar.KeysDown = 10
        Me.FunctionBar.Location = New System.Drawing.Point(667, 40)
        Me.FunctionBar.MouseEventsDisabled = False
        Me.FunctionBar.Name = "FunctionBar"
        Me.FunctionBar.OutlineStickeyKeys = False
        Me.FunctionBar.PaneText1 = ""
        Me.FunctionBar.PaneText2 = ""
        Me.FunctionBar.Password = False
        Me.FunctionBar.PriceLevel = 0
        Me.FunctionBar.QtyText = ""
        Me.FunctionBar.QuickService = False
        Me.FunctionBar.ShowInuseKeys = False
        Me.FunctionBar.ShowPageScrollKeys = CustomControl.KeyboardControl.ePageScrollPos.None
        Me.FunctionBar.Size = New System.Drawing.Size(135, 154)
        Me.FunctionBar.SmallDevice = False
        Me.FunctionBar.SuspendUpdate = False
        Me.FunctionBar.TabIndex = 28
        Me.FunctionBar.TextPane = False
        Me.FunctionBar.Title = ""
        Me.FunctionBar.TitleBar = True
        '
        'MainKeyboard
        '
        Me.MainKeyboard.AllowDrop = True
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
        Me.MainKeyboard.ScreenMode = CustomControl.KeyboardControl.eScreenMode.FullScreen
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
        Me.MainKeyboard.ImageScaleFormat = CustomControl.KeyboardControl.eImageScaleMode.Stretch
        Me.MainKeyboard.KeyboardGroupsKeyboard = False
        Me.MainKeyboard.KeyboardTheme = CustomControl.fsButton.Themes.Ice
        Me.MainKeyboard.KeyGap = 0
        Me.MainKeyboard.KeysAccross = 6
        Me.MainKeyboard.KeysDown = 10
        Me.MainKeyboard.Location = New System.Drawing.Point(531, 40)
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
        Me.MainKeyboard.ShowPageScrollKeys = CustomControl.KeyboardControl.ePageScrollPos.None
        Me.MainKeyboard.Size = New System.Drawing.Size(130, 179)
        Me.MainKeyboard.SmallDevice = False
        Me.MainKeyboard.SuspendUpdate = False
        Me.MainKeyboard.TabIndex = 27
        Me.MainKeyboard.TextPane = False
        Me.MainKeyboard.Title = ""
        Me.MainKeyboard.TitleBar = True
        '
        'frmBase
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ControlDark
        Me.ClientSize = New System.Drawing.Size(821, 564)
        Me.ControlBox = False
        Me.Controls.Add(Me.RoundedListview1)
        Me.Controls.Add(Me.MenuGrid1)
        Me.Controls.Add(Me.ButtonOptionsList1)
        Me.Controls.Add(Me.TerminalLock1)
        Me.Controls.Add(Me.MenuPad)
        Me.Controls.Add(Me.NumericKeyboard)
        Me.Controls.Add(Me.ScreenSaver1)
        Me.Controls.Add(Me.pnlProg)
        Me.Controls.Add(Me.QuickServiceKeyboard)
        Me.Controls.Add(Me.TablePlanKey1)
        Me.Controls.Add(Me.TablePlan1)
        Me.Controls.Add(Me.StatusBar2)
        Me.Controls.Add(Me.StatusBar1)
        Me.Controls.Add(Me.ReportViewer1)
        Me.Controls.Add(Me.CustomJournal1)
        Me.Controls.Add(Me.FunctionBar)
        Me.Controls.Add(Me.MainKeyboard)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBase"
        Me.ShowIcon = False
        Me.Text = "Epos Application"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub

End Class
