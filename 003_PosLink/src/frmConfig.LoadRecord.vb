' Fills the terminal configuration form from the terminal config record. When no record is found,
' it uses fixed defaults and, on a new install, values from the licence information. LoadRecord
' sets m_lCurrentOffset, m_iExistingTerminalNo (-1 unless a record is found) and m_bAnyConfigFound
' on the form. The OK handler validates the till model, terminal number and VLAN number in turn
' before it calls SaveRecord.
Imports EposDatabase

Partial Public Class frmConfig
    Inherits frmProgramBase

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        ' Paired with the ResumeLayout at the end, so the form lays out once after every control
        ' is set rather than after each one.
        SuspendLayout()
        ' The quarter-screen option is shown only in small-device mode, but its checked state is
        ' still loaded from the record below in either mode.
        If gblOptions.eDeviceMode = enumDeviceMode.eSmallDevice Then
            chkHandHeldQtrScreen.Visible = True
        Else
            chkHandHeldQtrScreen.Visible = False
        End If
        ' Taken from the machine, not from the config record, so it is set in both branches.
        chkWindowsScreenSaverEnabled.Checked = cUtilities.ScreenSaverEnabled

        m_lCurrentOffset = lOffset
        ' Stays -1 unless a config record is found below.
        m_iExistingTerminalNo = -1

        ' Today's date is the default and is replaced by the stored business day when a record
        ' exists.
        txtBusDate.Text = cUtilities.FormatDateString(Date.Now, False, "/")

        Dim rstData As New cTerminalConfig
        If rstData.Find("", True) Then
            m_bAnyConfigFound = True
            m_iExistingTerminalNo = rstData.LongValue("EcrNo")
            txtEcrNo.Text = rstData.LongValue("EcrNo")
            txtDescription.Text = rstData.Fields("EcrDescription")
            txtBusDate.Text = rstData.Fields("BusinessDay")
            comTillModel.SelectedItemData = rstData.Fields("TillModel")
            comRearLCDDisplayType.SelectedItemData = rstData.IntValue("RearLCDDisplayType")
            txtTimeOut.Text = rstData.IntValue("ClerkTimeOut")
            txtSalesModeTimeOut.Text = rstData.IntValue("SalesModeTimeOut")
            txtDefaultFunctionBarPage.Text = rstData.IntValue("DefaultFunctionBarPage")
            txtDefaultPaymentScreenPage.Text = rstData.IntValue("DefaultPaymentScreenPage")

            txtVLan.Text = rstData.Fields("VLanNo")
            chkMasterTerminal.Checked = rstData.Fields("IsMaster")
            comLocation.SelectedItemData = rstData.Fields("Location")
            comReceiptPrinter.SelectedItemData = rstData.Fields("ReceiptPrinter")
            comKeybLevel.SelectedItemData = rstData.Fields("DefaultKeyboardLevel")
            comQSRTopKeyboard.SelectedItemData = rstData.Fields("QSTopKeyboard")
            comQSRBottomKeyboard.SelectedItemData = rstData.Fields("QSBottomKeyboard")
            comSeatAreas.SelectedItemData = rstData.Fields("DefaultSeatArea")
            comPriceLevel.SelectedItemData = rstData.Fields("DefaultPriceLevel")
            comNetwork.SelectedItemData = rstData.Fields("LocalRange")
            comKeyGap.SelectedItemData = rstData.LongValue("KeyGap")

            txtPepperTerminalCode.Text = rstData.StringValue("PepperTerminalCode")


            txtMasterConnectionRetrys.Text = rstData.IntValue("MasterConnectAutoRetrys")
            txtMasterConnectionTimeout.Text = rstData.IntValue("MasterConnectTimeout")
            txtBillManagerTimeOutSec.Text = rstData.IntValue("BillManagerTimeout")
            txtBillManagerEFTReleaseTimeout.Text = rstData.IntValue("BilManagerEFTBillReleaseTimeout")
            ' Caps the shown retry count at 10, e.g. a stored 15 displays "10" and a stored 7
            ' displays "7".
            If rstData.IntValue("BillManagerRetrys") > 10 Then
                txtBillManagerRetrys.Text = "10"
            Else
                txtBillManagerRetrys.Text = rstData.IntValue("BillManagerRetrys")
            End If
            txtBillMgrPortNo.Text = rstData.IntValue("BillManagerPortNo")
            txtLocalAppFileName.Text = rstData.StringValue("LocalApp1")
            txtBillManagerIP.Text = rstData.StringValue("BillManagerIP")
            comFloorPlanSignOn.SelectedItemData = rstData.Fields("DefaultFloorPlan")

            comTablePlanScreenSaverLevel.SelectedItemData = rstData.Fields("ScreenSaverPlanLevel")

            ' Each flag control takes a whole stored Long as its bit set.
            KPFlags.Flag = rstData.LongValue("EnabledPrinters")
            KVFlags.Flag = rstData.LongValue("EnabledKvs")
            Flags1.Flag = rstData.LongValue("Flags1")
            Flags2.Flag = rstData.LongValue("Flags2")
            Flags3.Flag = rstData.LongValue("Flags3")
            comBillManagerEFTMedia.SelectedItemData = rstData.LongValue("BillManagerMediaNo")
            comEFTBillSystem.SelectedItemData = rstData.IntValue("BillManagerEFTSystem")

            comBillManagerCashMedia.SelectedItemData = rstData.LongValue("BillManagerCashMediaNo")
            comBillManagerReceiptPrinter.SelectedItemData = rstData.LongValue("BillManagerPrinterNo")
            comPosMode.SelectedItemData = rstData.LongValue("PosMode")
            comBillManagerClerkType.SelectedItemData = rstData.IntValue("BillManagerClerkType")
            comRoomsSiteID.SelectedItemData = rstData.IntValue("RoomSiteID")
            comDefaultEFTDevice.SelectedItemData = rstData.IntValue("DefaultEFTDevice")
            txtOciusUserID.Text = rstData.Fields("OciusUserID")
            txtOciusUserPin.Text = rstData.Fields("OciusUserPin")
            txtOciusAccountNo.Text = rstData.Fields("OciusAccountNo")
            txtOciusAccountID.Text = rstData.Fields("OciusAccountID")
            txtScreenSaverTimeoutSeconds.Text = rstData.Fields("ScreenSaverStartTime")
            txtKioskTableNo.Text = rstData.IntValue("KioskTableNo")
            comButtonStyle.SelectedItemData = rstData.Fields("ButtonTheme")
            comClerkLogoffAfterSale.SelectedItemData = rstData.Fields("ClerkLogoffAfterSale")
            comCompulsoryTables.SelectedItemData = rstData.Fields("CompulsoryTables")
            comClerkLogonLoadsPlan.SelectedItemData = rstData.Fields("ClerkLogonLoadsTablePlan")
            chkHandHeldQtrScreen.Checked = rstData.Fields("HandHeldQtrScreen")
            comInterface.SelectedItemData = rstData.StringValue("NetWorkInterface")

            chkOverrideGlobalFlagsReceiptSettings.Checked = rstData.BoolValue("OverrideGlobalFlagsReceipt")
            txtHeaderText1.Text = rstData.StringValue("ReceiptHeader1")
            txtHeaderText2.Text = rstData.StringValue("ReceiptHeader2")
            txtHeaderText3.Text = rstData.StringValue("ReceiptHeader3")
            txtHeaderText4.Text = rstData.StringValue("ReceiptHeader4")
            txtHeaderText5.Text = rstData.StringValue("ReceiptHeader5")
            comMainMenuStyle.SelectedItemData = rstData.LongValue("MainMenuKeyboard")

            comScreenSaver.SelectedItemData = rstData.IntValue("ScreenSaver")
            comFontSize.SelectedItemData = rstData.IntValue("FontSize")
            comRearScreenJournalFontSize.SelectedItemData = rstData.IntValue("RearJournalFontSize")
            comJournalFontSize.SelectedItemData = rstData.IntValue("JournalFontSize")
            comheaderFontSize.SelectedItemData = rstData.IntValue("HeaderFontSize")
            comKeyTextFontSize.SelectedItemData = rstData.IntValue("KeyTextFontSize")
            comSubTotalFontSize.SelectedItemData = rstData.IntValue("SubTotalFontSize")
        Else
            ' No record: most combos get 0 or their first item, the network combo gets "Default",
            ' and Flags1 gets a fixed starting value.
            comScreenSaver.SelectedItemData = 0
            comMainMenuStyle.SelectedItemData = 0
            Flags1.Flag = 2556
            comBillManagerEFTMedia.SelectedItemData = 0
            comBillManagerCashMedia.SelectedItemData = 0
            comBillManagerReceiptPrinter.SelectedItemData = 0
            comClerkLogonLoadsPlan.SelectedItemData = 0
            comCompulsoryTables.SelectedItemData = 0
            comClerkLogoffAfterSale.SelectedItemData = 0
            comReceiptPrinter.SelectedItemData = 0
            txtScreenSaverTimeoutSeconds.Text = "0"
            txtKioskTableNo.Text = "0"
            comLocation.SelectFirstItem()
            comNetwork.SelectedItemData = "Default"
            comPosMode.SelectFirstItem()
            comBillManagerClerkType.SelectFirstItem()
            comKeyGap.SelectFirstItem()
            comFontSize.SelectFirstItem()
            comRearScreenJournalFontSize.SelectFirstItem()
            comJournalFontSize.SelectFirstItem()
            comheaderFontSize.SelectFirstItem()
            comKeyTextFontSize.SelectFirstItem()
            comSubTotalFontSize.SelectFirstItem()

            ' Nothing is stored yet, so there is nothing to delete.
            DELETEButtonVisible = False

            ' Licence values are used only on a new install. The terminal number and the
            ' description are filled only when the licence number is positive, e.g. 3 gives "3"
            ' and "Terminal 3". Model, printer, master flag and POS mode are copied whenever
            ' licence info exists.
            If NewInstall Then
                If gblOptions.objLicenceInfo IsNot Nothing Then
                    If gblOptions.objLicenceInfo.TerminalNo > 0 Then
                        txtEcrNo.Text = gblOptions.objLicenceInfo.TerminalNo
                        txtDescription.Text = "Terminal " & gblOptions.objLicenceInfo.TerminalNo
                    End If
                    comTillModel.SelectedItemData = gblOptions.objLicenceInfo.TillModel
                    comReceiptPrinter.SelectedItemData = gblOptions.objLicenceInfo.ReceiptPrinterNo
                    chkMasterTerminal.Checked = gblOptions.objLicenceInfo.IsMaster
                    comPosMode.SelectedItemData = gblOptions.objLicenceInfo.PosMode
                End If
            End If
        End If
        rstData.Close()

        ' Read from gblOptions.cThisECR, not from the record, so it appears whether or not a
        ' config was found.
        txtNextBusDate.Text = "Next Business Date Check: " & gblOptions.cThisECR.NextBusinessDate

        ResumeLayout()

        Return True
    End Function

    ''' <summary>
    ''' Checks run in order and stop at the first failure, which shows a message and sets e.Cancel
    ''' so SaveRecord is not called. Only when every check passes is the record saved.
    ''' </summary>
    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As ProgramOKEventArgs) Handles Me.OnOKPressed
        Dim iTerminalNo As Integer
        Dim iVlanNo As Integer
        Dim eTillModel As cECRRec.eTillModels

        ' Val reads leading digits and gives 0 for text that does not start with a number, e.g.
        ' "12abc" gives 12 and "abc" gives 0, which passes the range checks.
        iTerminalNo = Val(txtEcrNo.Text)
        iVlanNo = Val(txtVLan.Text)

        ' Stays eUnknown when no till model is selected, which the first check rejects.
        eTillModel = cECRRec.eTillModels.eUnknown
        If comTillModel.SelectedItem IsNot Nothing Then
            eTillModel = CType(comTillModel.SelectedItemData, Byte)
        End If
        If eTillModel = cECRRec.eTillModels.eUnknown Then
            Dim frmInfo As New frmMsgBox("Error", "Please Select A Till Model")
            frmInfo.initOK()
            frmInfo.ShowDialog()
            frmInfo.Dispose()
            e.Cancel = True
        ElseIf iTerminalNo > 255 Then
            Dim frmInfo As New frmMsgBox("Error", "Terminal Number Must Be Less Than 255")
            frmInfo.initOK()
            frmInfo.ShowDialog()
            frmInfo.Dispose()
            e.Cancel = True
        ElseIf iTerminalNo > 90 And iTerminalNo < 100 Then
            ' Block 91-99 as these are reserved
            Dim frmInfo As New frmMsgBox("Error", "Till Number not allowed - Numbers 91-99 are reserved")
            frmInfo.initOK()
            frmInfo.ShowDialog()
            frmInfo.Dispose()
            e.Cancel = True
        ElseIf iVlanNo > 255 Then
            Dim frmInfo As New frmMsgBox("Error", "VLAN Number Must Be Less Than 255")
            frmInfo.initOK()
            frmInfo.ShowDialog()
            frmInfo.Dispose()
            e.Cancel = True
        Else
            SaveRecord()
        End If
    End Sub

    Private Sub btnFindVlans_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFindVlans.Click

        ' The selector is given the VLAN text box itself and is disposed once its dialog closes.
        Dim frmV As New frmVLanSelect(txtVLan)
        frmV.ShowDialog(Me)
        frmV.Dispose()

    End Sub

    Private Sub TabPage9_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TabPage9.Click

    End Sub

End Class
