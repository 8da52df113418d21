' Configuration screen for the terminal's own settings: it fills every dropdown, flag group and
' default value from the database and the local network, then writes the form back as the terminal
' configuration record. The constructor builds the controls and then runs InitScreen, which only
' loads choices and starting values. SaveRecord reads the selected item data and typed values,
' clears and rewrites the terminal configuration table, then builds an ECR record from it. If the
' database update succeeds, it stamps that record with the latest stored tracking time and the
' program version and saves it through the IRC file. The class-level flags, whether any config was
' found and the previously loaded terminal number, decide the business-day default and whether old
' terminal entries are removed.
Partial Public Class frmConfig

    Inherits frmProgramBase

    ''' <summary>
    ''' When False, a save with an empty business date field stamps BusinessDay with the current
    ''' time; when True, the field is left alone.
    ''' </summary>
    Private m_bAnyConfigFound As Boolean = False
    ''' <summary>
    ''' Starts at -1. SaveRecord compares it with the terminal number being saved and clears the IRC
    ''' and last-master entries for this number when the two differ.
    ''' </summary>
    Private m_iExistingTerminalNo As Integer = -1

    ''' <summary>
    ''' InitializeComponent must run first, because InitScreen fills controls that it creates.
    ''' </summary>
    Sub New()

        ' Creates the controls, which InitScreen then populates.
        Me.InitializeComponent()
        ' Loads lists and starting values only; it does not load a saved terminal record.
        Me.InitScreen()
    End Sub

    Private Sub InitScreen()
        ' ====================================================================
        ' Description: Initialize the screen controls with values from DB
        ' ====================================================================
        m_bDoesNotBroadcast = True

        ' Reused as the loop index for the IP address list and for both the KP and KV flag loops.
        Dim i As Integer
        Dim cPrinters As New EposDatabase.cPrinters
        Dim cMedia As New EposDatabase.cMedia
        Dim cKitchenVideo As New EposDatabase.cKitchenVideo
        Dim cKPKVOptions As New EposDatabase.cKPKVOptions
        Dim cReasons As New EposDatabase.cReasonCodes

        ' Fills the key gap dropdown; SaveRecord stores its selected item data as KeyGap.
        EposDatabase.cGlobalOptions.InitKeyGap(comKeyGap)
        ' Lists the network adapters, using the application path, so a NetWorkInterface can be
        ' saved.
        Call New EposDatabase.AdapterInfo.IPInfo().initNetworkCardCombo(comInterface, gblOptions.szAppPath)

        ' The "<<NONE>>" entry lets a terminal have no receipt printer, and it is selected by
        ' default further down.
        cPrinters.InitCombo(Me.comReceiptPrinter, "<<NONE>>")
        cPrinters.InitComboForBillManager(Me.comBillManagerReceiptPrinter)
        ' Screen Saver
        CustomControl.ScreenSaver.InitScreenSaverTypeCombo(comScreenSaver)

        ' Themes dropdown
        Dim cKeyboardSetup As New cKeyboardSetupBase(EposDatabase.cFunctions.ScreenType.SingleMenu, Nothing, comButtonStyle, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, EposDatabase.cKeyboardHeadRec.eKeyBoardType.FunctionBar, 0, Nothing, gblOptions.szImageFolders, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The keyboard setup object is built with comButtonStyle, a function-bar keyboard type and
        ' the image folders, with most other arguments Nothing, so that it can fill the button
        ' theme dropdown.
        cKeyboardSetup.InitThemesCombo()

        ' Init Kiosk eft media acceptors combos
        cMedia.InitCombo(Me.comBillManagerEFTMedia, "Disabled")

        ' Init Cash media acceptors combos
        cMedia.InitCombo(Me.comBillManagerCashMedia, "Detect")

        ' Init Rooms custom site ID to <<Default>>
        cReasons.InitCombo(EposDatabase.cReasonCodes.eReasonCodes.RoomSiteIDCodes, Me.comRoomsSiteID, "<<Default>>")

        ' Rebuilds the network range list from scratch with one 300-wide column, so calling this
        ' again does not duplicate entries.
        Me.comNetwork.Items.Clear()
        Me.comNetwork.AddCol(1, 300)
        Dim ipEntry As System.Net.IPHostEntry
        ' Resolves this machine's own host name to get its local addresses, which the loop below
        ' turns into subnet choices.
        ipEntry = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName)
        Dim oLI As CustomControl.ComboBoxExItem
        oLI = New CustomControl.ComboBoxExItem
        ' "Default" is added first, so it is index 0 and becomes the selected range.
        oLI.SetItem(1, "Default")
        oLI.ItemData = "Default"
        Me.comNetwork.Items.Add(oLI)

        ' All six font size dropdowns get a "Default" entry, so no size is forced unless one is
        ' chosen.
        comFontSize.InitFontSize("Default")
        comJournalFontSize.InitFontSize("Default")
        comheaderFontSize.InitFontSize("Default")
        comKeyTextFontSize.InitFontSize("Default")
        comSubTotalFontSize.InitFontSize("Default")
        comRearScreenJournalFontSize.InitFontSize("Default")

        For i = 0 To ipEntry.AddressList.Length - 1
            Dim strIP As System.Net.IPAddress
            strIP = ipEntry.AddressList(i)
            If strIP.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then ' Avoid the IPv6 address ... (new IPv6 addresses are being included with vista)

                oLI = New CustomControl.ComboBoxExItem
                Dim szBase As String()
                ' The string is split into four dot-separated parts, and only the first three are
                ' kept.
                szBase = Split(strIP.ToString, ".")
                oLI.SetItem(1, szBase(0) & "." & szBase(1) & "." & szBase(2) & ".X")
                oLI.ItemData = szBase(0) & "." & szBase(1) & "." & szBase(2)
                Me.comNetwork.Items.Add(oLI)
            End If
        Next

        ' The label stays blank when no current ECR is loaded or when it has an empty IP address.
        lblThisIP.Text = ""
        If gblOptions.cThisECR Is Nothing = False Then
            If gblOptions.cThisECR.IPAddress.Length > 0 Then
                lblThisIP.Text = "This IP: " & gblOptions.cThisECR.IPAddress
            End If
        End If


        ' KP, KV Flags
        KPFlags.ClearFlagDescriptions()      ' Added on 08 Aug 09
        KVFlags.ClearFlagDescriptions()
        ' Flag slots run from 1 to MaxKP, and each one is labelled with the description of the
        ' printer that slot maps to by default; the KV loop below does the same for kitchen video.
        For i = 1 To cKPKVOptions.MaxKP
            KPFlags.SetFlagText(i, cPrinters.GetKPMappingDesc(cKPKVOptions.DefaultMapping(EposDatabase.cKPKVOptions.ePrinterRecType.eprtKP, i)))
        Next
        For i = 1 To cKPKVOptions.MaxKV
            KVFlags.SetFlagText(i, cKitchenVideo.GetKVMappingDesc(cKPKVOptions.DefaultMapping(EposDatabase.cKPKVOptions.ePrinterRecType.eprtKV, i)))
        Next
        ' "No Device" gives a choice for terminals without a default EFT device.
        Dim eftDevice As New EposDatabase.cEFTDevices
        eftDevice.InitCombo(Me.comDefaultEFTDevice, "No Device")

        ' Align the check box
        Dim oECRRec As New EposDatabase.cECRRec

        ' The three flag groups are set up from the ECR record layout; SaveRecord writes their
        ' Flag values to Flags1 to Flags3.
        oECRRec.InitFlags(1, Me.Flags1)
        oECRRec.InitFlags(2, Me.Flags2)
        oECRRec.InitFlags(3, Me.Flags3)

        EposDatabase.cECRRec.InitPosModeCombo(comPosMode)
        EposDatabase.cECRRec.InitBillMgrClerkTYpe(Me.comBillManagerClerkType)
        EposDatabase.cTerminalConfig.InitClerkLogoff(comClerkLogoffAfterSale)
        EposDatabase.cTerminalConfig.InitTillModelCombo(comTillModel)
        EposDatabase.cTerminalConfig.InitCompulsoryTables(comCompulsoryTables)
        EposDatabase.cTerminalConfig.InitClerkLogonLoadsPlan(comClerkLogonLoadsPlan)
        EposDatabase.cTerminalConfig.InitRearLCDDisplayType(Me.comRearLCDDisplayType) 'OMMTRADUMDS-785
        EposDatabase.cTerminalConfig.InitComEFTBillSystem(Me.comEFTBillSystem)
        Dim oLocation As New EposDatabase.cLocations
        oLocation.InitCombo(Me.comLocation, String.Empty)

        Dim keyboardHead As New EposDatabase.cKeyboardHead
        ' The primary and both QSR dropdowns pass an empty placeholder text, and the main menu
        ' passes "Default", so only the main menu offers a default entry.
        keyboardHead.InitCombo(EposDatabase.cKeyboardHeadRec.eKeyBoardType.Primary, comKeybLevel, "")
        keyboardHead.InitCombo(EposDatabase.cKeyboardHeadRec.eKeyBoardType.QSRTop, comQSRTopKeyboard, "")
        keyboardHead.InitCombo(EposDatabase.cKeyboardHeadRec.eKeyBoardType.QSRTop, comQSRBottomKeyboard, "")
        keyboardHead.InitCombo(EposDatabase.cKeyboardHeadRec.eKeyBoardType.MainMenu, Me.comMainMenuStyle, "Default")

        Dim cSeatAreas As New EposDatabase.cSeatingAreas
        cSeatAreas.InitCombo(comSeatAreas, String.Empty)
        Dim cPricelevels As New EposDatabase.cPricelevels
        cPricelevels.InitCombo(comPriceLevel, String.Empty)
        Dim cTablePlanHead As New EposDatabase.cTablePlanHead
        ' The same table plan list fills two dropdowns with different placeholder entries:
        ' "<<NONE>>" for the sign-on floor plan and "<<DEFAULT>>" for the screen saver level.
        cTablePlanHead.InitCombo(comFloorPlanSignOn, "<<NONE>>")
        cTablePlanHead.InitCombo(comTablePlanScreenSaverLevel, "<<DEFAULT>>")
        ' Starting values: a 120 clerk timeout, a sales mode timeout of 0, VLAN 1 and page 1 for
        ' both default pages.
        Me.txtTimeOut.Text = "120"
        Me.txtSalesModeTimeOut.Text = "0"
        Me.txtVLan.Text = "1"           ' Equivalent to NO VLAN
        Me.txtDefaultFunctionBarPage.Text = "1"
        Me.txtDefaultPaymentScreenPage.Text = "1"
        ' Each dropdown is only set to index 0 when it has items, because setting SelectedIndex on
        ' an empty list raises ArgumentOutOfRangeException.
        If Me.comReceiptPrinter.Items.Count > 0 Then
            Me.comReceiptPrinter.SelectedIndex = 0
        End If
        If Me.comKeybLevel.Items.Count > 0 Then
            Me.comKeybLevel.SelectedIndex = 0
        End If
        If Me.comQSRTopKeyboard.Items.Count > 0 Then
            Me.comQSRTopKeyboard.SelectedIndex = 0
        End If
        If Me.comQSRBottomKeyboard.Items.Count > 0 Then
            Me.comQSRBottomKeyboard.SelectedIndex = 0
        End If
        If Me.comSeatAreas.Items.Count > 0 Then
            Me.comSeatAreas.SelectedIndex = 0
        End If
        If Me.comPriceLevel.Items.Count > 0 Then
            Me.comPriceLevel.SelectedIndex = 0
        End If
        If Me.comNetwork.Items.Count > 0 Then
            Me.comNetwork.SelectedIndex = 0
        End If
        If Me.comFloorPlanSignOn.Items.Count > 0 Then
            Me.comFloorPlanSignOn.SelectedIndex = 0
        End If
        If Me.comTablePlanScreenSaverLevel.Items.Count > 0 Then
            Me.comTablePlanScreenSaverLevel.SelectedIndex = 0
        End If
        If Me.comLocation.Items.Count > 0 Then
            Me.comLocation.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' When focus leaves the terminal number field, the description is filled in if it is still
    ''' empty.
    ''' </summary>
    Private Sub txtEcrNo_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEcrNo.Leave

        Try
            Dim iEcrNo As Integer
            iEcrNo = Val(txtEcrNo.Text)
        Catch ex As Exception

        End Try

        ' For example, entering 5 with a blank description gives "Terminal 5"; a description that
        ' was already typed is never overwritten.
        If Me.txtEcrNo.Text <> "" Then
            If Me.txtDescription.Text = "" Then
                Me.txtDescription.Text = "Terminal " & Me.txtEcrNo.Text
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reports success without touching the database.
    ''' </summary>
    Public Overrides Function DeleteRecord() As Boolean
        Return True
    End Function

    Public Overrides Function SaveRecord() As Boolean
        Dim cECR As New EposDatabase.cTerminalConfig
        Dim iLocation As Integer
        Dim iTerminalIP As Integer

        ' The location id comes from the selected item data, not from the displayed text.
        iLocation = comLocation.SelectedItemData
        ' Val reads the leading number, so "12abc" gives 12 and non-numeric text gives 0.
        iTerminalIP = Val(txtEcrNo.Text)

        ' When the terminal number has changed from the one held in m_iExistingTerminalNo, the old
        ' number is removed from the IRC file and from the last-master records before the new
        ' configuration is written.
        If m_iExistingTerminalNo <> iTerminalIP Then
            Dim lRetVal As Long
            Dim cIrcFile As New EposDatabase.cIRCFile
            lRetVal = cIrcFile.RemoveTerminal(m_iExistingTerminalNo)

            EposDatabase.cLastMaster.RemoveLastMaster(m_iExistingTerminalNo)

        End If


        ' The configuration table is cleared first, and Find with an empty filter then decides
        ' between editing a remaining row and adding a new one, so the configuration is written as
        ' a single record.
        cECR.DeleteALL("")
        If cECR.Find("", False) Then
            cECR.Edit()
        Else
            cECR.AddNew()
        End If
        cECR.SetFields("EcrNo", iTerminalIP)
        cECR.SetFields("EcrDescription", txtDescription.Text)
        ' A typed business date is stored as entered. When the field is empty, Now is used only if
        ' no configuration was found earlier; otherwise BusinessDay is not set.
        If txtBusDate.Text.Length > 0 Then
            cECR.SetFields("BusinessDay", txtBusDate.Text)
        Else
            If m_bAnyConfigFound = False Then
                cECR.SetFields("BusinessDay", Now)
            End If
        End If
        ' This stores either "Default" or a three-octet prefix such as "192.168.1".
        cECR.SetFields("LocalRange", comNetwork.SelectedItemData)
        cECR.SetFields("TillModel", comTillModel.SelectedItemData)
        cECR.SetFields("RearLCDDisplayType", comRearLCDDisplayType.SelectedItemData)
        cECR.SetFields("ReceiptPrinter", comReceiptPrinter.SelectedItemData)
        cECR.SetFields("IsMaster", chkMasterTerminal.Checked)
        cECR.SetFields("Location", iLocation)
        ' The numeric text boxes are read through LongValue or IntValue rather than Text, so the
        ' fields receive numbers.
        cECR.SetFields("ClerkTimeOut", txtTimeOut.LongValue)
        cECR.SetFields("SalesModeTimeOut", txtSalesModeTimeOut.LongValue)
        cECR.SetFields("DefaultFunctionBarPage", txtDefaultFunctionBarPage.LongValue)
        cECR.SetFields("DefaultPaymentScreenPage", txtDefaultPaymentScreenPage.LongValue)
        cECR.SetFields("VLanNo", txtVLan.LongValue)
        cECR.SetFields("DefaultKeyboardLevel", comKeybLevel.SelectedItemData)
        cECR.SetFields("QSTopKeyboard", comQSRTopKeyboard.SelectedItemData)
        cECR.SetFields("QSBottomKeyboard", comQSRBottomKeyboard.SelectedItemData)
        cECR.SetFields("DefaultSeatArea", Me.comSeatAreas.SelectedItemData)
        cECR.SetFields("DefaultPriceLevel", Me.comPriceLevel.SelectedItemData)
        cECR.SetFields("DefaultFloorPlan", Me.comFloorPlanSignOn.SelectedItemData)
        cECR.SetFields("ScreenSaverPlanLevel", Me.comTablePlanScreenSaverLevel.SelectedItemData)
        ' The enabled kitchen printers and kitchen videos come from the flag controls labelled in
        ' InitScreen.
        cECR.SetFields("EnabledPrinters", KPFlags.Flag)
        cECR.SetFields("EnabledKVs", KVFlags.Flag)
        cECR.SetFields("Flags1", Flags1.Flag)
        cECR.SetFields("Flags2", Flags2.Flag)
        cECR.SetFields("Flags3", Flags3.Flag)
        cECR.SetFields("ClerkLogoffAfterSale", Me.comClerkLogoffAfterSale.SelectedItemData)
        cECR.SetFields("CompulsoryTables", Me.comCompulsoryTables.SelectedItemData)
        cECR.SetFields("ClerkLogonLoadsTablePlan", Me.comClerkLogonLoadsPlan.SelectedItemData)
        cECR.SetFields("DefaultEFTDevice", Me.comDefaultEFTDevice.SelectedItemData)
        cECR.SetFields("OciusUserID", Me.txtOciusUserID.Text)
        cECR.SetFields("OciusUserPin", Me.txtOciusUserPin.Text)
        cECR.SetFields("OciusAccountNo", Me.txtOciusAccountNo.Text)
        cECR.SetFields("OciusAccountID", Me.txtOciusAccountID.Text)
        cECR.SetFields("ScreenSaverStartTime", Me.txtScreenSaverTimeoutSeconds.IntValue)
        cECR.SetFields("KioskTableNo", Me.txtKioskTableNo.IntValue)
        cECR.SetFields("ButtonTheme", comButtonStyle.SelectedItemData)

        cECR.SetFields("BillManagerMediaNo", comBillManagerEFTMedia.SelectedItemData)
        cECR.SetFields("BillManagerEFTSystem", comEFTBillSystem.SelectedItemData)
        cECR.SetFields("BillManagerCashMediaNo", comBillManagerCashMedia.SelectedItemData)
        cECR.SetFields("BillManagerPrinterNo", comBillManagerReceiptPrinter.SelectedItemData)
        cECR.SetFields("PosMode", comPosMode.SelectedItemData)
        cECR.SetFields("BillManagerClerkType", comBillManagerClerkType.SelectedItemData)
        cECR.SetFields("HandHeldQtrScreen", chkHandHeldQtrScreen.Checked)

        cECR.SetFields("NetWorkInterface", comInterface.SelectedItemData)
        cECR.SetFields("OverrideGlobalFlagsReceipt", chkOverrideGlobalFlagsReceiptSettings.Checked)
        cECR.SetFields("ReceiptHeader1", txtHeaderText1.Text)
        cECR.SetFields("ReceiptHeader2", txtHeaderText2.Text)
        cECR.SetFields("ReceiptHeader3", txtHeaderText3.Text)
        cECR.SetFields("ReceiptHeader4", txtHeaderText4.Text)
        cECR.SetFields("ReceiptHeader5", txtHeaderText5.Text)
        cECR.SetFields("KeyGap", comKeyGap.SelectedItemData)
        cECR.SetFields("PepperTerminalCode", txtPepperTerminalCode.Text)
        'Knockout #22370 blocks out field on config screen
        cECR.SetFields("MasterConnectAutoRetrys", txtMasterConnectionRetrys.IntValue)
        cECR.SetFields("MasterConnectTimeout", txtMasterConnectionTimeout.IntValue)
        cECR.SetFields("BillManagerTimeout", txtBillManagerTimeOutSec.IntValue)
        cECR.SetFields("BilManagerEFTBillReleaseTimeout", txtBillManagerEFTReleaseTimeout.IntValue)
        cECR.SetFields("BillManagerPortNo", txtBillMgrPortNo.IntValue)
        cECR.SetFields("LocalApp1", txtLocalAppFileName.Text)
        cECR.SetFields("BillManagerIP", txtBillManagerIP.Text)
        cECR.SetFields("MainMenuKeyboard", comMainMenuStyle.SelectedItemData)
        cECR.SetFields("ScreenSaver", comScreenSaver.SelectedItemData)
        cECR.SetFields("RoomSiteID", comRoomsSiteID.SelectedItemData)
        ' Bill manager retrys (#26338)
        cECR.SetFields("BillManagerRetrys", txtBillManagerRetrys.IntValue)
        cECR.SetFields("FontSize", comFontSize.SelectedItemData)
        cECR.SetFields("JournalFontSize", comJournalFontSize.SelectedItemData)
        cECR.SetFields("HeaderFontSize", comheaderFontSize.SelectedItemData)
        cECR.SetFields("KeyTextFontSize", comKeyTextFontSize.SelectedItemData)
        cECR.SetFields("SubTotalFontSize", comSubTotalFontSize.SelectedItemData)
        cECR.SetFields("RearJournalFontSize", comRearScreenJournalFontSize.SelectedItemData)
        ' The licence number is only written when licence information has been loaded; otherwise
        ' the field is not set.
        If gblOptions.objLicenceInfo IsNot Nothing Then
            cECR.SetFields("LicenceNo", gblOptions.objLicenceInfo.m_lLicenceNo)
        End If

        Dim cECRRec As New EposDatabase.cECRRec

        ' The ECR record is built from the values just set, before Update, so it reflects the form
        ' even if the update later fails.
        cECR.LoadEcrRec(gblOptions.szAppPath, cECRRec)

        Dim bERVal As Boolean

        ' The update result decides both the return value and whether the follow-up steps run.
        bERVal = cECR.Update()
        ' The table is closed whether or not the update succeeded.
        cECR.Close()

        If bERVal = True Then
            ' The Windows screen saver setting is applied only after a successful update.
            EposDatabase.cUtilities.ScreenSaverEnabled = Me.chkWindowsScreenSaverEnabled.Checked

            Dim icFile As New EposDatabase.cIRCFile
            Dim cTrackingMaster As New EposDatabase.cTrackingMaster
            ' Records the latest TimeLastStored among tracking rows that are neither local
            ' (LocalTrack=0) nor backups (IsBackup=0).
            cECRRec.LastTableStoredTime = cTrackingMaster.MaxTime("TimeLastStored", "LocalTrack=0 AND IsBackup=0")

            cECRRec.PosLinkVersion = gblOptions.szVersionString
            ' The stamped record is saved through the IRC file, passing True, and only when the
            ' update succeeded.
            icFile.SaveEcrRec(cECRRec, True)
        End If

        ' Returns False when Update fails; in that case none of the IRC or screen saver steps
        ' above have run.
        Return bERVal

    End Function

End Class
