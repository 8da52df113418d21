' Handles UDP packets exchanged between terminals and pushes item availability to outside
' services. HandleUDPPacket is the entry point, reached among other ways from the UDP server's
' DataRecieved event. It first dispatches jobs acted on whichever terminal sent them: terminal
' broadcasts, master takeover, end of day, help calls, clerk log-off and kitchen redirects. Then,
' only for packets from another terminal, it replays stock, clerk, exchange-rate and timed-event
' changes made there. Every change of tracking master goes through ChangeTrackingMaster, and help
' alerts live in an array that is replaced under m_objHandleUDPPacketLock so readers can walk a
' snapshot. CallStockAPI sends one batch of enabled and disabled PLUs to the menu manager, the
' web-orders stock service and the XML senders, in that order.
Option Strict Off
Option Explicit On

Imports System.Xml.XPath
Imports System.Xml.Schema
Imports System.ServiceProcess
Imports System.Reflection.MethodInfo
Imports EposDatabase
Imports CustomControl
Imports System.Text
Imports System.Net

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Pushes one batch of enabled and disabled PLUs to every outside consumer.
    ''' SendMenuManagerPLUStatus runs first and unconditionally. Each non-empty list then goes to
    ''' the web-orders stock service with its own eInuse value, and finally to the XML senders
    ''' through SetXMLPLUSStatus. Both lists carry the same whole-number quantity, and
    ''' bFromStockBuffer appears only in the log lines.
    ''' </summary>
    Private Sub CallStockAPI(ByVal arrEnabledItems As ArrayList, ByVal arrDisabledItems As ArrayList, ByVal bFromEod As Boolean, ByVal bFromStockBuffer As Boolean, ByVal dStockQty As Double)
        SendMenuManagerPLUStatus(arrEnabledItems, arrDisabledItems)
        Dim lStockQty As Int64
        Try
            ' Under Option Strict Off this is an implicit Double-to-Int64 conversion, which rounds
            ' to the nearest whole number with halves going to the even one: 3.7 becomes 4 and 2.5
            ' becomes 2. A value outside the Int64 range, or NaN, raises OverflowException, which
            ' is caught below so the quantity sent becomes 0.
            lStockQty = dStockQty
        Catch ex As Exception
            lStockQty = 0
        End Try


        ' A list that is Nothing or empty skips both the web call and the XML status. The log
        ' records only the first PLU and the count, so a batch of 40 logs one PLU number plus
        ' "PluCount: 40".
        If arrEnabledItems IsNot Nothing AndAlso arrEnabledItems.Count > 0 Then
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.StockAPI, "Set Enabled bFromEod: " & bFromEod & " bFromStockBuffer: " & bFromStockBuffer & " PLU: " & arrEnabledItems(0).ToString & " PluCount: " & arrEnabledItems.Count)
            Dim objSend As New cWebOrdersAPI.cSendPluStock()
            ' Each list gets a new cSendPluStock, and company, location and web-service
            ' credentials are read through cGlobalOptions.GetOption on every call.
            objSend.SendMultiEnabledDisabled(gblOptions.cThisECR, gblOptions.szAppPath, EposDatabase.cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, arrEnabledItems, SoapApis.WebOrdersReference.eInuse.Enabled, gblOptions.InstanceGUID, True, bFromEod, lStockQty)
            ' The XML status is sent only after the web call returns; an exception from
            ' SendMultiEnabledDisabled leaves this method before the XML senders are told.
            SetXMLPLUSStatus(arrEnabledItems, "Enabled")
        End If

        If arrDisabledItems IsNot Nothing AndAlso arrDisabledItems.Count > 0 Then
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.StockAPI, "Set Disabled bFromEod: " & bFromEod & " bFromStockBuffer: " & bFromStockBuffer & " PLU: " & arrDisabledItems(0).ToString & " PluCount: " & arrDisabledItems.Count)
            Dim objSend As New cWebOrdersAPI.cSendPluStock()
            objSend.SendMultiEnabledDisabled(gblOptions.cThisECR, gblOptions.szAppPath, EposDatabase.cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, arrDisabledItems, SoapApis.WebOrdersReference.eInuse.Disabled, gblOptions.InstanceGUID, True, bFromEod, lStockQty)
            SetXMLPLUSStatus(arrDisabledItems, "Disabled")
        End If
    End Sub

    ''' <summary>
    ''' Sends item availability to the menu-manager interface only when it has both a URL and a
    ''' secret configured; otherwise the method does nothing. cMenuManagerRequests builds the
    ''' request synchronously into a cSendRequest, which is then handed to the shared
    ''' m_objMenuManagerSender to be sent.
    ''' </summary>
    Private Sub SendMenuManagerPLUStatus(ByVal arrEnabledItems As ArrayList, ByVal arrDisabledItems As ArrayList)
        Dim objPluInterface As cInterfaces.cMenuManagerInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.MenuManager)

        If objPluInterface.URL.Length > 0 AndAlso objPluInterface.Secret.Length > 0 Then

            ' Empty lists replace Nothing so ItemAvailability always gets two lists. The
            ' parameters are ByVal, so the caller's variables stay Nothing.
            If arrDisabledItems Is Nothing Then
                arrDisabledItems = New ArrayList
            End If
            If arrEnabledItems Is Nothing Then
                arrEnabledItems = New ArrayList
            End If

            ' When both lists are empty there is nothing to report, so no request is built.
            If arrEnabledItems.Count > 0 OrElse arrDisabledItems.Count > 0 Then
                Dim objSender As New cURLSender.cSendRequest
                Dim objCaller As New cMenuManagerRequests(gblOptions.cThisECR, gblOptions.szAppPath, objPluInterface.URL, objPluInterface.Secret, objPluInterface.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)
                objCaller.ItemAvailability(arrEnabledItems, arrDisabledItems, objSender)
                ' The caller is disposed as soon as the request is built; the cSendRequest it
                ' filled outlives it and is what gets queued.
                objCaller.Dispose()
                ' When m_objMenuManagerSender is Nothing, the request built above is not queued
                ' anywhere. The sender's timer is started on demand and is not restarted while
                ' already running; its timeout comes from the interface settings.
                If Not m_objMenuManagerSender Is Nothing Then
                    If Not m_objMenuManagerSender.IsRunning Then
                        m_objMenuManagerSender.StartTimer(gblOptions.szAppPath, gblOptions.szVersionString, gblOptions.cThisECR, objPluInterface.TimeOut, cLog.eLogType.MenuManager, 5, 200)
                    End If
                    m_objMenuManagerSender.AddRequest(objSender)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Announces one status for a list of PLUs to both XML senders as a small document. For items
    ''' 101 and 205 with status "Enabled", the lines are &lt;PluStatus&gt;,
    ''' &lt;Plus&gt;101,205&lt;/Plus&gt;, &lt;Status&gt;Enabled&lt;/Status&gt; and
    ''' &lt;/PluStatus&gt;, each ending in a new line. Every element of arrItems must convert to
    ''' Long, because the loop variable is typed Long.
    ''' </summary>
    Private Sub SetXMLPLUSStatus(ByVal arrItems As ArrayList, ByVal szStatus As String)
        ' An empty list sends nothing at all.
        If arrItems.Count > 0 Then
            Dim szPluList As New StringBuilder("")
            For Each lPLU As Long In arrItems
                If szPluList.Length > 0 Then
                    szPluList.Append(",")
                End If
                szPluList.Append(lPLU.ToString)
            Next
            Dim arrXML As New ArrayList From {"<PluStatus>" & vbNewLine}
            arrXML.Add("  <Plus>" & szPluList.ToString & "</Plus>" & vbNewLine)
            arrXML.Add("  <Status>" & szStatus & "</Status>" & vbNewLine)
            arrXML.Add("</PluStatus>" & vbNewLine)
            ' Each sender is used only when it exists and has a URL, so either one can be switched
            ' off by leaving its URL empty. Both senders get the same list of lines.
            If Not m_objXMLSender_1 Is Nothing Then
                If (m_objXMLSender_1.URL.Length > 0) Then
                    m_objXMLSender_1.Send(arrXML)
                End If
            End If
            If Not m_objXMLSender_2 Is Nothing Then
                If (m_objXMLSender_2.URL.Length > 0) Then
                    m_objXMLSender_2.Send(arrXML)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Makes objNewMasterEcr the tracking master on this terminal. Nothing happens for an ECR
    ''' number of 0 or below, or when that terminal is already the master, so repeated broadcasts
    ''' from the current master are ignored. The IRC file is rewritten before the in-memory
    ''' cTracking.MasterTerminal and the last-master record change. After that, this terminal's own
    ''' IsMaster flag is recomputed, saved through cTerminalConfig and handed to the UDP server.
    ''' </summary>
    Public Sub ChangeTrackingMaster(ByVal objNewMasterEcr As cECRRec, ByVal bWantMessage As Boolean, ByVal bUpdateStatus As Boolean, ByVal bWantConfirmation As Boolean)
        If objNewMasterEcr.EcrNo > 0 AndAlso cTracking.MasterTerminal.EcrNo <> objNewMasterEcr.EcrNo Then
            ' Defaults to the first button, so without bWantConfirmation the switch goes ahead.
            Dim eReply As frmPopupBase.eButtonSelected = frmPopupBase.eButtonSelected.eButton1

            If bWantConfirmation Then
                ' The last argument names Cancel as the default button. Any answer other than the
                ' first button leaves the master unchanged.
                eReply = Me.SafeShowMsgBox(cUsrTxt.Txt("Tracking Master"), cUsrTxt.Txt("A New Tracking Master Has Come OnLine") & vbCrLf & objNewMasterEcr.FormattedDescription & vbCrLf & cUsrTxt.Txt("Switch To This Master Terminal") & " ?", 10, cUsrTxt.Txt("OK"), cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)
            End If

            If eReply = frmPopupBase.eButtonSelected.eButton1 Then
                Dim objIRC As New cIRCFile
                ' Master flags in the IRC file are cleared first. The new master's row is then
                ' looked up by ECR number and overwritten from the incoming record.
                objIRC.ClearAllMasters()
                objIRC.Find(objNewMasterEcr.EcrNo, False)
                objIRC.UpdateFromEcrRec(objNewMasterEcr)
                objIRC.Close()

                cTracking.MasterTerminal.InitFromEcrRec(objNewMasterEcr)
                cLastMaster.UpdateLastMaster(objNewMasterEcr)
                If bUpdateStatus Then
                    UpdateMasterTerminal()
                End If

                ' Without its own ECR record the terminal skips the flag, but UpdateConfig below
                ' still receives gblOptions.cThisECR as it stands.
                If Not gblOptions.cThisECR Is Nothing Then
                    ' Example: a new master 3 sets IsMaster True on terminal 3 and False on
                    ' terminal 5, so a terminal that was master gives up the role here.
                    If objNewMasterEcr.EcrNo = gblOptions.cThisECR.EcrNo Then
                        gblOptions.cThisECR.IsMaster = True
                    Else
                        gblOptions.cThisECR.IsMaster = False
                    End If
                End If
                Dim objTerminalConfig As New cTerminalConfig
                objTerminalConfig.UpdateConfig(gblOptions.cThisECR)
                ' The UDP server holds its own reference to this terminal's record and is given
                ' the current one.
                If Not m_UDPServer Is Nothing Then
                    m_UDPServer.ThisEcr = gblOptions.cThisECR
                End If

                ' The message shows the master as cTracking now holds it, including its IP
                ' address.
                If bWantMessage Then
                    Me.SafeShowMsgBox(cUsrTxt.Txt("Tracking Master"), cUsrTxt.Txt("Tracking Master Terminal Has Changed") & vbCrLf & cUsrTxt.Txt("Tracking Master Is Now") & vbCrLf & cTracking.MasterTerminal.FormattedDescriptionWithIP, 10, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A backup terminal announced that it took over as tracking master. m_objIRCUpdateLock
    ''' serializes this with other holders of that lock. Any exception from decoding or switching
    ''' goes to DoAssert, so packet handling carries on. The switch shows the change message and
    ''' updates the status, but asks for no confirmation.
    ''' </summary>
    Private Sub IRCBackupHasBecomeMaster(ByVal objPacket As EposComms.cUDPDataBuffer2)
        SyncLock m_objIRCUpdateLock
            Try
                Dim objEcr As New cECRRec
                objEcr.DecodePacket(objPacket.DataArray)

                ChangeTrackingMaster(objEcr, True, True, False)

            Catch ex As Exception
                DoAssert(ex)
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Another terminal changed its configuration. Packets this terminal sent itself, and packets
    ''' whose first field is 0 or less, are ignored. The same data is decoded both as an IRC file
    ''' row and as an ECR record. A sender that reports itself as master becomes the tracking master
    ''' only when this terminal knows no master yet (ECR number below 1); the switch is silent but
    ''' updates the status.
    ''' </summary>
    Private Sub IRCBroadCastConfigChange(ByVal objPacket As EposComms.cUDPDataBuffer2)

        If Not gblOptions.cThisECR Is Nothing Then
            If objPacket.FromEcr <> gblOptions.cThisECR.EcrNo Then
                If CInt(objPacket.DataArray(0)) > 0 Then
                    Dim objIRC As New cIRCFile
                    Dim objIncoming As New cECRRec
                    objIRC.DecodePacket(objPacket.DataArray)
                    objIncoming.DecodePacket(objPacket.DataArray)
                    If objIncoming.IsMaster Then
                        If cTracking.MasterTerminal.EcrNo < 1 Then
                            ChangeTrackingMaster(objIncoming, False, True, False)
                        End If
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Puts the two logged-off lines from the rear display settings onto objRearDisplay.
    ''' </summary>
    Public Sub ShowLoggedOffMessage(ByRef objRearDisplay As cRearDisplay)
        With CType(m_rstGlobalSettings.GetInterFace(cGlobalSettings.eGlobalSettingsType.RearDisplaySettings), EposDatabase.cGlobalSettings.cRearDisplaySettings)
            AddDisplayLines(.RearMessage1, .RearMessage2, objRearDisplay)
        End With
    End Sub

    ''' <summary>
    ''' Works like ShowLoggedOffMessage, but with the two terminal-locked lines from the same
    ''' settings.
    ''' </summary>
    Public Sub ShowTerminalLockedMessage(ByRef objRearDisplay As cRearDisplay)
        With CType(m_rstGlobalSettings.GetInterFace(cGlobalSettings.eGlobalSettingsType.RearDisplaySettings), EposDatabase.cGlobalSettings.cRearDisplaySettings)
            AddDisplayLines(.TerminalLockedMessage1, .TerminalLockedMessage2, objRearDisplay)
        End With
    End Sub

    ''' <summary>
    ''' Handles a terminal coming online (BroadCast or BroadcastIPAddress). Field 0 is the sending
    ''' till number; when it cannot be read, the till is taken as 0. That skips the IRC file decode,
    ''' but the ECR record is still decoded. A sender that is master is adopted only when no master
    ''' is known, with no message, no status update and no confirmation.
    ''' </summary>
    Private Sub IRCInit(ByVal objPacket As EposComms.cUDPDataBuffer2)
        Dim iFromTill As Int32
        Try
            iFromTill = CInt(objPacket.DataArray(0))
        Catch ex As Exception
            DoAssert(ex)
            iFromTill = 0
        End Try
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.eIRCMessages, "In IRCInit From Till:  " & iFromTill & " Data = " & objPacket.DataString)

        Dim objIRC As New cIRCFile
        If iFromTill > 0 Then
            objIRC.DecodePacket(objPacket.DataArray)
        End If
        objIRC = Nothing

        Dim objEcr As New cECRRec
        objEcr.DecodePacket(objPacket.DataArray)

        If objEcr.IsMaster Then
            If cTracking.MasterTerminal.EcrNo < 1 Then
                ChangeTrackingMaster(objEcr, False, False, False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Re-reads kitchen redirectors when another terminal sends a redirect job. Field 0 names the
    ''' file and is matched case-insensitively: "KPRedirect" reloads the kitchen printer redirectors
    ''' and "kvredirect" the kitchen video ones. Any other name, or an unreadable field that leaves
    ''' the name empty, does nothing. Packets from this terminal's own IP address are skipped.
    ''' </summary>
    Private Sub RefreshAfterFile(ByVal objPacket As EposComms.cUDPDataBuffer2)
        Dim strReadAfterOption As String = String.Empty
        Try
            strReadAfterOption = objPacket.DataArray(0)
        Catch ex As Exception
            DoAssert(ex)
        End Try

        If objPacket.IPAddress <> gblOptions.cThisECR.IPAddress Then
            Dim option_name = strReadAfterOption.ToLower
            Select Case option_name
                Case "kvredirect"
                    EposDatabase.cKPKVOptions.ReadRedirectors(gblOptions.szAppPath, EposDatabase.cKPKVOptions.ePrinterRecType.Kitchen_Video)
                Case "kpredirect"
                    EposDatabase.cKPKVOptions.ReadRedirectors(gblOptions.szAppPath, EposDatabase.cKPKVOptions.ePrinterRecType.Kitchen_Printer)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Runs the end of day for a date sent by another terminal and answers on a UDP session back to
    ''' objEndPoint. The data must have exactly three fields to build a date. Otherwise dt keeps
    ''' Date's default value in year 1, fails the above-1900 check, and the reply is an error.
    ''' Example: two fields give the reply "0", a line feed, then "Date Error". A run returning code
    ''' 0 replies "1" and a line feed. Both replies use job code SetDisabledResult.
    ''' </summary>
    Private Sub HandleEODRequest(ByVal objPacket As EposComms.cUDPDataBuffer2, ByRef objTrans As cTransaction, ByVal objEndPoint As IPEndPoint, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearDisplay As cRearDisplay, ByVal objThisECR As cECRRec)
        'Run the EOD at the date passed
        Dim objKeyresult As KEYRETURN_STRUCT
        Dim dt As Date
        If objPacket.dataarray.length = 3 Then
            dt = cUtilities.MakeDate(CInt(objPacket.dataarray(0)), CInt(objPacket.dataarray(1)), CInt(objPacket.dataarray(2)))
        End If
        ' The session is opened before the end of day runs and closed after the reply, so it spans
        ' the whole run.
        Dim objSession As New EposComms.cUDPSession(gblOptions.szAppPath, objEndPoint, gblOptions.cThisECR)
        If dt.Year > 1900 Then
            objKeyresult = DoEndOfDayProc(Nothing, objTrans, False, dt, True, objCurrentClerk, objKeyEventArgs, True, False, objRearDisplay, GetCurrentSession, objThisECR)
        Else
            objKeyresult.iRetCode = EngineEnums.eNumRetCode.ResultError
            objKeyresult.szText = "Date Error"
        End If

        If objKeyresult.iRetCode = 0 Then
            objSession.SendReply(EposComms.cUDPSender.eIRCJobTypes.SetDisabledResult, "1" & vbLf)
        Else
            objSession.SendReply(EposComms.cUDPSender.eIRCJobTypes.SetDisabledResult, "0" & vbLf & objKeyresult.szText)
        End If
        objSession.Close()
    End Sub

    ''' <summary>
    ''' Applies a kiosk order update decoded from the packet's data string. Status 6 cancels the
    ''' order through cKioskOrders. When that returns a transaction without error, the transaction
    ''' is voided under the clerk cached as 999999998, and each voided item goes through the before
    ''' and after error-correct steps as a minus correction. Afterwards, if the kiosk orders screen
    ''' is the current container, its BreakWait flag is set.
    ''' </summary>
    Private Sub HandleKioskOrderUpdated(ByRef objPacket As EposComms.cUDPDataBuffer2)
        Dim objUpdateKioskOrder As New EposComms.cTCPServer2.KioskOrderUpdatedEventArgs(0, "", "", 0)
        objUpdateKioskOrder.Decode(objPacket.DataString)
        If Not gblOptions.cThisECR Is Nothing Then
            If objUpdateKioskOrder.FromECR <> gblOptions.cThisECR.EcrNo Then 'Only update this ECR
                If objUpdateKioskOrder.Status = 6 Then
                    Dim objCancel As cKioskOrders.cSetOrderStatusResult = New cKioskOrders().CancelOrder(gblOptions.szAppPath, objUpdateKioskOrder.KioskOrderRef, objUpdateKioskOrder.KioskID)
                    Dim objPOS As cClerkRec = New cClerk().FindCache(999999998)
                    Dim objPosLinkKeyEventArgs As New PosLinkKeyEventArgs
                    If Not objCancel.m_objTransaction Is Nothing AndAlso objCancel.m_bError = False Then
                        Dim arrTransItems As ArrayList = objCancel.m_objTransaction.VOIDTransaction(gblOptions.szAppPath, cLog.eLogType.eKioskOrders, Nothing, String.Empty, objPOS, gblOptions.cThisECR, Nothing, Nothing, Nothing, Nothing, 0, 0)
                        If Not arrTransItems Is Nothing Then
                            For Each objItem As cTransItem In arrTransItems
                                If Not objItem Is Nothing Then
                                    Me.OnBeforeErrorCorrectItem(gblOptions.cThisECR, Nothing, objItem, cTransItem.eCorrectionType.eMinus, objPOS, objPosLinkKeyEventArgs, objCancel.m_objTransaction, Nothing, True, Nothing, Nothing, Nothing, True)
                                    Me.OnAfterErrorCorrectItem(Nothing, objItem, cTransItem.eCorrectionType.eMinus, True, False, False, objCancel.m_objTransaction, False, objPOS, objPosLinkKeyEventArgs, Nothing, True, False, False, Nothing, gblOptions.cThisECR, Nothing, Nothing, Nothing, Nothing, True, 0, False, False)
                                End If
                            Next
                        End If
                    End If
                End If

                Try
                    ' A failed cast to frmKioskOrders is swallowed by the inner Try. Anything else
                    ' thrown here, such as m_objCurrentSplitBill being Nothing, goes to DoAssert
                    ' under the kiosk log type.
                    If Me.m_objCurrentSplitBill.m_eMode = EngineEnums.eContainterForm.eShowKioskOrders Then
                        If Not m_objCurrentSplitBillForm Is Nothing Then
                            Try
                                CType(m_objCurrentSplitBillForm, frmKioskOrders).BreakWait = True
                            Catch ex As Exception

                            End Try

                        End If
                    End If
                Catch ex As Exception
                    cUtilities.DoAssert(ex, cLog.eLogType.eKioskOrders, gblOptions.szAppPath, "Ex ProcessOrdersProc HandleKioskUpdate")
                End Try
            End If
        End If
    End Sub



    ''' <summary>
    ''' Passes a decoded track update to m_objILinkServer; without that server the packet is
    ''' ignored.
    ''' </summary>
    Private Sub HandleTrackUpdated(ByRef objPacket As EposComms.cUDPDataBuffer2)
        If Not m_objILinkServer Is Nothing Then
            Dim objTrackUpdated As New EposComms.cTCPServer2.TrackUpdatedEventArgs(0, "", EposComms.cTCPServer2.IRCJobTypes.ProfileUpdated)
            objTrackUpdated.Decode(objPacket.DataString)
            m_objILinkServer.TrackChanged(objTrackUpdated)
        End If
    End Sub

    ''' <summary>
    ''' Runs a simulated sale on the UI thread. When called from another thread, it marshals itself
    ''' through the base form's Invoke with the packet in an object array, then copies the array's
    ''' element back into the ByRef parameter. On the UI thread it may sign a clerk on, sells PLUs
    ''' with SellOneOfEachPLU (at most 20), opens the payment screen and pays the total in the cash
    ''' media.
    ''' </summary>
    Private Sub HandleSimTrans(ByRef objPacket As EposComms.cUDPDataBuffer2)
        If Me.InvokeRequired Then
            Dim objParmaeters() As Object = {objPacket}
            Try
                Me.m_ObjBaseForm.Invoke(Me.InvokeHandleSimTrans, objParmaeters)
            Catch ex As Exception
                DoAssert(ex)
            End Try
            objPacket = objParmaeters(0)
        Else
            If Not objPacket Is Nothing Then
                Dim args As New PosLinkKeyEventArgs
                ' Clerk "1" is signed on only when there is neither an open transaction nor a
                ' clerk; a clerk already signed on is used as is.
                If gblOptions.objCurrentTransaction Is Nothing AndAlso gblOptions.objCurrentClerk.ClerkID < 1 Then
                    LogonLogoff(m_ObjJournal, "1", cClerkRec.eLogonType.eLogon, False, True, False, True, True, m_objRearForm, False, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, gblOptions.objCurrentClerk, gblOptions.objCurrentTransaction, "HandleSimTrans", gblOptions.cThisECR, False)
                End If
                ' This is checked again after the log-on attempt, so a failed log-on ends the
                ' simulated sale here.
                If gblOptions.objCurrentClerk.ClerkID > 0 Then
                    SellOneOfEachPLU(m_ObjJournal, Nothing, gblOptions.objCurrentTransaction, args, m_objRearForm, gblOptions.objCurrentClerk, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, 20, True)
                    ' Totals are taken right after the sales and before PrepareSubTotal; the cash
                    ' tender below pays their m_dTotalToPay.
                    Dim objTotals = gblOptions.objCurrentTransaction.GetTotals(True)
                    ShowPaymentScreen(gblOptions.objCurrentTransaction)
                    Dim objMediaRec = New cMedia().FindMediaType(cMediaRec.eNumMediaTypes.eCash)
                    ' With no cash media configured, the sale is left on the payment screen
                    ' unpaid.
                    If Not objMediaRec Is Nothing Then
                        PrepareSubTotal(m_ObjJournal, gblOptions.szAppPath, False, gblOptions.objCurrentTransaction, gblOptions.objCurrentClerk, gblOptions.objSalesBroadcast, m_objRearForm, gblOptions.objRearDisplay, gblOptions.objCCTVDevice, gblOptions.cThisECR, args, False, False, True, False, cLog.eLogType.eGeneral)
                        MEDIA_KeyAction(m_ObjJournal, gblOptions.objCurrentTransaction, objMediaRec.m_lMediaNo, True, Nothing, "", cKeyboardWedge.ReaderTypes.none, CDbl(objTotals.m_dTotalToPay), objMediaRec, False, False, gblOptions.objClerkSecurity, True, gblOptions.objCurrentClerk, args, m_objRearForm, False, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.DCWEB, "", gblOptions.cThisECR)
                    End If

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets a table's disabled state from comma-separated data: table reference, section ID, then
    ''' the disabled flag. Missing fields keep their defaults (0, 0, False) and extra fields are
    ''' ignored. So "12,3" passes False for table 12 in section 3, while "12,3,1" passes whatever
    ''' cUtilities.StringToBool makes of "1". The current TablePlanMode is passed along.
    ''' </summary>
    Private Sub HandleSetTableEnabledDisabled(ByRef objPacket As EposComms.cUDPDataBuffer2)
        If Not objPacket Is Nothing Then
            If Not m_objTablePlan Is Nothing Then
                Dim lTableReference As Int64
                Dim lSectionID As Int64
                Dim bDisabled As Boolean
                Dim szParts() As String = objPacket.DataString.Split(",")
                For i As Integer = 0 To szParts.Length - 1
                    Select Case i
                        Case 0
                            lTableReference = cUtilities.StringToLong(szParts(i))
                        Case 1
                            lSectionID = cUtilities.StringToLong(szParts(i))
                        Case 2
                            bDisabled = cUtilities.StringToBool(szParts(i))
                    End Select
                Next

                If Not m_objTablePlan Is Nothing Then
                    m_objTablePlan.SetDisabled(lTableReference, lSectionID, bDisabled, TablePlanMode)
                End If

            End If
        End If
    End Sub



    ''' <summary>
    ''' A terminal's reply to a job this terminal sent over UDP is handled as any other packet.
    ''' </summary>
    Private Sub m_UDPServer_DataRecieved(ByVal sender As Object, ByVal e As EposComms.cUDPSender.UDPSenderEventArgs) Handles m_UDPServer.DataRecieved
        If e Is Nothing OrElse e.Packet Is Nothing Then Exit Sub
        ' Packets from the UDP server are handled against the global current transaction.
        HandleUDPPacket(gblOptions.objCurrentTransaction, e.Packet, e.RemoteEndPoint)
    End Sub

    ''' <summary>
    ''' Acts on a packet from another terminal by its job: a terminal coming online or changing its
    ''' configuration, a backup taking over as tracking master, a request to run the end of day, a
    ''' new table wait time, and what the other terminals' functions send: help calls, items
    ''' disabled or enabled, stock quantities, clerk settings and log-off, exchange rates, timed
    ''' events, kitchen redirects and stock-link updates. Other jobs are logged.
    ''' </summary>
    Public Sub HandleUDPPacket(ByRef objTrans As cTransaction, ByVal objPacket As EposComms.cUDPDataBuffer2, ByVal objEndPoint As IPEndPoint)
        If objPacket Is Nothing Then Exit Sub
        ' Every packet is logged with its job, sender and raw data before either dispatch stage.
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.eIRCMessages, "HandleUDPPacket Job: " & objPacket.JobCode.ToString & " From: " & objPacket.FromEcr & " Data: " & objPacket.DataString)

        ' First stage: these jobs are acted on whichever terminal sent them, this one included;
        ' each handler applies its own checks on the sender.
        Select Case objPacket.JobCode
            Case EposComms.cUDPSender.eIRCJobTypes.BroadCast, EposComms.cUDPSender.eIRCJobTypes.BroadcastIPAddress
                IRCInit(objPacket)
            Case EposComms.cUDPSender.eIRCJobTypes.eSetECRConfig
                IRCBroadCastConfigChange(objPacket)
            Case EposComms.cUDPSender.eIRCJobTypes.OLIR
                IRCBackupHasBecomeMaster(objPacket)
            Case EposComms.cUDPSender.eIRCJobTypes.eRunEOD
                HandleEODRequest(objPacket, objTrans, objEndPoint, gblOptions.objCurrentClerk, New PosLinkKeyEventArgs, gblOptions.objRearDisplay, gblOptions.cThisECR)
            Case EposComms.cUDPSender.eIRCJobTypes.eTableWaitTime
                ' The wait time in minutes is stored through cControl.UpDateNextNo. The table-plan
                ' key's right text is refreshed only when the key exists and is visible, and it is
                ' cleared when FormattedTableWaitTime is empty.
                Dim lMinutes As Long = cUtilities.StringToLong(objPacket.DataString)
                Call New cControl().UpDateNextNo(cControl.ControlTypes.eTableWaitTime, lMinutes)
                If m_objTablePlanKey IsNot Nothing AndAlso m_objTablePlanKey.Visible Then
                    m_objTablePlanKey.RightText = If(FormattedTableWaitTime.Length > 0, cUsrTxt.Txt("Current Wait Time") & ": " & FormattedTableWaitTime, String.Empty)
                End If
            Case EposComms.cUDPSender.eIRCJobTypes.eHelpCall
                HandleHelpCall(objPacket)
            Case EposComms.cUDPSender.eIRCJobTypes.eHelpCallAnswered, EposComms.cUDPSender.eIRCJobTypes.eHelpCallCancel
                HandleHelpCallEnd(objPacket)
            Case EposComms.cUDPSender.eIRCJobTypes.ClerkLogoff
                HandleRemoteClerkLogoff(objPacket, objEndPoint)
            Case EposComms.cUDPSender.eIRCJobTypes.SendKioskRedirect
                RefreshAfterFile(objPacket)
        End Select

        ' The jobs below repeat on this terminal what the sending terminal has already done.
        If gblOptions.cThisECR Is Nothing OrElse objPacket.FromEcr = gblOptions.cThisECR.EcrNo Then Exit Sub
        ' Second stage: reached only when this terminal's own record is known and the packet came
        ' from another terminal.
        Select Case objPacket.JobCode
            Case EposComms.cUDPSender.eIRCJobTypes.DisableEnableItem, EposComms.cUDPSender.eIRCJobTypes.ePluDisabled, EposComms.cUDPSender.eIRCJobTypes.ExternalStockURL
                ' Mode, offset and count-down type (a PLU when none is given).
                Dim arrData() As String = objPacket.DataArray
                ' Field 0 is indexed directly and must exist, while fields 1 and 2 fall back to
                ' empty through DataField.
                EnableDisableItemProc(CType(cUtilities.StringToInt(DataField(arrData, 2)), cPluStockRec.eNumCountDownType), cUtilities.StringToLong(DataField(arrData, 1)),
                                      CType(cUtilities.StringToInt(arrData(0)), EngineEnums.EnumPluSelectMode), False, "HandleUDPPacket")
            Case EposComms.cUDPSender.eIRCJobTypes.SetPluStockQty, EposComms.cUDPSender.eIRCJobTypes.eSetCountDownStockQty, EposComms.cUDPSender.eIRCJobTypes.PluStockUpdate
                HandlePluStockData(objPacket)
            Case EposComms.cUDPSender.eIRCJobTypes.eSetClerkSettings, EposComms.cUDPSender.eIRCJobTypes.SetClerkPin, EposComms.cUDPSender.eIRCJobTypes.PassClerkDevice
                HandleClerkSettings(objPacket)
            Case EposComms.cUDPSender.eIRCJobTypes.eMediaExchRate
                HandleMediaExchRate(objPacket)
            Case EposComms.cUDPSender.eIRCJobTypes.eToggleTimedEvent
                ' Event number, type, then the business day it was changed on.
                Dim arrData() As String = objPacket.DataArray
                Dim objEventTable As New cTimedEvent
                ' Field 0 is the event number; an event not found in the cache is ignored.
                Dim objEvent As cTimedEventRec = objEventTable.FindCache(cUtilities.StringToLong(arrData(0)))
                If objEvent IsNot Nothing Then
                    ' A type of 0 clears DisableOnBusDay. Any other type sets it from fields 2 to
                    ' 4, read as whole numbers. In both cases the record is then saved.
                    If cUtilities.StringToInt(DataField(arrData, 1)) = 0 Then
                        objEvent.DisableOnBusDay = Nothing
                    Else
                        objEvent.DisableOnBusDay = cUtilities.MakeDate(cUtilities.StringToInt(DataField(arrData, 2)), cUtilities.StringToInt(DataField(arrData, 3)), cUtilities.StringToInt(DataField(arrData, 4)))
                    End If
                    objEventTable.Save(objEvent)
                End If
            Case EposComms.cUDPSender.eIRCJobTypes.eGetStockLinkUpdatesNow
                ' The field doubles as a guard: while a check is running, a new request is
                ' ignored. The Finally disposes the form and clears the field even when
                ' CheckForUpdates throws, so the next request can run.
                If m_objGetStockLinkUpdates Is Nothing Then
                    m_objGetStockLinkUpdates = New frmGetStockLinkUpdates()
                    Try
                        m_objGetStockLinkUpdates.CheckForUpdates(False, Nothing)
                    Finally
                        m_objGetStockLinkUpdates.Dispose()
                        m_objGetStockLinkUpdates = Nothing
                    End Try
                End If
        End Select
    End Sub

    ''' <summary>Field iIndex of a packet's data, empty when the packet holds fewer.</summary>
    Private Shared Function DataField(ByVal arrData() As String, ByVal iIndex As Integer) As String
        ' Example: with arrData {"4","7"}, index 1 gives "7" and index 5 gives the empty string,
        ' which the cUtilities conversion helpers then read.
        If arrData Is Nothing OrElse iIndex >= arrData.Length Then Return String.Empty
        Return arrData(iIndex)
    End Function

    ''' <summary>
    ''' Another terminal asks for help (SendUDPHelpCall): its alert is shown here until it is
    ''' answered or cancelled. The calling terminal shows it only when it asked to be included.
    ''' </summary>
    Private Sub HandleHelpCall(ByVal objPacket As EposComms.cUDPDataBuffer2)
        Dim arrData() As String = objPacket.DataArray
        If gblOptions.cThisECR IsNot Nothing AndAlso objPacket.FromEcr = gblOptions.cThisECR.EcrNo AndAlso Not cUtilities.StringToBool(DataField(arrData, 4)) Then Exit Sub
        Dim objAlert As New cHelpAlert(m_ObjBaseForm, arrData(0), objPacket.FromEcr, DataField(arrData, 1), cIRCFile.FindTerminal(objPacket.FromEcr, gblOptions.cThisECR),
                                       objPacket.IPAddress, cUtilities.StringToBool(DataField(arrData, 3)), DataField(arrData, 2), Me)
        ' The alert list is rebuilt rather than changed in place: inactive alerts are dropped, the
        ' new one is appended and a new array is stored, all under m_objHandleUDPPacketLock.
        ' HandleHelpCallEnd copies the reference under the same lock and walks it outside, so it
        ' always sees a whole array. Example: active A and closed B plus new C leave {A, C}.
        SyncLock m_objHandleUDPPacketLock
            Dim arrAlerts As New List(Of cHelpAlert)
            If m_objHelpAlerts IsNot Nothing Then arrAlerts.AddRange(m_objHelpAlerts.Where(Function(o) o.Active))
            arrAlerts.Add(objAlert)
            m_objHelpAlerts = arrAlerts.ToArray()
        End SyncLock
        ' The alert is shown after the lock is released, so displaying it does not hold the lock
        ' that other packet handlers take.
        objAlert.ShowAlert()
    End Sub

    ''' <summary>
    ''' A help call was answered or cancelled (its GUID): the alerts still showing it close, and
    ''' the terminal that called hears that it was answered.
    ''' </summary>
    Private Sub HandleHelpCallEnd(ByVal objPacket As EposComms.cUDPDataBuffer2)
        ' Field 0 is the GUID of the call that ended. Only an answer, not a cancel, acknowledges
        ' this terminal's own pending call m_objHelpCall, and only when its session GUID matches;
        ' the sender's ECR number is passed to SetAck.
        Dim szGUID As String = objPacket.DataArray(0)
        If objPacket.JobCode = EposComms.cUDPSender.eIRCJobTypes.eHelpCallAnswered AndAlso m_objHelpCall IsNot Nothing AndAlso m_objHelpCall.SessionGUID = szGUID Then
            m_objHelpCall.SetAck(objPacket.FromEcr, String.Empty)
        End If
        Dim arrAlerts() As cHelpAlert
        SyncLock m_objHandleUDPPacketLock
            arrAlerts = m_objHelpAlerts
        End SyncLock
        ' If no alert has ever been stored, there is nothing to close.
        If arrAlerts Is Nothing Then Exit Sub
        For Each objAlert As cHelpAlert In arrAlerts
            ' Both answered and cancelled jobs close matching alerts the same way; alerts already
            ' inactive are left alone.
            If objAlert.Active AndAlso objAlert.GUID = szGUID Then objAlert.CloseAlert()
        Next
    End Sub

    ''' <summary>
    ''' A terminal that needs a clerk's track asks this one to log that clerk off
    ''' (RemoteLogoffClerk, the clerk's number as data); the answer tells it to carry on.
    ''' </summary>
    Private Sub HandleRemoteClerkLogoff(ByVal objPacket As EposComms.cUDPDataBuffer2, ByVal objEndPoint As IPEndPoint)
        ' The clerk signed on here is logged off only when the numbers match; a clerk number of 0
        ' or below never matches.
        If gblOptions.objCurrentClerk IsNot Nothing AndAlso gblOptions.objCurrentClerk.ClerkID > 0 AndAlso gblOptions.objCurrentClerk.ClerkID = cUtilities.StringToLong(objPacket.DataString) Then
            LogonLogoff(m_ObjJournal, String.Empty, cClerkRec.eLogonType.eLogoff, False, False, True, True, True, m_objRearForm, True, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast,
                        gblOptions.objCCTVDevice, gblOptions.objCurrentClerk, gblOptions.objCurrentTransaction, "HandleRemoteClerkLogoff", gblOptions.cThisECR, False)
        End If
        ' The reply echoes the clerk number back to the sender whether or not a log-off happened
        ' here, so the asking terminal gets an answer in both cases.
        Dim objSession As New EposComms.cUDPSession(gblOptions.szAppPath, objEndPoint, gblOptions.cThisECR)
        objSession.SendReply(EposComms.cUDPSender.eIRCJobTypes.ClerkLogoff, objPacket.DataString)
        objSession.Close()
    End Sub

    ''' <summary>
    ''' A stock record set or deducted on another terminal (cUDPSender.FormatSetPLUStockData):
    ''' a quantity set is stored and shown on the keys, and the item enabled or disabled as the
    ''' sender decided; a sale's deduction (PluStockUpdate) is deducted here as well, without being
    ''' sent on again.
    ''' </summary>
    Private Sub HandlePluStockData(ByVal objPacket As EposComms.cUDPDataBuffer2)
        ' Fields used: 1 offset, 2 and 5 quantities, 3 and 4 flags, 6 count-down type, 7 to 12 the
        ' six parts passed to MakeDate, 14 the advanced-system flag, 19 the keyboard change.
        ' Missing fields read as empty.
        Dim arrData() As String = objPacket.DataArray
        Dim eType As cPluStockRec.eNumCountDownType = CType(cUtilities.StringToInt(DataField(arrData, 6)), cPluStockRec.eNumCountDownType)
        Dim lOffset As Long = cUtilities.StringToLong(DataField(arrData, 1))
        Dim dtDate As Date = cUtilities.MakeDate(cUtilities.StringToInt(DataField(arrData, 7)), cUtilities.StringToInt(DataField(arrData, 8)), cUtilities.StringToInt(DataField(arrData, 9)),
                                                 cUtilities.StringToInt(DataField(arrData, 10)), cUtilities.StringToInt(DataField(arrData, 11)), cUtilities.StringToInt(DataField(arrData, 12)))
        Dim eKeyboardChange As CustomControl.KeyboardControl.eItemChange = CType(cUtilities.StringToInt(DataField(arrData, 19)), CustomControl.KeyboardControl.eItemChange)

        If objPacket.JobCode = EposComms.cUDPSender.eIRCJobTypes.PluStockUpdate Then
            ' Example: with the advanced flag set and field 5 = 12, a quantity of 12 is passed;
            ' with it clear and field 2 = 1, a quantity of 1 is passed.
            Dim bAdvancedSystem As Boolean = cUtilities.StringToBool(DataField(arrData, 14))
            ' The advanced system takes the sender's balance as it stands; otherwise the sale's
            ' quantity is deducted from this terminal's own count.
            Dim dQty As Double = cUtilities.StringToDouble(DataField(arrData, If(bAdvancedSystem, 5, 2)))
            ' The deduction runs on a cDeductThread, with DeductThread_OnComplete attached before
            ' it starts. This method does not wait for it and skips the record update below.
            Dim objThread As New cDeductThread(eType, lOffset, dQty, dtDate, gblOptions.szAppPath, lOffset)
            AddHandler objThread.OnComplete, AddressOf DeductThread_OnComplete
            objThread.StartProcess(gblOptions.cThisECR, True, False, False, dQty, "HandleUDPPacket", False, False, bAdvancedSystem, bAdvancedSystem, False, 0.0,
                                   cPluStockQtyBalance.cEngine.cBalanceRec.eNotifyApiState.None, False, eKeyboardChange)
            Exit Sub
        End If

        ' Quantity-set path: the stock record is rebuilt from the packet, pushed to the keyboard
        ' keys, then written through cPluStock before the item's enabled state is applied.
        Dim objPluStockRec As New cPluStockRec
        objPluStockRec.m_lOffset = lOffset
        objPluStockRec.m_eType = eType
        objPluStockRec.m_bEnablePluCountdown = cUtilities.StringToBool(DataField(arrData, 3))
        objPluStockRec.m_bPhohibitSaleBelowZero = cUtilities.StringToBool(DataField(arrData, 4))
        objPluStockRec.PluCountDownQty = cUtilities.StringToDouble(DataField(arrData, 5))
        objPluStockRec.SetDate(dtDate)
        SetKeyboardStockQtys(gblOptions.szAppPath, cLog.eLogType.PLUCountDown, objPluStockRec, True)
        Dim objPluStock As New cPluStock
        objPluStock.UpdateRec(objPluStockRec)
        objPluStock.Close()
        ' Only Enabled and Disabled trigger EnableDisableItemProc; any other keyboard change value
        ' leaves the item's state as it is.
        Select Case eKeyboardChange
            Case CustomControl.KeyboardControl.eItemChange.Enabled
                EnableDisableItemProc(eType, lOffset, EngineEnums.EnumPluSelectMode.EnableItem, False, "HandleUDPPacket")
            Case CustomControl.KeyboardControl.eItemChange.Disabled
                EnableDisableItemProc(eType, lOffset, EngineEnums.EnumPluSelectMode.DisableItem, False, "HandleUDPPacket")
        End Select
    End Sub

    ''' <summary>
    ''' A clerk's settings, sign-on code or device code changed on another terminal
    ''' (FormatSetClerkSettings, FormatIRCSetClerkDeviceData): the clerk's row here takes them,
    ''' and the clerk signed on here takes them at once. A code given away to another clerk comes
    ''' empty with the settings -1, which leave the settings as they are.
    ''' </summary>
    Private Sub HandleClerkSettings(ByVal objPacket As EposComms.cUDPDataBuffer2)
        ' Field 0 is indexed directly and must exist. An unknown clerk number changes nothing,
        ' though the table is still closed at the end.
        Dim arrData() As String = objPacket.DataArray
        Dim lClerkID As Long = cUtilities.StringToLong(arrData(0))
        Dim objClerk As New cClerk
        If objClerk.FindClerk(lClerkID) Then
            objClerk.Edit()
            ' For eSetClerkSettings, fields 1 to 4 go to OnlyAllowedOnEcr, CashDrawer,
            ' OnlyAllowedOnPosLocation and PaymentOnlyOnECR.
            If objPacket.JobCode = EposComms.cUDPSender.eIRCJobTypes.eSetClerkSettings Then
                objClerk.SetFields("OnlyAllowedOnEcr", cUtilities.StringToLong(DataField(arrData, 1)))
                objClerk.SetFields("CashDrawer", cUtilities.StringToInt(DataField(arrData, 2)))
                objClerk.SetFields("OnlyAllowedOnPosLocation", cUtilities.StringToLong(DataField(arrData, 3)))
                objClerk.SetFields("PaymentOnlyOnECR", cUtilities.StringToLong(DataField(arrData, 4)))
            Else
                ' For the code jobs, field 1 is the reader type, field 2 the code and fields 3 to
                ' 5 the settings. Example: SetClerkPin with "7,0,1234,2,0,0" stores SignOnCode
                ' 1234 and the settings 2, 0, 0. "7,0,,-1" counts as given away, so the code is
                ' written from the empty string and the settings are left alone. "7,0,,2" writes
                ' no code but does write the settings.
                Dim szCode As String = DataField(arrData, 2)
                Dim bGivenAway As Boolean = szCode.Length = 0 AndAlso cUtilities.StringToLong(DataField(arrData, 3)) = -1
                If szCode.Length > 0 OrElse bGivenAway Then
                    If objPacket.JobCode = EposComms.cUDPSender.eIRCJobTypes.SetClerkPin Then
                        objClerk.SetFields("SignOnCode", cUtilities.StringToLong(szCode))
                    ElseIf CType(cUtilities.StringToInt(DataField(arrData, 1)), cKeyboardWedge.ReaderTypes) = cKeyboardWedge.ReaderTypes.Dallas Then
                        objClerk.SetFields("DallasCode", szCode)
                    Else
                        objClerk.SetFields("SwipeCardCode", szCode)
                    End If
                End If
                If Not bGivenAway Then
                    objClerk.SetFields("OnlyAllowedOnEcr", cUtilities.StringToLong(DataField(arrData, 3)))
                    objClerk.SetFields("OnlyAllowedOnPosLocation", cUtilities.StringToLong(DataField(arrData, 4)))
                    objClerk.SetFields("PaymentOnlyOnECR", cUtilities.StringToLong(DataField(arrData, 5)))
                End If
            End If
            ' The in-memory clerk is refreshed only when the row was saved and that clerk is the
            ' one signed on here.
            If objClerk.Update() AndAlso gblOptions.objCurrentClerk IsNot Nothing AndAlso gblOptions.objCurrentClerk.ClerkID = lClerkID Then
                gblOptions.objCurrentClerk.InitFromDatabase(objClerk)
            End If
        End If
        objClerk.Close()
    End Sub

    ''' <summary>
    ''' A currency's exchange rate changed on another terminal (SendExchRateToOtherTerminals:
    ''' media number, day, month, year, rate): it is stored here and the journal's figures in that
    ''' currency follow it.
    ''' </summary>
    Private Sub HandleMediaExchRate(ByVal objPacket As EposComms.cUDPDataBuffer2)
        Dim arrData() As String = objPacket.DataArray
        ' Only media flagged OtherCurrency are searched, in number order, stopping at the first
        ' match; a number not among them changes nothing.
        Dim lMediaNo As Long = cUtilities.StringToLong(arrData(0))
        Dim objMedia As New cMedia
        If objMedia.Open("Select * From Medias Where OtherCurrency = 1 Order By MediaNo", False) Then
            Do While Not objMedia.EOF
                If objMedia.LongValue("MediaNo") = lMediaNo Then
                    ' InitJournalCurrency runs only when UpdateCurrencyData reports success, so a
                    ' failed store leaves the journal as it was.
                    If objMedia.UpdateCurrencyData(cUtilities.StringToDouble(DataField(arrData, 4)), cUtilities.MakeDate(cUtilities.StringToInt(DataField(arrData, 1)), cUtilities.StringToInt(DataField(arrData, 2)), cUtilities.StringToInt(DataField(arrData, 3)))) Then
                        InitJournalCurrency(lMediaNo)
                    End If
                    Exit Do
                End If
                objMedia.MoveNext()
            Loop
        End If
        objMedia.Close()
    End Sub

    ''' <summary>
    ''' Sells one of each PLU that is not disabled, in PLU number order, each as if its key were
    ''' pressed (a one-off PLU button, as a scanned bar code is sold). iMaxPlus above 0 stops after
    ''' that many; the first sale that fails ends the run and its result is returned.
    ''' </summary>
    Private Function SellOneOfEachPLU(ByRef objJournal As CustomJournal, ByRef objFromKeyboard As KeyboardControl, ByRef objTrans As cTransaction,
                                      ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByRef objCurrentClerk As cClerkRec,
                                      ByRef objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice,
                                      ByVal iMaxPlus As Integer, ByVal bUnattended As Boolean) As KEYRETURN_STRUCT
        Dim objKeyReturn As New KEYRETURN_STRUCT
        objKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK
        objKeyReturn.szText = String.Empty
        objKeyReturn.szJournalText = String.Empty

        ' Sorting works on a new list holding the cached records, so the cache's own order is
        ' untouched.
        Dim arrPlus As New List(Of cPluRec)(New cPlu().GetCache())
        arrPlus.Sort(Function(a, b) a.m_lPluNo.CompareTo(b.m_lPluNo))
        Dim iSold As Integer = 0
        For Each objPluRec As cPluRec In arrPlus
            If objPluRec Is Nothing OrElse objPluRec.m_bDisabled Then Continue For
            ' Each PLU gets a throwaway key of type ePlu whose offset is the PLU number, standing
            ' in for a real button.
            Dim objKey As New KeyboardControl.cButton(Color.LightGray, 0, 0, 1, 1, KeyboardControl.cButton.eKeyBoardType.eGeneralKeypad)
            objKey.KeyOffset = objPluRec.m_lPluNo
            objKey.KeyType = KeyboardControl.cButton.enumKeyTypes.ePlu
            objKeyReturn = PLU_Keyaction(objJournal, objTrans, objKey, objFromKeyboard, 1, True, False, False, 0, False, 0, False,
                                         objKeyEventArgs, objRearForm, bUnattended, 0, objCurrentClerk, objRearDisplay,
                                         objSalesBroadcast, objCCTVDevice, String.Empty, 0, 0, 0, 0)
            ' The first non-OK return ends the run and is what the caller receives; with no
            ' sellable PLUs, the initial ResultOK comes back. Example: iMaxPlus 20 over 50 enabled
            ' PLUs sells in number order until 20 have succeeded, while iMaxPlus 0 tries them all.
            If objKeyReturn.iRetCode <> EngineEnums.eNumRetCode.ResultOK Then Exit For
            iSold += 1
            If iMaxPlus > 0 AndAlso iSold >= iMaxPlus Then Exit For
        Next
        Return objKeyReturn
    End Function
End Class
