' Edits one terminal configuration option chosen by the caller, using one of three editors: an
' ON/OFF toggle for flag options, a rounded list for options picked from a set of records, or a
' text box for the screen saver timeout. The constructor reads the current value from
' gblOptions.cThisECR (or the scale device) into BoolValue or LongValue and enables only the
' editor that option uses. The Load handler then lays out that editor, fills it and preselects the
' current value. Load and the OK handler both check each editor's Enabled state to decide which
' value to work with. On OK the chosen value is copied into BoolValue or LongValue and the form
' closes with DialogResult.OK; the form itself does not write the values back to the terminal
' record.
Option Compare Binary
Option Explicit On
Option Strict On

Public Class frmEditTerminalConfigOptions
    ''' <summary>
    ''' The option being edited. It is fixed at construction, and both the constructor and Load
    ''' switch on it to pick the editor and the data source.
    ''' </summary>
    Private m_eOption As EposDatabase.cECRRec.eChangeFlagOptions
    ''' <summary>
    ''' Extra text from the caller, read only for DefaultFunctionBarPage. There, a whole number of 1
    ''' or more sets the page directly instead of showing a list.
    ''' </summary>
    Private m_szStringData1 As String = ""

    ''' <summary>
    ''' Holds the ON/OFF result for toggle options. Load builds the toggle selection from the
    ''' backing field, so a value assigned here after construction but before the form loads becomes
    ''' the preselected state.
    ''' </summary>
    Public Property BoolValue() As Boolean
        Get
            Return m_bBoolValue
        End Get
        Set(ByVal value As Boolean)
            m_bBoolValue = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the numeric result for list and text options. The list preselects the row whose item
    ''' data equals this value. After OK it holds the selected row's item data or the typed number.
    ''' </summary>
    Public Property LongValue() As Long
        Get
            Return m_lLongValue
        End Get
        Set(ByVal value As Long)
            m_lLongValue = value
        End Set
    End Property

    ''' <summary>
    ''' True only when DefaultFunctionBarPage was given a page number of 1 or more. In that case no
    ''' editor is enabled and LongValue already holds the page, so a caller checking this can skip
    ''' showing the form.
    ''' </summary>
    Public ReadOnly Property DontDisplayDialog() As Boolean
        Get
            Return m_bDontDisplayDialog
        End Get
    End Property

    ''' <summary>
    ''' These backing fields keep their defaults (False, 0) for any option the constructor does not
    ''' handle. They also keep them for whichever kind of value the chosen option does not use.
    ''' </summary>
    Private m_bBoolValue As Boolean = False
    Private m_lLongValue As Long = 0
    Private m_bDontDisplayDialog As Boolean = False

    ''' <summary>
    ''' The order of steps matters. The fields must be set and InitializeComponent run before the
    ''' editors are touched. Every editor is then hidden and disabled, so that at most one is
    ''' switched on by the Select Case below.
    ''' </summary>
    Sub New(ByVal eOption As EposDatabase.cECRRec.eChangeFlagOptions, ByVal szStringData1 As String)
        MyBase.New()
        m_eOption = eOption
        m_szStringData1 = szStringData1
        InitializeComponent()

        ' All three editors start disabled because later code treats Enabled as the marker of the
        ' active editor. If more than one were enabled, OK would read several values.
        Me.ButtonToggleControl1.Visible = False
        Me.ButtonToggleControl1.Enabled = False

        Me.RoundedListview1.Visible = False
        Me.RoundedListview1.Enabled = False
        Me.txtLongValue.Enabled = False
        Me.txtLongValue.Visible = False

        ' Builds a throwaway combo only to reuse the captions that InitChangeFlagsCombo supplies.
        ' Selecting by item data eOption finds this option's entry, and its second column becomes
        ' the dialog title.
        Dim cboTemp As New CustomControl.ComboBoxEx
        Dim cECRRec As New EposDatabase.cECRRec()
        cECRRec.InitChangeFlagsCombo(cboTemp)
        cboTemp.SelectedItemData = eOption

        Dim comboItem As CustomControl.ComboBoxExItem = CType(cboTemp.SelectedItem, CustomControl.ComboBoxExItem)
        ' When no combo entry matches eOption, SelectedItem is Nothing and the form keeps its
        ' default title.
        If comboItem IsNot Nothing Then
            MyBase.Title = CStr(comboItem.Item(1))
        End If

        ' Each case enables one editor and loads the current value. An option with no case leaves
        ' every editor disabled and both values at their defaults.
        Select Case m_eOption
            ' KP1Enb to KP16Enb map to GetEnabledKPs indexes 1 to 16; for example, KP7Enb reads
            ' GetEnabledKPs(7).
            Case EposDatabase.cECRRec.eChangeFlagOptions.KP1Enb
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetEnabledKPs(1)
            Case EposDatabase.cECRRec.eChangeFlagOptions.KP2Enb
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetEnabledKPs(2)
            Case EposDatabase.cECRRec.eChangeFlagOptions.KP3Enb
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetEnabledKPs(3)
            Case EposDatabase.cECRRec.eChangeFlagOptions.KP4Enb
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetEnabledKPs(4)
            Case EposDatabase.cECRRec.eChangeFlagOptions.KP5Enb
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetEnabledKPs(5)
            Case EposDatabase.cECRRec.eChangeFlagOptions.KP6Enb
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetEnabledKPs(6)
            Case EposDatabase.cECRRec.eChangeFlagOptions.KP7Enb
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetEnabledKPs(7)
            Case EposDatabase.cECRRec.eChangeFlagOptions.KP8Enb
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetEnabledKPs(8)
            Case EposDatabase.cECRRec.eChangeFlagOptions.KP9Enb
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetEnabledKPs(9)
            Case EposDatabase.cECRRec.eChangeFlagOptions.KP10Enb
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetEnabledKPs(10)
            Case EposDatabase.cECRRec.eChangeFlagOptions.KP11Enb
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetEnabledKPs(11)
            Case EposDatabase.cECRRec.eChangeFlagOptions.KP12Enb
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetEnabledKPs(12)
            Case EposDatabase.cECRRec.eChangeFlagOptions.KP13Enb
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetEnabledKPs(13)
            Case EposDatabase.cECRRec.eChangeFlagOptions.KP14Enb
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetEnabledKPs(14)
            Case EposDatabase.cECRRec.eChangeFlagOptions.KP15Enb
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetEnabledKPs(15)
            Case EposDatabase.cECRRec.eChangeFlagOptions.KP16Enb
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetEnabledKPs(16)

            ' KV1Enb to KV16Enb follow the same pattern with GetEnabledKVs, using the number in
            ' the option name as the index.
            Case EposDatabase.cECRRec.eChangeFlagOptions.KV1Enb
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetEnabledKVs(1)
            Case EposDatabase.cECRRec.eChangeFlagOptions.KV2Enb
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetEnabledKVs(2)
            Case EposDatabase.cECRRec.eChangeFlagOptions.KV3Enb
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetEnabledKVs(3)
            Case EposDatabase.cECRRec.eChangeFlagOptions.KV4Enb
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetEnabledKVs(4)
            Case EposDatabase.cECRRec.eChangeFlagOptions.KV5Enb
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetEnabledKVs(5)
            Case EposDatabase.cECRRec.eChangeFlagOptions.KV6Enb
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetEnabledKVs(6)
            Case EposDatabase.cECRRec.eChangeFlagOptions.KV7Enb
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetEnabledKVs(7)
            Case EposDatabase.cECRRec.eChangeFlagOptions.KV8Enb
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetEnabledKVs(8)
            Case EposDatabase.cECRRec.eChangeFlagOptions.KV9Enb
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetEnabledKVs(9)
            Case EposDatabase.cECRRec.eChangeFlagOptions.KV10Enb
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetEnabledKVs(10)
            Case EposDatabase.cECRRec.eChangeFlagOptions.KV11Enb
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetEnabledKVs(11)
            Case EposDatabase.cECRRec.eChangeFlagOptions.KV12Enb
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetEnabledKVs(12)
            Case EposDatabase.cECRRec.eChangeFlagOptions.KV13Enb
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetEnabledKVs(13)
            Case EposDatabase.cECRRec.eChangeFlagOptions.KV14Enb
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetEnabledKVs(14)
            Case EposDatabase.cECRRec.eChangeFlagOptions.KV15Enb
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetEnabledKVs(15)
            Case EposDatabase.cECRRec.eChangeFlagOptions.KV16Enb
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetEnabledKVs(16)

            ' Flag options read a single bit through GetFlag1, GetFlag2 or GetFlag3, passing the
            ' matching eFlags1, eFlags2 or eFlags3 member.
            Case EposDatabase.cECRRec.eChangeFlagOptions.DfltScanningMode
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.fDfltScanMode)

            ' This toggle comes from the scale device rather than an ECR flag. It reads ON only
            ' when the scale's comms mode equals enumCommsMode2, and OFF for any other mode.
            Case EposDatabase.cECRRec.eChangeFlagOptions.DontUseDfltWeigh
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                If gblOptions.objScaleDevice.m_eCommsMode = EposDatabase.cExternalDevicesRec.eCommsMode.enumCommsMode2 Then
                    m_bBoolValue = True
                Else
                    m_bBoolValue = False
                End If

            Case EposDatabase.cECRRec.eChangeFlagOptions.DrawerKickBeforeSale
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.fDrawerKickBeforeSale)

            Case EposDatabase.cECRRec.eChangeFlagOptions.UseFloorGuard
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetFlag2(EposDatabase.cECRRec.eFlags2.fUseFloorGuard)

            Case EposDatabase.cECRRec.eChangeFlagOptions.ll186Count
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetFlag3(EposDatabase.cECRRec.eFlags3.f186Count)

            Case EposDatabase.cECRRec.eChangeFlagOptions.PmslaGamingMachinePermissible
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                m_bBoolValue = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.fPmslaGamingMachinePermissible)

            ' This toggle comes from PosMode and is ON only when the terminal's mode is
            ' PetrolStation.
            Case EposDatabase.cECRRec.eChangeFlagOptions.IsPetrolStation
                Me.ButtonToggleControl1.Enabled = True
                Me.ButtonToggleControl1.Visible = True
                If gblOptions.cThisECR.PosMode = EposDatabase.cECRRec.eNumPosMode.PetrolStation Then
                    m_bBoolValue = True
                Else
                    m_bBoolValue = False
                End If

            ' From here on, list options store a record number in LongValue. The list itself is
            ' filled in Load, which preselects the row carrying this number.
            Case EposDatabase.cECRRec.eChangeFlagOptions.DefaultKBLevel
                Me.RoundedListview1.Enabled = True
                Me.RoundedListview1.Visible = True
                m_lLongValue = gblOptions.cThisECR.DefaultKeyboardLevel

            ' ECRMode is edited as the default price level, and Load fills its list with price
            ' levels.
            Case EposDatabase.cECRRec.eChangeFlagOptions.ECRMode
                Me.RoundedListview1.Enabled = True
                Me.RoundedListview1.Visible = True
                m_lLongValue = gblOptions.cThisECR.DefaultPriceLevel

            Case EposDatabase.cECRRec.eChangeFlagOptions.ECRLocation
                Me.RoundedListview1.Enabled = True
                Me.RoundedListview1.Visible = True
                m_lLongValue = gblOptions.cThisECR.EcrLocation

            ' This is the only text box option. The current timeout is shown as text and also kept
            ' in LongValue, which OK replaces with the text box's LongValue.
            Case EposDatabase.cECRRec.eChangeFlagOptions.ScreenSaverTimeout
                Me.txtLongValue.Enabled = True
                Me.txtLongValue.Visible = True
                txtLongValue.Text = gblOptions.cThisECR.ScreenSaverTimeout.ToString()
                m_lLongValue = gblOptions.cThisECR.ScreenSaverTimeout

            Case EposDatabase.cECRRec.eChangeFlagOptions.QuickServiceTopKeyboard
                Me.RoundedListview1.Enabled = True
                Me.RoundedListview1.Visible = True
                m_lLongValue = gblOptions.cThisECR.QuickServiceTopKeyboard

            ' m_szStringData1 decides between two paths. If its number is below 1, the user picks
            ' a page from a list; if it is 1 or more, that page is taken as given.
            Case EposDatabase.cECRRec.eChangeFlagOptions.DefaultFunctionBarPage
                Dim szTempValue As Integer
                szTempValue = EposDatabase.cUtilities.StringToInt(m_szStringData1)
                If szTempValue < 1 Then
                    Me.RoundedListview1.Enabled = True
                    Me.RoundedListview1.Visible = True
                    m_lLongValue = gblOptions.cThisECR.DefaultFunctionBarPage
                Else
                    ' For example, if StringToInt returns 3, the prompt reads "Set function bar
                    ' page to page 3", LongValue becomes 3 and DontDisplayDialog becomes True. No
                    ' editor is enabled, so pressing OK returns 3 unchanged.
                    Me.Prompt = "Set function bar page to page " & CStr(szTempValue)
                    m_lLongValue = CLng(szTempValue)
                    m_bDontDisplayDialog = True
                End If

            Case EposDatabase.cECRRec.eChangeFlagOptions.DefaultFloorPlan
                Me.RoundedListview1.Enabled = True
                Me.RoundedListview1.Visible = True
                m_lLongValue = gblOptions.cThisECR.DefaultFloorPlanLevel

            ' The EFT device number is read from the terminal record's m_lDefaultEFTDeviceNo field
            ' rather than through a property.
            Case EposDatabase.cECRRec.eChangeFlagOptions.DefaultEFTDevice
                Me.RoundedListview1.Enabled = True
                Me.RoundedListview1.Visible = True
                m_lLongValue = gblOptions.cThisECR.m_lDefaultEFTDeviceNo

            Case EposDatabase.cECRRec.eChangeFlagOptions.DefaultPaymentValue
                Me.RoundedListview1.Enabled = True
                Me.RoundedListview1.Visible = True
                m_lLongValue = gblOptions.cThisECR.DefaultPaymentScreenPage

            Case EposDatabase.cECRRec.eChangeFlagOptions.QuickServiceBottomKeyboard
                Me.RoundedListview1.Enabled = True
                Me.RoundedListview1.Visible = True
                m_lLongValue = gblOptions.cThisECR.QuickServiceBottomKeyboard

            Case EposDatabase.cECRRec.eChangeFlagOptions.ReceiptPrinter
                Me.RoundedListview1.Enabled = True
                Me.RoundedListview1.Visible = True
                m_lLongValue = gblOptions.cThisECR.ReceiptPrinter

        End Select
    End Sub

    ''' <summary>
    ''' Lays out and fills whichever editor the constructor enabled. It runs after construction, so
    ''' it sees both the enabled state and the initial BoolValue or LongValue, including any change
    ''' made through the properties in between.
    ''' </summary>
    Private Sub frmEditTerminalConfigOptions_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Me.ButtonToggleControl1.Enabled Then
            Me.ButtonToggleControl1.Left = 100
            ' A Left of 100 and a width of Me.Width - 200 leave a 100 pixel margin on each side.
            Me.ButtonToggleControl1.Width = Me.Width - 200
            Me.ButtonToggleControl1.Height = 80
            ' Centres the 80 pixel toggle vertically; for a form 600 high, Top = 300 - 40 = 260.
            Me.ButtonToggleControl1.Top = CInt(Me.Height / 2 - Me.ButtonToggleControl1.Height / 2)

            ' An alpha of 155 gives a semi-transparent off colour that keeps LightGray's own red,
            ' green and blue channels.
            Me.ButtonToggleControl1.OffColour = Color.FromArgb(155, Color.LightGray.R, Color.LightGray.G, Color.LightGray.B)
            Me.ButtonToggleControl1.Theme = CustomControl.fsButton.Themes.WhiteOnBlack

            ' Two items are added in order: ON with item data True, then OFF with item data False.
            ' Exactly one is marked selected from m_bBoolValue, so the toggle opens on the current
            ' setting.
            Dim button As New CustomControl.ButtonToggleControl.cButtonToggleItem
            button.m_objItemData = True

            button.m_szDescription = "ON"
            If m_bBoolValue Then
                button.m_bSelected = True
            Else
                button.m_bSelected = False
            End If
            Me.ButtonToggleControl1.AddButton(button)

            button = New CustomControl.ButtonToggleControl.cButtonToggleItem
            button.m_objItemData = False
            button.m_szDescription = "OFF"
            If m_bBoolValue = False Then
                button.m_bSelected = True
            Else
                button.m_bSelected = False
            End If
            Me.ButtonToggleControl1.AddButton(button)

        End If

        ' Only the text box's position is set here, because its text was already filled in the
        ' constructor.
        If Me.txtLongValue.Enabled Then
            CentreControl(txtLongValue)
        End If

        If Me.RoundedListview1.Enabled Then
            Me.RoundedListview1.Left = 100
            Me.RoundedListview1.Width = Me.Width - 200
            ' The list is 100 pixels shorter than the form and centred, so Top = Height/2 -
            ' (Height - 100)/2 = 50 for any height. On a 600 high form it spans 50 to 550.
            Me.RoundedListview1.Height = Me.Height - 100
            Me.RoundedListview1.Top = CInt(Me.Height / 2 - Me.RoundedListview1.Height / 2)

            ' Each list case adds the same No and Description columns, fills rows from a different
            ' record source, then selects the row whose item data equals LongValue. ScrollToTop is
            ' called only for price levels and locations.
            Select Case m_eOption
                Case EposDatabase.cECRRec.eChangeFlagOptions.PmslaGamingMachinePermissible,
                    EposDatabase.cECRRec.eChangeFlagOptions.ll186Count
                    'Do nothing

                Case EposDatabase.cECRRec.eChangeFlagOptions.DefaultKBLevel
                    Me.RoundedListview1.AddCol(1, 1, "XXXXXX", StringAlignment.Near, "No")
                    Me.RoundedListview1.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Description")
                    Me.RoundedListview1.ShowHeaders = True
                    Me.RoundedListview1.ItemPadding = 10
                    Dim cKeyboardHead As New EposDatabase.cKeyboardHead
                    ' Rows come from the keyboard levels program view, built with the application
                    ' path and empty filter strings.
                    cKeyboardHead.InitProgramView(Me.RoundedListview1, EposDatabase.cProgramItems.enumProgramOptions.KeyboardLevels, String.Empty, String.Empty, gblOptions.szAppPath)
                    Me.RoundedListview1.SelectItemFromItemData(Me.LongValue)

                Case EposDatabase.cECRRec.eChangeFlagOptions.ECRMode
                    Me.RoundedListview1.AddCol(1, 1, "XXXXXX", StringAlignment.Near, "No")
                    Me.RoundedListview1.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Description")
                    Me.RoundedListview1.ShowHeaders = True
                    Me.RoundedListview1.ItemPadding = 10
                    Dim cPricelevels As New EposDatabase.cPricelevels
                    cPricelevels.InitProgramView(Me.RoundedListview1, EposDatabase.cProgramItems.enumProgramOptions.Pricelevels, String.Empty, String.Empty, gblOptions.szAppPath)
                    Me.RoundedListview1.SelectItemFromItemData(Me.LongValue)
                    Me.RoundedListview1.ScrollToTop()

                Case EposDatabase.cECRRec.eChangeFlagOptions.ECRLocation
                    Me.RoundedListview1.AddCol(1, 1, "XXXXXX", StringAlignment.Near, "No")
                    Me.RoundedListview1.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Description")
                    Me.RoundedListview1.ShowHeaders = True
                    Me.RoundedListview1.ItemPadding = 10
                    Dim cLocations As New EposDatabase.cLocations
                    cLocations.InitProgramView(Me.RoundedListview1, EposDatabase.cProgramItems.enumProgramOptions.Locations, String.Empty, String.Empty, gblOptions.szAppPath)
                    Me.RoundedListview1.SelectItemFromItemData(Me.LongValue)
                    Me.RoundedListview1.ScrollToTop()

                Case EposDatabase.cECRRec.eChangeFlagOptions.QuickServiceBottomKeyboard
                    Me.RoundedListview1.AddCol(1, 1, "XXXXXX", StringAlignment.Near, "No")
                    Me.RoundedListview1.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Description")
                    Me.RoundedListview1.ShowHeaders = True
                    Me.RoundedListview1.ItemPadding = 10
                    Dim cKeyboardHead As New EposDatabase.cKeyboardHead
                    cKeyboardHead.InitProgramView(Me.RoundedListview1, EposDatabase.cProgramItems.enumProgramOptions.BottomKeyboard, String.Empty, String.Empty, gblOptions.szAppPath)
                    Me.RoundedListview1.SelectItemFromItemData(Me.LongValue)

                Case EposDatabase.cECRRec.eChangeFlagOptions.QuickServiceTopKeyboard
                    Me.RoundedListview1.AddCol(1, 1, "XXXXXX", StringAlignment.Near, "No")
                    Me.RoundedListview1.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Description")
                    Me.RoundedListview1.ShowHeaders = True
                    Me.RoundedListview1.ItemPadding = 10
                    Dim cKeyboardHead As New EposDatabase.cKeyboardHead
                    cKeyboardHead.InitProgramView(Me.RoundedListview1, EposDatabase.cProgramItems.enumProgramOptions.BottomKeyboard, String.Empty, String.Empty, gblOptions.szAppPath)
                    Me.RoundedListview1.SelectItemFromItemData(Me.LongValue)

                Case EposDatabase.cECRRec.eChangeFlagOptions.DefaultFloorPlan
                    Me.RoundedListview1.AddCol(1, 1, "XXXXXX", StringAlignment.Near, "No")
                    Me.RoundedListview1.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Description")
                    Me.RoundedListview1.ShowHeaders = True
                    Me.RoundedListview1.ItemPadding = 10
                    Dim cTablePlanHead As New EposDatabase.cTablePlanHead
                    ' Floor plans and EFT devices are filled through InitRoundedListView, which
                    ' takes only the list and no option or path arguments.
                    cTablePlanHead.InitRoundedListView(Me.RoundedListview1)
                    Me.RoundedListview1.SelectItemFromItemData(Me.LongValue)

                Case EposDatabase.cECRRec.eChangeFlagOptions.DefaultEFTDevice
                    Me.RoundedListview1.AddCol(1, 1, "XXXXXX", StringAlignment.Near, "No")
                    Me.RoundedListview1.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Description")
                    Me.RoundedListview1.ShowHeaders = True
                    Me.RoundedListview1.ItemPadding = 10
                    Dim cEFTDevices As New EposDatabase.cEFTDevices
                    cEFTDevices.InitRoundedListView(Me.RoundedListview1)
                    Me.RoundedListview1.SelectItemFromItemData(Me.LongValue)

                Case EposDatabase.cECRRec.eChangeFlagOptions.DefaultFunctionBarPage
                    ' This uses the same test as the constructor, which enabled the list only when
                    ' the number from m_szStringData1 was below 1.
                    If EposDatabase.cUtilities.StringToInt(m_szStringData1) < 1 Then
                        Me.RoundedListview1.AddCol(1, 1, "XXXXXX", StringAlignment.Near, "No")
                        Me.RoundedListview1.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Description")
                        Me.RoundedListview1.ShowHeaders = True
                        Me.RoundedListview1.ItemPadding = 10
                        Dim cFunctionBarDet As New EposDatabase.cFunctionBarDet
                        ' Pages come from function bar details of the FloorPlan type. The
                        ' DefaultPaymentValue case below fills the same columns from the
                        ' PaymentScreen type.
                        cFunctionBarDet.InitPageList(Me.RoundedListview1, EposDatabase.cFunctionBarDet.eFunctionBarTypes.FloorPlan, gblOptions.szAppPath)
                        Me.RoundedListview1.SelectItemFromItemData(Me.LongValue)
                    End If

                Case EposDatabase.cECRRec.eChangeFlagOptions.DefaultPaymentValue
                    Me.RoundedListview1.AddCol(1, 1, "XXXXXX", StringAlignment.Near, "No")
                    Me.RoundedListview1.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Description")
                    Me.RoundedListview1.ShowHeaders = True
                    Me.RoundedListview1.ItemPadding = 10
                    Dim cFunctionBarDet As New EposDatabase.cFunctionBarDet
                    cFunctionBarDet.InitPageList(Me.RoundedListview1, EposDatabase.cFunctionBarDet.eFunctionBarTypes.PaymentScreen, gblOptions.szAppPath)
                    Me.RoundedListview1.SelectItemFromItemData(Me.LongValue)

                Case EposDatabase.cECRRec.eChangeFlagOptions.ReceiptPrinter
                    Me.RoundedListview1.AddCol(1, 1, "XXXXXX", StringAlignment.Near, "No")
                    Me.RoundedListview1.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Description")
                    Me.RoundedListview1.ShowHeaders = True
                    Me.RoundedListview1.ItemPadding = 10
                    Dim cPrinters As New EposDatabase.cPrinters
                    ' Printers come from the printers program view, and the row matching the
                    ' current receipt printer number is selected.
                    cPrinters.InitProgramView(Me.RoundedListview1, EposDatabase.cProgramItems.enumProgramOptions.Printers, String.Empty, String.Empty, gblOptions.szAppPath)
                    Me.RoundedListview1.SelectItemFromItemData(Me.LongValue)

                Case Else
                    Debug.Assert(False, "Option not handled")
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Cancel closes without copying anything from the editors, so BoolValue and LongValue keep
    ''' whatever they held when the form opened.
    ''' </summary>
    Private Sub frmEditTerminalConfigOptions_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub frmEditTerminalConfigOptions_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed

        ' Values are read back only from the enabled editor. The toggle result is True exactly
        ' when Button(1) reports itself selected, and False otherwise.
        If Me.ButtonToggleControl1.Enabled Then
            If Me.ButtonToggleControl1.Button(1).m_bSelected Then
                m_bBoolValue = True
            Else
                m_bBoolValue = False
            End If
        End If
        If Me.RoundedListview1.Enabled Then
            ' If no row is selected, LongValue keeps its preloaded value instead of being cleared.
            Dim tItem As CustomControl.RoundedListview.RoundedListViewItem = Me.RoundedListview1.SelectedItem()
            If tItem IsNot Nothing Then
                ' A row's item data is the record number that the fill call in Load placed there,
                ' converted here with CLng.
                Me.LongValue = CLng(tItem.ItemData)
            End If
        End If
        If Me.txtLongValue.Enabled Then
            ' For the screen saver timeout, the text box's own LongValue replaces the number
            ' loaded in the constructor.
            Me.LongValue = txtLongValue.LongValue
        End If

        ' The result is OK even when no editor is enabled, as on the direct DefaultFunctionBarPage
        ' path, where LongValue already holds the page.
        CloseForm(DialogResult.OK)
    End Sub

End Class
