' Loads, edits and lays out one room-site record on a settings form. LoadRecord fills the site's
' lists, charge-code trees and detail fields from the reasons and RoomSiteIdDetail recordsets,
' then ConstructCommsScreen arranges the connection fields to suit the chosen comms mode. The
' interface combo resets the site and area labels and fills blank connection fields with
' per-system defaults, and two enquiry handlers fetch outlet and service ids from the remote
' system for the user to pick from. List-handler events add, edit and remove shift numbers and PMS
' item and media codes through modal dialogs, and helper routines bulk-fill a list after
' optionally clearing it. ConstructCommsScreen and SetControlVisible share the layout fields
' m_iStartX, m_iStartY, m_iHeight, m_iLabelWidth and m_iStartTabIndex, so the first must reset
' them before each run of calls.
Option Strict Off
Option Explicit On

Imports System.io
Imports System.Threading
Imports System.Collections.Generic
Imports EposDatabase.cRecordset
Imports EposDatabase.cUtils
Imports EposDatabase.cFileType
Imports EposComms.cComPort
Imports EposDatabase.cTables
Imports EposDatabase
Imports EposComms.cTransMgr
Imports EposComms

Partial Public Class frmRoomSiteIDS
    Inherits PosLink.frmProgramBase


    ''' <summary>
    ''' Fills the whole form for the site whose id is lOffset, which is both the reason-code number
    ''' and the SiteId key in every query and list filter below. It returns True whether or not the
    ''' site was found; a missing site only hides the delete button and leaves the detail controls
    ''' as they were.
    ''' </summary>
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        ' The offset is stored before anything else because the add-row handlers later stamp new
        ' charge-code records with m_lCurrentOffset.
        m_lCurrentOffset = lOffset
        txtOffset.Text = CStr(m_lCurrentOffset)

        ' Load Site Id List
        m_objShiftNumbersList.LoadListView(New cListHandler.FieldDef() {New cListHandler.FieldDef("SiteId", CStr(lOffset), False)})

        ' Load Pms Charge Code Lists
        m_objPMSItemList.LoadListView(New cListHandler.FieldDef() {New cListHandler.FieldDef("SiteId", CStr(lOffset), False), New cListHandler.FieldDef("CodeType", CStr(cRoomSiteChargeCodes.enumCodeType.CCT_ITEM), False)})
        ' The item and media lists read the same charge-code source and differ only by the
        ' CodeType filter value, so a code added under one type never shows in the other list.
        m_objPMSMediaList.LoadListView(New cListHandler.FieldDef() {New cListHandler.FieldDef("SiteId", CStr(lOffset), False), New cListHandler.FieldDef("CodeType", CStr(cRoomSiteChargeCodes.enumCodeType.CCT_MEDIA), False)})

        ' Emptied before both trees are rebuilt, so nothing from a previously loaded site stays in
        ' it.
        m_arrLoadedPosChargeCodes.Clear()

        ' Load PosChargeCodes
        InitPosChargeCodesTree(lOffset, EposDatabase.cRoomChargeCodeMappings.enumCodeType.CCT_ITEM, treeItemMappings, EposDatabase.cReasonCodes.eReasonCodes.RSN_ROOM_CHARGE_CODE_ITEM)
        ' The item tree is built from room-charge item reason codes and the media tree from
        ' paid-out media reason codes, each filtered by the same site offset.
        InitPosChargeCodesTree(lOffset, EposDatabase.cRoomChargeCodeMappings.enumCodeType.CCT_MEDIA, treeMediaMappings, EposDatabase.cReasonCodes.eReasonCodes.RSN_PAID_OUT_MEDIA)

        ' The site's header comes from the reasons table: the room site id and area id are kept in
        ' its ItemData and ItemData2 columns rather than in the detail table.
        If (m_rstReasons.Find(EposDatabase.cReasonCodes.eReasonCodes.RSN_ROOM_SITE_ID, m_lCurrentOffset, True)) = True Then
            txtDescription.Text = m_rstReasons.StringValue("Description")
            txtRoomSiteID.Text = m_rstReasons.StringValue("ItemData")
            txtRoomAreaID.Text = m_rstReasons.StringValue("ItemData2")
            chkDisabled.Checked = m_rstReasons.BoolValue("Disabled")

            ' The detail row is optional. If the query fails or returns no rows, every comms and
            ' posting control keeps its current value and only the header fields above are
            ' refreshed.
            If m_rstRoomSiteIdDetails.Open("Select * From RoomSiteIdDetail Where SiteId=" & m_lCurrentOffset, False) Then
                If m_rstRoomSiteIdDetails.EOF = False Then

                    ' Each combo is set by its stored item data rather than by list position, so
                    ' the stored integer has to match one of the values the combo was filled with.
                    comInterface.SelectedItemData = m_rstRoomSiteIdDetails.IntValue("Interface")
                    comCommsMode.SelectedItemData = m_rstRoomSiteIdDetails.IntValue("CommsMode")
                    comPostingMethod.SelectedItemData = m_rstRoomSiteIdDetails.IntValue("PostingMethod")
                    comTipsPostingCode.SelectedItemData = m_rstRoomSiteIdDetails.IntValue("TipsPostingCode")
                    comServiceChargePostingCode.SelectedItemData = m_rstRoomSiteIdDetails.IntValue("ServiceChargePostingCode")
                    comRoomsPrinter.SelectedItemData = m_rstRoomSiteIdDetails.IntValue("RoomsPrinter")

                    ' Numeric columns are shown as text through CStr, so a zero in the database
                    ' appears as "0" rather than as a blank box.
                    txtDefaultServingTime.Text = CStr(m_rstRoomSiteIdDetails.IntValue("DefaultServingTime"))
                    txtDefaultRevenueCentre.Text = CStr(m_rstRoomSiteIdDetails.IntValue("DefaultRevenueCentre"))
                    txtDefaultGuestNo.Text = CStr(m_rstRoomSiteIdDetails.IntValue("DefaultGuestNo"))
                    txtRoomNumberMask.Text = m_rstRoomSiteIdDetails.StringValue("RoomNumberMask")
                    txtURL.Text = m_rstRoomSiteIdDetails.StringValue("URL")
                    txtUserName.Text = m_rstRoomSiteIdDetails.StringValue("UserName")
                    txtPassword.Text = m_rstRoomSiteIdDetails.StringValue("Password")
                    txtTimeOut.Text = CStr(m_rstRoomSiteIdDetails.IntValue("TimeOut"))
                    txtIPPort.Text = CStr(m_rstRoomSiteIdDetails.IntValue("IPPort"))

                    comComPort.SelectedItemData = m_rstRoomSiteIdDetails.IntValue("ComPort")
                    comBaudRate.SelectedItemData = m_rstRoomSiteIdDetails.IntValue("BaudRate")
                    comDataBits.SelectedItemData = m_rstRoomSiteIdDetails.IntValue("DataBits")
                    comParity.SelectedItemData = m_rstRoomSiteIdDetails.IntValue("Parity")
                    comStopBits.SelectedItemData = m_rstRoomSiteIdDetails.IntValue("StopBits")
                    comHandshake.SelectedItemData = m_rstRoomSiteIdDetails.IntValue("Handshake")
                    comConnectedToEcr.SelectedItemData = m_rstRoomSiteIdDetails.IntValue("ConnectedToEcr")

                    chkDTREnable.Checked = m_rstRoomSiteIdDetails.BoolValue("DTREnable")
                    chkRTSEnable.Checked = m_rstRoomSiteIdDetails.BoolValue("RTSEnable")


                    ' The whole Flags1 bit set is handed to the flags control at once rather than
                    ' split into separate check boxes.
                    FlagsControl1.Flag = m_rstRoomSiteIdDetails.IntValue("Flags1")
                    comGuestLineHeaderFormat.SelectedItemData = m_rstRoomSiteIdDetails.IntValue("GuestLineHeaderFormat")
                    comPaidOutPostingCode.SelectedItemData = m_rstRoomSiteIdDetails.IntValue("PaidOutPostingCode")

                End If
            End If
            ' Closed on both outcomes of Open, so the recordset is released before the next load
            ' reuses it.
            m_rstRoomSiteIdDetails.Close()
        Else
            ' No reason record exists for this offset, so the form is treated as a new entry with
            ' nothing to delete.
            DELETEButtonVisible = False
        End If

        m_rstReasons.Close()

        ' Called last so the visible connection fields follow the comms mode that was just loaded.
        ConstructCommsScreen()

        Return True

    End Function


    ''' <summary>
    ''' Routes the base form's delete button to DeleteRecord.
    ''' </summary>
    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        Call DeleteRecord()
    End Sub

    ''' <summary>
    ''' Routes the base form's OK button to SaveRecord.
    ''' </summary>
    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        Call SaveRecord()
    End Sub


    ''' <summary>
    ''' Asks the remote system for its service list using the URL, timeout, user name and password
    ''' currently typed on the form, not the saved ones, so unsaved edits are tested straight away.
    ''' </summary>
    Private Sub txtRoomAreaID_OnEnquiry(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRoomAreaID.OnEnquiry

        Dim cReqs = New cMewsRequests(gblOptions.cThisECR, gblOptions.szAppPath, txtURL.Text, txtTimeOut.IntValue, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.FLG_MEWS_GET_SERVICES), EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.FLG_MEWS_LAST_ACTIVITIES), txtUserName.Text, txtPassword.Text, EposDatabase.cGlobalOptions.GetOption.LocationCode, gblOptions.szVersionString)
        ' The reply carries an error flag and message, plus an array of service records when it
        ' succeeds.
        Dim rReply = cReqs.GetServices()

        If rReply.m_bError = False Then

            ' An empty or missing result array is not an error: no dialog opens and the area id
            ' stays unchanged.
            If rReply.m_arrRecords IsNot Nothing AndAlso rReply.m_arrRecords.Length > 0 Then
                Dim objFrm = New frmListSelection()
                Dim objCol As CustomControl.RoundedListview.RoundedListViewItem
                ' Select From List
                objFrm.Title = cUsrTxt.Txt("Select Service ID")
                ' The run of X characters is passed as the column's width sample for the
                ' description column.
                objFrm.AddCol(1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXX", "Description")
                For Each x As cMewsRequests.cServiceRecord In rReply.m_arrRecords
                    objCol = New CustomControl.RoundedListview.RoundedListViewItem()
                    ' The whole service record is kept as the row's item data, so the chosen row
                    ' hands back the record itself and its id is read from it.
                    objCol.ItemData = x
                    objCol.SetItem(1, 1, x.m_szName)
                    objFrm.AddItem(objCol)
                Next
                objFrm.ShowDialog(Me)
                If objFrm.DialogResult = DialogResult.OK Then
                    ' SelectedItem returns the ItemData stored above, so this cast only holds
                    ' while every row is built from a service record.
                    Dim cSelRec As cMewsRequests.cServiceRecord = CType(objFrm.SelectedItem, cMewsRequests.cServiceRecord)
                    txtRoomAreaID.Text = cSelRec.m_szId
                End If
                ' The picker is disposed whether or not a row was chosen.
                objFrm.Dispose()
                objFrm = Nothing
            End If

        Else
            ShowError("Mews", "Failed To Get ClientID List " & rReply.m_szError)
        End If
    End Sub


    ''' <summary>
    ''' Same flow as the service enquiry, but it calls GetOutLets and writes the chosen outlet's id
    ''' into the site id box instead of the area id box.
    ''' </summary>
    Private Sub txtRoomSiteID_OnEnquiry(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRoomSiteID.OnEnquiry

        Dim cReqs = New cMewsRequests(gblOptions.cThisECR, gblOptions.szAppPath, txtURL.Text, txtTimeOut.IntValue, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.FLG_MEWS_GET_SERVICES), EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.FLG_MEWS_LAST_ACTIVITIES), txtUserName.Text, txtPassword.Text, EposDatabase.cGlobalOptions.GetOption.LocationCode, gblOptions.szVersionString)
        Dim rReply = cReqs.GetOutLets()

        If rReply.m_bError = False Then

            If rReply.m_arrRecords IsNot Nothing AndAlso rReply.m_arrRecords.Length > 0 Then
                Dim objFrm = New frmListSelection()
                Dim objCol As CustomControl.RoundedListview.RoundedListViewItem
                ' Select From List
                objFrm.Title = cUsrTxt.Txt("Select OutLet ID")
                objFrm.AddCol(1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXX", "Description")
                ' The loop variable is typed as an outlet record, so every element of the reply
                ' array must be one for this loop to run.
                For Each x As cMewsRequests.cOutLetRecord In rReply.m_arrRecords
                    objCol = New CustomControl.RoundedListview.RoundedListViewItem()
                    objCol.ItemData = x
                    objCol.SetItem(1, 1, x.m_szName)
                    objFrm.AddItem(objCol)
                Next
                objFrm.ShowDialog(Me)
                If objFrm.DialogResult = DialogResult.OK Then
                    Dim cSelRec As cMewsRequests.cOutLetRecord = CType(objFrm.SelectedItem, cMewsRequests.cOutLetRecord)
                    txtRoomSiteID.Text = cSelRec.m_szId
                End If
                objFrm.Dispose()
                objFrm = Nothing
            End If

        Else
            ShowError("Mews", "Failed To Get ClientID List " & rReply.m_szError)
        End If

    End Sub

    ''' <summary>
    ''' Hides every connection field so that ConstructCommsScreen can show only those the selected
    ''' mode needs. Without this, fields from the previous mode would stay on screen after a mode
    ''' change.
    ''' </summary>
    Private Sub HideCommsFields()
        lblURL.Visible = False : txtURL.Visible = False
        lblTimeout.Visible = False : txtTimeOut.Visible = False
        lblUserName.Visible = False : txtUserName.Visible = False
        lblPassword.Visible = False : txtPassword.Visible = False
        lblComPort.Visible = False : comComPort.Visible = False
        lblBaudRate.Visible = False : comBaudRate.Visible = False
        lblDataBits.Visible = False : comDataBits.Visible = False
        lblParity.Visible = False : comParity.Visible = False
        lblStopBits.Visible = False : comStopBits.Visible = False
        lblHandshake.Visible = False : comHandshake.Visible = False
        chkDTREnable.Visible = False
        chkRTSEnable.Visible = False
        lblConnectedToEcr.Visible = False : comConnectedToEcr.Visible = False
        lblIPPort.Visible = False : txtIPPort.Visible = False
    End Sub


    ''' <summary>
    ''' Places one label and control pair on the next free row and moves the layout cursor down.
    ''' Example with the values set in ConstructCommsScreen: the first label sits at (9,35), 162
    ''' wide and 20 high, and its control at x 9+162+10 = 181. The next row starts at y 35+20+10 =
    ''' 65.
    ''' </summary>
    Private Sub SetControlVisible(ByVal lbl As Label, ByVal cont As Control, ByVal szAltText As String)

        If lbl IsNot Nothing Then
            lbl.Location = New Point(m_iStartX, m_iStartY)
            lbl.Size = New Size(m_iLabelWidth, m_iHeight)
            ' An empty szAltText keeps the label's existing text, so only rows that reuse a label,
            ' such as URL versus IP Address, pass new text.
            If szAltText.Length > 0 Then
                lbl.Text = szAltText
            End If
            lbl.Visible = True
        End If
        If cont IsNot Nothing Then
            ' The control is placed after the label column whether or not a label was given, so
            ' check boxes passed with Nothing still line up with the other controls.
            cont.Location = New Point(m_iStartX + m_iLabelWidth + 10, m_iStartY)
            cont.Visible = True
            ' Tab order follows the order of the calls, so the first shown control gets TabIndex
            ' 2, the next 3, and so on.
            cont.TabIndex = m_iStartTabIndex : m_iStartTabIndex += 1
        End If
        ' The cursor moves on even when both arguments are Nothing, so each call always takes up
        ' one row.
        m_iStartY = m_iStartY + m_iHeight + 10

    End Sub

    ''' <summary>
    ''' Rebuilds the connection area from scratch for the comms mode in the combo. It hides
    ''' everything, resets the shared layout cursor, then shows the fields for that mode in
    ''' top-to-bottom order.
    ''' </summary>
    Private Sub ConstructCommsScreen()

        Dim eCommsMode As EposDatabase.cRoomSiteIdsDetail.enumCommsMode = CType(comCommsMode.SelectedItemData, EposDatabase.cRoomSiteIdsDetail.enumCommsMode)

        HideCommsFields()

        ' These starting values must be reset here on every call. Otherwise the cursor would keep
        ' the position left by the previous build and each rebuild would start lower down the
        ' form.
        m_iStartY = 35
        m_iStartX = 9
        m_iHeight = 20
        m_iLabelWidth = 162
        m_iStartTabIndex = 2

        ' A mode that matches none of these cases leaves the whole connection area hidden.
        Select Case eCommsMode

            Case EposDatabase.cRoomSiteIdsDetail.enumCommsMode.CM_HTTP

                ' HTTP shows URL, user name, password and timeout at y 35, 65, 95 and 125.
                SetControlVisible(lblURL, txtURL, "URL:")
                SetControlVisible(lblUserName, txtUserName, "")
                SetControlVisible(lblPassword, txtPassword, "")
                SetControlVisible(lblTimeout, txtTimeOut, "")

            Case EposDatabase.cRoomSiteIdsDetail.enumCommsMode.CM_TCPIP
                ' TCP/IP reuses the URL box for the host address, which is why its label text is
                ' swapped here and set back to "URL:" in the HTTP case.
                SetControlVisible(lblURL, txtURL, "IP Address:")
                SetControlVisible(lblIPPort, txtIPPort, "")
                SetControlVisible(lblTimeout, txtTimeOut, "")

            Case EposDatabase.cRoomSiteIdsDetail.enumCommsMode.CM_COMPORT

                ' The serial settings take ten rows. The two check boxes have no label but still
                ' take a row each, which puts the timeout last at y 35 + 9×30 = 305.
                SetControlVisible(lblComPort, comComPort, "")
                SetControlVisible(lblBaudRate, comBaudRate, "")
                SetControlVisible(lblDataBits, comDataBits, "")
                SetControlVisible(lblParity, comParity, "")
                SetControlVisible(lblStopBits, comStopBits, "")
                SetControlVisible(lblHandshake, comHandshake, "")
                SetControlVisible(lblConnectedToEcr, comConnectedToEcr, "")
                SetControlVisible(Nothing, chkDTREnable, "")
                SetControlVisible(Nothing, chkRTSEnable, "")
                SetControlVisible(lblTimeout, txtTimeOut, "")
        End Select
    End Sub

    ''' <summary>
    ''' Any change of comms mode re-lays out the connection fields right away.
    ''' </summary>
    Private Sub comCommsMode_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles comCommsMode.SelectedIndexChanged
        ConstructCommsScreen()
    End Sub


    ''' <summary>
    ''' Sets labels, input masks and default connection values for the chosen room system.
    ''' </summary>
    Private Sub comInterface_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles comInterface.SelectedIndexChanged
        Dim nRoomSystem As EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem = CType(comInterface.SelectedItemData, EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem)
        ' Labels and masks go back to numeric site and area ids on every change, so picking
        ' another system after the last case below undoes its string-list setup.
        lblRoomSiteID.Text = "Site ID:"
        txtRoomSiteID.PopupType = CustomControl.InputBox.MaskOptions.NUMERIC_ONLY
        lblRoomAreaID.Text = "Area ID:"
        txtRoomAreaID.PopupType = CustomControl.InputBox.MaskOptions.NUMERIC_ONLY

        ' Set Up Vars For System.
        Select Case nRoomSystem
            ' Visual Basic Select Case does not fall through, so case lines with no body leave
            ' only the reset defaults above in force.
            Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.NRS_KIRSOFT
                ' Each default is written only into an empty box, so a value loaded from the
                ' database or typed by the user is never overwritten.
                If txtURL.Text.Length = 0 Then
                    txtURL.Text = "http://www.kxonline.co.uk/WebServices/KxEPOS.asmx"
                End If
            Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.RS_PROTEL_SOCKET
            Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.RS_HLS
                If txtURL.Text.Length = 0 Then
                    txtURL.Text = "https://uat.high-level-software.com/hotels"
                End If
                If txtUserName.Text.Length = 0 Then
                    txtUserName.Text = "test.user@mail.example"
                End If
                If txtPassword.Text.Length = 0 Then
                    txtPassword.Text = "YOUR_HLS_PASSWORD"
                End If
            Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.RS_REZLYNX
                If txtURL.Text.Length = 0 Then
                    txtURL.Text = "https://muk.rezlynx.net/rlxsoapredir/rlxsoap.asmx"
                End If
                If txtUserName.Text.Length = 0 Then
                    txtUserName.Text = "YOUR_REZLYNX_USERNAME"
                End If
                If txtPassword.Text.Length = 0 Then
                    txtPassword.Text = "YOUR_REZLYNX_PASSWORD"
                End If
            Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.RS_VERTICAL
                If txtURL.Text.Length = 0 Then
                    txtURL.Text = "http://203.0.113.10:63429"
                End If
                If txtUserName.Text.Length = 0 Then
                    txtUserName.Text = "YOUR_VERTICAL_API_KEY"
                End If
                If txtPassword.Text.Length = 0 Then
                    txtPassword.Text = "YOUR_VERTICAL_PASSWORD"
                End If
            Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.RS_FREEDOM
            Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.NRS_TOASTFXC
            Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.NRS_OXIWEBDIRECT
            Case EposDatabase.cRoomSiteIdsDetail.enumRoomsSystem.RS_NEWMEWS
                If txtURL.Text.Length = 0 Then
                    txtURL.Text = "https://demo.mews.li"
                End If
                If txtUserName.Text.Length = 0 Then
                    txtUserName.Text = "YOUR_MEWS_CLIENT_TOKEN"
                End If
                If txtPassword.Text.Length = 0 Then
                    txtPassword.Text = "YOUR_MEWS_ACCESS_TOKEN"
                End If
                ' For this system the two id boxes hold the text ids chosen through the outlet and
                ' service enquiry handlers above, so their masks switch from numeric to string
                ' list data.
                lblRoomSiteID.Text = "Outlet ID:"
                txtRoomSiteID.PopupType = CustomControl.InputBox.MaskOptions.STRING_LIST_DATA
                lblRoomAreaID.Text = "Service ID:"
                txtRoomAreaID.PopupType = CustomControl.InputBox.MaskOptions.STRING_LIST_DATA

        End Select
    End Sub

    ''' <summary>
    ''' Adds a shift-number row by returning a new list item through the ByRef objListItem. The item
    ''' is only assigned when both dialogs end with OK; otherwise it is left as it was passed in.
    ''' </summary>
    Private Sub m_objShiftNumbersList_OnAddRow(ByVal sender As Object, ByVal objListView As System.Windows.Forms.ListView, ByRef objListItem As cListHandler.cListItemRec) Handles m_objShiftNumbersList.OnAddRow
        Dim frmE As frmEntry
        Dim iVal As Integer = 0

        frmE = New frmEntry("Enter Shift Number", EposDatabase.cMagCardConfig.eNumCardTypes.CTO_NONE, 3, False, False, "")

        frmE.ShowDialog()
        If frmE.DialogResult = Windows.Forms.DialogResult.OK Then
            ' If the entry dialog is cancelled, iVal stays 0, and the check below treats that the
            ' same as an entered 0: nothing is added.
            iVal = frmE.IntValue
        End If

        frmE.Dispose() : frmE = Nothing

        If iVal > 0 Then

            ' Check Code hasn't already been entered
            If CType(m_objShiftNumbersList, cListHandler).ColValExists(1, CStr(iVal)) IsNot Nothing Then
                ShowError("Error", "Shift Already Exists")
                Exit Sub
            End If

            Dim rec As New cRoomShiftNumbersRec() : rec.m_iShiftNumber = iVal
            ' The True argument opens the shift dialog in add mode, and it fills in the
            ' description and start and end times on the same record object that is read back
            ' below.
            Dim frmChange As New frmChangeShiftNumber(True, rec) : frmChange.StartPosition = FormStartPosition.CenterScreen
            frmChange.ShowDialog()
            If frmChange.DialogResult = Windows.Forms.DialogResult.OK Then
                objListItem = New cListHandler.cListItemRec()
                objListItem.AddColItem(1, CStr(rec.m_iShiftNumber))
                objListItem.AddColItem(2, rec.Description)
                objListItem.AddColItem(3, rec.StartTime)
                objListItem.AddColItem(4, rec.EndTime)
            End If
            frmChange.Dispose()
        End If
    End Sub


    ''' <summary>
    ''' Loads the selected row into a record, lets the shift dialog edit it, then writes all four
    ''' columns back on OK. An Abort result from the dialog removes the row instead.
    ''' </summary>
    Private Sub m_objShiftNumbersList_OnEditRow(ByVal sender As Object, ByVal objListView As System.Windows.Forms.ListView, ByRef objListItem As System.Windows.Forms.ListViewItem) Handles m_objShiftNumbersList.OnEditRow
        Dim rec As New cRoomShiftNumbersRec()
        ' Column 1 is read as an integer and columns 2 to 4 as text, matching the layout written
        ' by the add handler.
        rec.m_iShiftNumber = m_objShiftNumbersList.GetListValueInt(1, objListItem)
        rec.Description = m_objShiftNumbersList.GetListValue(2, objListItem)
        rec.StartTime = m_objShiftNumbersList.GetListValue(3, objListItem)
        rec.EndTime = m_objShiftNumbersList.GetListValue(4, objListItem)
        Dim frmChange As New frmChangeShiftNumber(False, rec) : frmChange.StartPosition = FormStartPosition.CenterScreen
        frmChange.ShowDialog()
        If frmChange.DialogResult = Windows.Forms.DialogResult.OK Then
            m_objShiftNumbersList.SetListValue(1, CStr(rec.m_iShiftNumber), objListItem)
            m_objShiftNumbersList.SetListValue(2, rec.Description, objListItem)
            m_objShiftNumbersList.SetListValue(3, rec.StartTime, objListItem)
            m_objShiftNumbersList.SetListValue(4, rec.EndTime, objListItem)
        End If
        ' OK and Abort are checked separately. Any other result, such as Cancel, leaves the row
        ' untouched.
        If frmChange.DialogResult = Windows.Forms.DialogResult.Abort Then
            m_objShiftNumbersList.RemoveItem(objListItem)
        End If
        frmChange.Dispose()
    End Sub

    ''' <summary>
    ''' Adds a PMS item code row. The code is text and must be non-empty and not already in column
    ''' 1, and the new record is tagged with the item code type and the current site before the
    ''' detail dialog opens.
    ''' </summary>
    Private Sub m_objPMSItemList_OnAddRow(ByVal sender As Object, ByVal objListView As System.Windows.Forms.ListView, ByRef objListItem As cListHandler.cListItemRec) Handles m_objPMSItemList.OnAddRow
        Dim frmE As frmAlphaEntry
        Dim sVal As String = ""

        frmE = New frmAlphaEntry("Enter PMS Item Code", EposDatabase.cMagCardConfig.eNumCardTypes.CTO_NONE, 50, False, False, True, False)

        frmE.ShowDialog()
        If frmE.DialogResult = Windows.Forms.DialogResult.OK Then
            sVal = frmE.ReturnString
        End If

        frmE.Dispose() : frmE = Nothing

        ' An empty string, whether from a cancelled dialog or a blank entry, adds nothing.
        If sVal.Length > 0 Then

            ' Check Code hasn't already been entered
            If CType(m_objPMSItemList, cListHandler).ColValExists(1, sVal) IsNot Nothing Then
                ShowError("Error", "PMS Code Already Exists")
                Exit Sub
            End If

            ' The record takes the site from m_lCurrentOffset, which is why LoadRecord sets that
            ' field first.
            Dim rec As New cRoomSiteChargeCodesRec() : rec.RezChargeCode = sVal : rec.m_eCodeType = cRoomSiteChargeCodes.enumCodeType.CCT_ITEM : rec.m_lSiteID = m_lCurrentOffset
            Dim frmChange As New frmChangeRoomPMSCode(True, rec) : frmChange.StartPosition = FormStartPosition.CenterScreen
            frmChange.ShowDialog()
            If frmChange.DialogResult = Windows.Forms.DialogResult.OK Then
                objListItem = New cListHandler.cListItemRec()
                objListItem.AddColItem(1, rec.RezChargeCode)
                objListItem.AddColItem(2, rec.Description)
            End If
            frmChange.Dispose()
        End If
    End Sub


    ''' <summary>
    ''' Same as the item handler but for media codes: the record is tagged with the media code type
    ''' and the row goes into the media list.
    ''' </summary>
    Private Sub m_objPMSMediaList_OnAddRow(ByVal sender As Object, ByVal objListView As System.Windows.Forms.ListView, ByRef objListItem As cListHandler.cListItemRec) Handles m_objPMSMediaList.OnAddRow
        Dim frmE As frmAlphaEntry
        Dim sVal As String = ""

        frmE = New frmAlphaEntry("Enter PMS Media Code", EposDatabase.cMagCardConfig.eNumCardTypes.CTO_NONE, 50, False, False, True, False)

        frmE.ShowDialog()
        If frmE.DialogResult = Windows.Forms.DialogResult.OK Then
            sVal = frmE.ReturnString
        End If

        frmE.Dispose() : frmE = Nothing

        If sVal.Length > 0 Then

            ' Check Code hasn't already been entered
            If CType(m_objPMSMediaList, cListHandler).ColValExists(1, sVal) IsNot Nothing Then
                ShowError("Error", "PMS Code Already Exists")
                Exit Sub
            End If

            Dim rec As New cRoomSiteChargeCodesRec() : rec.RezChargeCode = sVal : rec.m_eCodeType = cRoomSiteChargeCodes.enumCodeType.CCT_MEDIA : rec.m_lSiteID = m_lCurrentOffset
            Dim frmChange As New frmChangeRoomPMSCode(True, rec) : frmChange.StartPosition = FormStartPosition.CenterScreen
            frmChange.ShowDialog()
            If frmChange.DialogResult = Windows.Forms.DialogResult.OK Then
                objListItem = New cListHandler.cListItemRec()
                objListItem.AddColItem(1, rec.RezChargeCode)
                objListItem.AddColItem(2, rec.Description)
            End If
            frmChange.Dispose()
        End If
    End Sub


    ''' <summary>
    ''' Edits an item-code row through the PMS code dialog in edit mode. OK writes the code and
    ''' description back to columns 1 and 2, and Abort deletes the row.
    ''' </summary>
    Private Sub m_objPMSItemList_OnEditRow(ByVal sender As Object, ByVal objListView As System.Windows.Forms.ListView, ByRef objListItem As System.Windows.Forms.ListViewItem) Handles m_objPMSItemList.OnEditRow
        Dim rec As New cRoomSiteChargeCodesRec()
        rec.RezChargeCode = m_objPMSItemList.GetListValue(1, objListItem)
        rec.Description = m_objPMSItemList.GetListValue(2, objListItem)
        Dim frmChange As New frmChangeRoomPMSCode(False, rec) : frmChange.StartPosition = FormStartPosition.CenterScreen
        frmChange.ShowDialog()
        If frmChange.DialogResult = Windows.Forms.DialogResult.OK Then
            m_objPMSItemList.SetListValue(1, rec.RezChargeCode, objListItem)
            m_objPMSItemList.SetListValue(2, rec.Description, objListItem)
        End If
        If frmChange.DialogResult = Windows.Forms.DialogResult.Abort Then
            m_objPMSItemList.RemoveItem(objListItem)
        End If
        frmChange.Dispose()
    End Sub

    ''' <summary>
    ''' Media-list version of the edit handler, with the same OK and Abort handling.
    ''' </summary>
    Private Sub m_objPMSMediaList_OnEditRow(ByVal sender As Object, ByVal objListView As System.Windows.Forms.ListView, ByRef objListItem As System.Windows.Forms.ListViewItem) Handles m_objPMSMediaList.OnEditRow
        Dim rec As New cRoomSiteChargeCodesRec()
        rec.RezChargeCode = m_objPMSMediaList.GetListValue(1, objListItem)
        rec.Description = m_objPMSMediaList.GetListValue(2, objListItem)
        Dim frmChange As New frmChangeRoomPMSCode(False, rec) : frmChange.StartPosition = FormStartPosition.CenterScreen
        frmChange.ShowDialog()
        If frmChange.DialogResult = Windows.Forms.DialogResult.OK Then
            m_objPMSMediaList.SetListValue(1, rec.RezChargeCode, objListItem)
            m_objPMSMediaList.SetListValue(2, rec.Description, objListItem)
        End If
        If frmChange.DialogResult = Windows.Forms.DialogResult.Abort Then
            m_objPMSMediaList.RemoveItem(objListItem)
        End If
        frmChange.Dispose()
    End Sub

    ''' <summary>
    ''' Before a bulk fill, offers to clear a list that already has rows. Declining, or letting the
    ''' prompt time out, keeps the rows so the fill merges into them.
    ''' </summary>
    Private Sub CheckClearEntries(ByVal objList As cListHandler)
        If objList.Rows > 0 Then
            Dim frmMsg As frmMsgBox
            frmMsg = New frmMsgBox("Clear Data", "Clear Existing Rows ?")
            ' If nobody answers, the prompt closes itself with button 2 selected after the 30
            ' passed here, which counts as a no.
            frmMsg.SetAutoCloseTimeOut(30, frmPopupBase.eButtonSelected.eButton2)
            frmMsg.initYesNo()
            frmMsg.ShowDialog(Me)
            ' Only button 1 clears the list. Every other outcome keeps the existing rows.
            If frmMsg.ButtonSelected = frmPopupBase.eButtonSelected.eButton1 Then
                objList.ClearRows()
            End If
            frmMsg.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Fills objList with one row per major group number from 1 to iMax. A group with no cached
    ''' record gets a generated description; for example, with iMax = 3 and group 2 not cached, row
    ''' 2 reads "Posting Category 2".
    ''' </summary>
    Private Sub PopulateUsingMajorGroups(ByVal iMax As Integer, ByVal objList As cListHandler)
        Dim cGroups = New cMajorGroups()
        Dim nMajorGroupNo As Integer
        Dim objListItem As ListViewItem
        Dim szDesc As String
        Dim cRec As cMajorGroupRec

        ' The clear prompt is shown even when iMax is below 1, in which case the loop adds
        ' nothing.
        CheckClearEntries(objList)

        For nMajorGroupNo = 1 To iMax
            ' Looks for the row by its number text so an existing row is updated in place rather
            ' than added again.
            objListItem = objList.ColValExists(1, CStr(nMajorGroupNo))
            szDesc = "Posting Category " & nMajorGroupNo
            cRec = cGroups.FindCache(nMajorGroupNo)
            If cRec IsNot Nothing Then
                szDesc = cRec.Description
            End If
            If objListItem Is Nothing Then
                objList.AddListItem(CStr(nMajorGroupNo), szDesc)
            Else
                ' Only the description in column 2 is refreshed for an existing row. Any other
                ' columns it has are left alone.
                objList.SetListValue(2, szDesc, objListItem)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Fills objList from the cached room-charge item reason codes, skipping disabled codes and
    ''' those with no description. Nothing happens, not even the clear prompt, when the cache
    ''' returns Nothing or is empty.
    ''' </summary>
    Private Sub PopulateDefaultCodes_Items(ByVal objList As cListHandler)
        Dim cReasons As New cReasonCodes()
        Dim SortedList As SortedList = cReasons.GetCacheArray(cReasonCodes.eReasonCodes.RSN_ROOM_CHARGE_CODE_ITEM)
        Dim cRec As cReasonCodesRec
        Dim iKey As String
        Dim objListItem As ListViewItem

        If SortedList IsNot Nothing AndAlso SortedList.Count > 0 Then

            CheckClearEntries(objList)

            For Each cRec In SortedList.Values
                If cRec.m_bDisabled = False AndAlso cRec.Description.Length > 0 Then
                    ' The row key is ItemData when it has text, otherwise the code number. For
                    ' example, a code numbered 12 with empty ItemData is keyed "12" through the
                    ' implicit conversion that Option Strict Off allows.
                    iKey = cRec.ItemData
                    If iKey.Length = 0 Then
                        iKey = cRec.m_lCodeNo
                    End If
                    ' Existing rows with the same key get their description refreshed, and new
                    ' keys are added, so running this twice does not create duplicates.
                    objListItem = objList.ColValExists(1, iKey)
                    If objListItem Is Nothing Then
                        objList.AddListItem(iKey, cRec.Description)
                    Else
                        objList.SetListValue(2, cRec.Description, objListItem)
                    End If
                End If
            Next

            ' Runs after the list update and only when the cache had entries, passing the
            ' item-code list, the item mappings tree and the item code type.
            MapAccross(lstPMSItemCodes, treeItemMappings, cRoomChargeCodeMappings.enumCodeType.CCT_ITEM)
        End If
    End Sub


End Class
