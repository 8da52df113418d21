' Runs the engine's background loops for kiosk and web orders, plus several keyboard-function
' handlers. SendKioskOrdersToKPProc checks two order tables every 30 seconds for rows waiting to
' go to the kitchen printer. It prints each one through DoPrintKioskOrderProc, collects a status
' per row ID in a dictionary, and writes those statuses back once reading has finished.
' PollWebOrdersProc decides on each pass whether this terminal is the one that polls for web
' orders; if so, it keeps a web socket and calls PollWebOrdersProc2 under a lock, which imports
' orders and runs the printing and stock steps that follow. The remaining functions each start a
' KEYRETURN_STRUCT with empty texts, run one dialog, print, export or report, and report failure
' through iRetCode and szText. Loops and steps check m_bRunning between stages so that stopping
' ends them without waiting a full cycle.
Imports EposDatabase
Imports CustomControl
Imports EposWebComms
Imports Speech
Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Kiosk functions"

    ''' <summary>
    ''' Loops until m_bRunning is false and sleeps 30 seconds between passes. Each pass opens a
    ''' fresh recordset and a fresh dictionary, so statuses from an earlier pass are never written
    ''' again. Any exception leaves the loop entirely and is passed to DoAssert.
    ''' </summary>
    Private Sub SendKioskOrdersToKPProc()
        Try
            Dim objKioskOrdersToSendKP As cInstoreOrders
            Dim iKioskOrderRec As Dictionary(Of Long, cKioskOrders.cKioskOrdersRec.eKPSendStatus)
            Do While m_bRunning = True

                objKioskOrdersToSendKP = New cInstoreOrders()
                iKioskOrderRec = New Dictionary(Of Long, cKioskOrders.cKioskOrdersRec.eKPSendStatus)
                ' Selects only Pending rows whose KPPrintTime is at or before the current local
                ' time. Orders whose print time is still in the future are left for a later pass.
                If objKioskOrdersToSendKP.Open("Select * From " & objKioskOrdersToSendKP.TableName & " Where KPStatus=" & CInt(cKioskOrders.cKioskOrdersRec.eKPSendStatus.Pending) & " AND " & cRecordset.MakeSqlDateTime(System.DateTime.Now()) & " >= KPPrintTime") = True Then
                    If objKioskOrdersToSendKP.EOF = False Then
                        Do While objKioskOrdersToSendKP.EOF = False
                            With New cInstoreOrders.cInStoreOrdersRec
                                .InitFromDataBase(objKioskOrdersToSendKP)
                                ' The stored order file is found as InStoreOrders\<TrackGUID>.bin
                                ' under the application path. DoPrintKioskOrderProc gets the
                                ' dictionary and records the resulting send status under the row
                                ' ID, and the table is only updated from it after the read loop.
                                DoPrintKioskOrderProc(.m_eStatusCode, gblOptions.szAppPath & "InStoreOrders\" & .TrackGUID & ".bin", .m_iTerminalNo, .m_lID, .OrderId, iKioskOrderRec, cLog.eLogType.METO_ORDER_SHOPADMIN)
                            End With
                            objKioskOrdersToSendKP.MoveNext()
                        Loop
                    End If
                End If
                ' The recordset is closed before the UPDATE statements run, so the writes never
                ' happen while rows are still being read through the same object.
                objKioskOrdersToSendKP.Close()
                If iKioskOrderRec.Count > 0 Then
                    For Each KeyValue As KeyValuePair(Of Long, cKioskOrders.cKioskOrdersRec.eKPSendStatus) In iKioskOrderRec
                        Dim iId As Long = KeyValue.Key
                        Dim KPStatus As cKioskOrders.cKioskOrdersRec.eKPSendStatus = KeyValue.Value
                        ' Each row ID is written once, because dictionary keys are unique. The
                        ' status written is whatever the print step stored, not a fixed value.
                        objKioskOrdersToSendKP.Execute("UPDATE " & objKioskOrdersToSendKP.TableName & " SET KPStatus=" & CInt(KPStatus) & " WHERE ID = " & iId)
                    Next
                End If
                ' The second table is processed only when a generic kiosk object exists. It
                ' follows the same pattern, but reads TrackGUID, TerminalNo and ID straight from
                ' the recordset columns, looks for files under KioskOrders\, and logs under a
                ' different log type.
                If Not m_objGenericKiosk Is Nothing Then
                    Dim objKioskOrdersToSend As New cKioskOrders()
                    ' A new dictionary is used so results for in-store rows are never applied to
                    ' this table, where the same ID can belong to a different row.
                    iKioskOrderRec = New Dictionary(Of Long, cKioskOrders.cKioskOrdersRec.eKPSendStatus)
                    If objKioskOrdersToSend.Open("Select * From " & objKioskOrdersToSend.TableName & " Where KPStatus=" & CInt(cKioskOrders.cKioskOrdersRec.eKPSendStatus.Pending) & " AND " & cRecordset.MakeSqlDateTime(System.DateTime.Now()) & " >= KPPrintTime") = True Then
                        If objKioskOrdersToSend.EOF = False Then
                            Do While objKioskOrdersToSend.EOF = False
                                With New cKioskOrders.cKioskOrdersRec
                                    .InitFromDataBase(objKioskOrdersToSend)
                                    DoPrintKioskOrderProc(.m_eStatusCode, gblOptions.szAppPath & "KioskOrders\" & objKioskOrdersToSend.StringValue("TrackGUID") & ".bin", objKioskOrdersToSend.IntValue("TerminalNo"), objKioskOrdersToSend.LongValue("ID"), .KioskOrderRef, iKioskOrderRec, cLog.eLogType.MEKO_ORDER_RECEIVED_PRINT)
                                End With
                                objKioskOrdersToSend.MoveNext()
                            Loop
                        End If
                    End If
                    objKioskOrdersToSend.Close()
                    If iKioskOrderRec.Count > 0 Then
                        For Each KeyValue As KeyValuePair(Of Long, cKioskOrders.cKioskOrdersRec.eKPSendStatus) In iKioskOrderRec
                            Dim iId As Long = KeyValue.Key
                            Dim KPStatus As cKioskOrders.cKioskOrdersRec.eKPSendStatus = KeyValue.Value
                            objKioskOrdersToSend.Execute("UPDATE " & objKioskOrdersToSend.TableName & " SET KPStatus=" & CInt(KPStatus) & " WHERE ID = " & iId)
                        Next
                    End If
                End If
                ' The wait is skipped when stopping, so the loop exits straight away.
                If m_bRunning = True Then
                    WaitSeconds(30)
                End If
            Loop
        Catch ex As Exception
            DoAssert(ex)

        End Try
    End Sub

#End Region
#Region "WebOrders"


    ''' <summary>
    ''' bGetNewToken starts True, so the first pass that is allowed to poll calls PollWebOrdersProc2
    ''' before it relies on the socket. Whether this terminal polls is worked out again on every
    ''' pass, so a change to the options takes effect without a restart.
    ''' </summary>
    Private Sub PollWebOrdersProc()
        Try
            Dim bPollSynchronously As Boolean
            Dim bGetNewToken As Boolean = True

            Do While m_bRunning = True
                bPollSynchronously = False

                ' Every one of these must hold: the device is not in small-device mode, this ECR
                ' is known and its NoWebOrdersPoll flag is clear, a poll type other than none is
                ' set, the till model is not Remote_Till, and the service URL is not empty.
                If gblOptions.eDeviceMode <> enumDeviceMode.eSmallDevice AndAlso gblOptions.cThisECR IsNot Nothing AndAlso gblOptions.cThisECR.GetFlag3(EposDatabase.cECRRec.eFlags3.NoWebOrdersPoll) = False AndAlso cGlobalOptions.GetOption.WebOrdersPollType <> EposDatabase.cOptionsRec.eWebOrdersType.eNone AndAlso gblOptions.cThisECR.EcrModel <> EposDatabase.cECRRec.eTillModels.Remote_Till AndAlso cGlobalOptions.GetOption.WebOrdersServiceURL.Length > 0 Then
                    ' WebOrdersPollTerminal chooses which terminal polls. With 0, only the master
                    ' polls. With -1, the master polls as well. With a positive number, only the
                    ' ECR with that number polls. For example, a setting of 3 makes ECR 3 poll,
                    ' while a master numbered 1 does not.
                    If cGlobalOptions.GetOption.WebOrdersPollTerminal <> 0 Then
                        If gblOptions.cThisECR.EcrNo = cGlobalOptions.GetOption.WebOrdersPollTerminal Then
                            bPollSynchronously = True
                        End If
                        If cGlobalOptions.GetOption.WebOrdersPollTerminal = -1 AndAlso gblOptions.cThisECR.IsMaster = True Then
                            bPollSynchronously = True
                        End If
                    Else
                        If gblOptions.cThisECR.IsMaster = True Then
                            bPollSynchronously = True
                        End If
                    End If
                End If

                ' Program mode turns polling off even on the chosen terminal.
                If Me.CurrentMode = EngineEnums.eMode.eProgramMode Then
                    bPollSynchronously = False
                End If
                ' This timestamp is updated on every pass, whether or not this terminal polls, so
                ' it shows when the loop last ran.
                m_dtPollWebOrdersDate_Thread = System.DateTime.Now()

                If m_bRunning = True Then
                    If bPollSynchronously = True Then
                        If m_bRunning = True Then
                            ' The socket is created once, on first use. Its connection string
                            ' comes from the service URL with the handler name WebOrdersHandler.
                            If m_objWebOrdersSocket Is Nothing Then
                                m_objWebOrdersSocket = New cWebSocket("WebOrders")
                                m_objWebOrdersSocket.ConnectionString = cWebSocket.ConnectionStringFromURL(cGlobalOptions.GetOption.WebOrdersServiceURL, "WebOrdersHandler", "")
                            End If
                            ' m_dtLastWebOrdersPollTime is set inside PollWebOrdersProc2. If more
                            ' than five minutes have passed since then, a fresh poll is forced
                            ' even when the socket still looks connected.
                            If Now() > m_dtLastWebOrdersPollTime.AddMinutes(5) Then
                                bGetNewToken = True
                            End If
                            If bGetNewToken = True Then
                                ' Calls with order number 0 and long polling turned on. The flag
                                ' is then cleared, so the next poll of this kind only happens
                                ' after a disconnect or another five-minute gap.
                                PollWebOrdersProc2(0, True)
                                bGetNewToken = False
                            End If
                            If m_bRunning = True Then
                                If Not m_objWebOrdersSocket Is Nothing Then
                                    ' When the socket has dropped, bGetNewToken is set so the next
                                    ' pass polls again, and a reconnect is tried. The result of
                                    ' Connect is not used here.
                                    If m_objWebOrdersSocket.Connected = False Then
                                        bGetNewToken = True
                                        If m_objWebOrdersSocket.Connect(gblOptions.szAppPath, cLog.eLogType.WEB_ORDER_CONNECT_FAILED).m_bError Then
                                        End If
                                    End If
                                Else
                                    PollWebOrdersProc2(0, True)
                                End If

                            End If
                            ' While the socket is connected, this branch only sleeps 5 seconds. If
                            ' it is still disconnected after the reconnect attempt, orders are
                            ' fetched by a direct service poll instead, so they keep arriving
                            ' without the socket.
                            If m_bRunning = True AndAlso m_objWebOrdersSocket IsNot Nothing Then
                                If m_objWebOrdersSocket.Connected = False Then
                                    PollWebOrdersProc2(0, True)
                                Else
                                    WaitSeconds(5)
                                End If
                            End If


                        End If
                    Else
                        ' When this terminal should not poll, the socket and the service object
                        ' are released so it holds no connection. The choice is checked again
                        ' after 20 seconds.
                        CloseWebOrderSocket()
                        If Not m_objWebOrderService Is Nothing Then
                            m_objWebOrderService.Dispose()
                            m_objWebOrderService = Nothing
                        End If
                        If m_bRunning = True Then
                            WaitSeconds(20)
                        End If
                    End If
                End If

            Loop
        Catch ex As Exception
            DoAssert(ex)

        Finally

            ' Releases the service and the socket whether the loop ended normally or through an
            ' exception.
            If Not m_objWebOrderService Is Nothing Then
                m_objWebOrderService.Dispose()
                m_objWebOrderService = Nothing
            End If
            CloseWebOrderSocket()
        End Try
    End Sub
    ''' <summary>
    ''' The lock on m_objWebPollLock stops two calls from running at the same time. The service
    ''' object is kept between calls and is rebuilt only when the credentials built from the current
    ''' options change.
    ''' </summary>
    Private Sub PollWebOrdersProc2(ByVal lOrderNo As Long, ByVal bLongPoll As Boolean)
        SyncLock m_objWebPollLock
            Dim szCredString As String
            Dim iTotalOrders As Integer
            Dim objResult As SoapApis.WebOrdersReference.cPollWebOrdersResult
            ' The credential string joins company code, location code, terminal number, user name
            ' and password with colons. Comparing it with the service's CredString catches a
            ' change to any of these options.
            szCredString = cGlobalOptions.GetOption.CompanyCode & ":" & cGlobalOptions.GetOption.LocationCode & ":" & gblOptions.cThisECR.EcrNo & ":" & cGlobalOptions.GetOption.WebServiceUserName & ":" & cGlobalOptions.GetOption.WebServicePassword
            If m_objWebOrderService IsNot Nothing Then
                If m_objWebOrderService.CredString <> szCredString Then
                    m_objWebOrderService.Dispose()
                    m_objWebOrderService = Nothing
                End If
            End If
            If m_objWebOrderService Is Nothing Then
                m_objWebOrderService = New cWebOrdersAPI(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.InstanceGUID, "PollWebOrders", gblOptions.objProxyDetails)
            End If
            iTotalOrders = 0
            ' While FirstPoll is set, SetPollMode(False) is called before fetching. FirstPoll is
            ' cleared at the end of this method, so this happens once for each new service object,
            ' including one rebuilt after a credential change.
            If m_objWebOrderService.FirstPoll Then
                m_objWebOrderService.SetPollMode(False)
            End If
            Dim iNumOrders As Integer = 0
            ' Imports waiting orders into the local database using the current time and the
            ' long-poll choice. A Nothing result means the poll failed and is handled further
            ' down.
            objResult = m_objWebOrderService.AddWebOrdersToDatabase(Now(), 10, m_szWebOrders_ServiceException, bLongPoll)

            ' The poll time is recorded even when the result is Nothing, so the caller's
            ' five-minute check also counts failed attempts.
            m_dtLastWebOrdersPollTime = Now()


            Dim objWebOrdersHeadAsNew As New cWebOrdersHead()
            ' All New_Order headers are read into a list and the recordset is closed first. Only
            ' then does UpdateWebOrderStatus run, so the status changes never happen while the
            ' header table is still being read.
            Dim objOrderList As New ArrayList()
            ' This includes any header still marked New_Order from earlier polls, not just the
            ' ones imported by this call. All of them move to Picked_On_Till.
            If objWebOrdersHeadAsNew.Open("Select * From WebOrdersHeader Where OrderStatus=" & CInt(SoapApis.WebOrdersReference.eOrderStatus.New_Order), True) = True Then
                Do While objWebOrdersHeadAsNew.EOF = False
                    Dim objOrderRec As New SoapApis.WebOrdersReference.cWebOrderRec()
                    cWebOrdersAPI.InitRec(objOrderRec, objWebOrdersHeadAsNew)
                    objOrderList.Add(objOrderRec)
                    objWebOrdersHeadAsNew.MoveNext()
                Loop
            End If
            objWebOrdersHeadAsNew.Close()
            For Each objOrder As SoapApis.WebOrdersReference.cWebOrderRec In objOrderList
                UpdateWebOrderStatus(objOrder, SoapApis.WebOrdersReference.eOrderStatus.Picked_On_Till, False)
            Next
            ' On success, the notification is updated, and m_bWebOrdersArrived is set when at
            ' least one record came back. On failure, the service's last exception text is copied
            ' into m_szWebOrders_ServiceException.
            If Not objResult Is Nothing Then
                SetWebOrdersNotification(objResult)
                If objResult.m_arrRecs IsNot Nothing Then
                    iNumOrders = objResult.m_arrRecs.Length
                    If iNumOrders > 0 Then
                        m_bWebOrdersArrived = True
                    End If
                End If
            Else
                m_szWebOrders_ServiceException = m_objWebOrderService.LastException
            End If
            iTotalOrders += iNumOrders
            ' The follow-up steps run in a fixed order: table orders, receipts, automatic delivery
            ' or collection, kitchen printing, then stock deduction. Each has its own Try, so a
            ' failure in one still lets the later ones run. Each step is skipped once m_bRunning
            ' is false.
            If m_bRunning = True Then

                HandleNewOrdersAtTable()
            End If
            If m_bRunning = True Then
                Try
                    PrintWebOrderReciepts()
                Catch ex As Exception
                    DoAssert(ex)
                End Try
            End If
            If m_bRunning = True Then
                Try
                    SetAutoDeliveryCollection()
                Catch ex As Exception
                    DoAssert(ex)
                End Try
            End If

            If m_bRunning = True Then
                Try
                    PrintWebOrdersToKP()
                Catch ex As Exception
                    DoAssert(ex)
                End Try
            End If
            If m_bRunning = True Then
                Try
                    DoStockDeductionForWebOrders()
                Catch ex As Exception
                    DoAssert(ex)
                End Try
            End If
            ' After a failed poll, the method waits 20 seconds while still holding the lock, so
            ' neither caller can retry at once.
            If (objResult Is Nothing) AndAlso (m_bRunning = True) Then

                WaitSeconds(20)
            End If
            If Not m_objWebOrderService Is Nothing Then
                m_objWebOrderService.FirstPoll = False
            End If
        End SyncLock
    End Sub

#End Region

    ''' <summary>
    ''' Asks for a barcode in an entry dialog that closes on the configured timeout. On OK with a
    ''' non-empty barcode, it sells that barcode in the quantity taken from the keypad value; a
    ''' value below 1 becomes 1, so a keypad value of 3 sells three items and 0 sells one.
    ''' Cancelling returns ResultError and keeps the current function bar page.
    ''' </summary>
    Private Function ManualBarCodeEntry_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objFromKeyboard As KeyboardControl, ByVal bFromMacro As Boolean, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByVal bUnattended As Boolean, ByRef objCurrentClerk As cClerkRec, ByVal objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice, ByVal szKeyPadValue As String) As KEYRETURN_STRUCT
        Dim iRetVal As KEYRETURN_STRUCT
        Dim szBarCode As String
        Dim lQty As Long

        szBarCode = String.Empty
        lQty = 1
        iRetVal = New KEYRETURN_STRUCT()
        iRetVal.szJournalText = String.Empty
        iRetVal.szText = String.Empty
        Dim objPluGroup As frmEntry

        objPluGroup = New frmEntry(cUsrTxt.Txt("Barcode"), cMagCardConfig.eNumCardTypes.numCard_TradingAccount_43174437_Ref, 0, False, False, String.Empty)
        objPluGroup.DecimalPlaces = 0
        objPluGroup.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
        objPluGroup.ShowDialog(m_ObjBaseForm)



        If objPluGroup.DialogResult = Windows.Forms.DialogResult.OK Then
            szBarCode = objPluGroup.ReturnString

        Else
            iRetVal.bResetFunctionBarPage = False
            iRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError


        End If
        objPluGroup.Dispose()
        objPluGroup = Nothing

        ' An OK with an empty barcode sells nothing and returns the default result.
        If szBarCode.Length > 0 Then

            lQty = cUtilities.StringToLong(szKeyPadValue)
            If lQty < 1 Then lQty = 1

            iRetVal = SellBarCode(objJournal, objFromKeyboard, objTrans, szBarCode, lQty, bFromMacro, objKeyEventArgs, objRearForm, bUnattended, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice, False)

        End If

        Return iRetVal
    End Function
    ''' <summary>
    ''' Works like the barcode entry, but reads a numeric PLU and acts only when it is above zero. A
    ''' temporary keyboard button with KeyType ePLU and KeyOffset set to the PLU number is passed to
    ''' ProcessPLU, so the sale follows the same path as pressing a PLU key.
    ''' </summary>
    Private Function ManualPluEntry_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objFromKeyboard As KeyboardControl, ByVal bFromMacro As Boolean, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByVal bUnattended As Boolean, ByVal objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice, ByVal szKeyPadValue As String) As KEYRETURN_STRUCT
        Dim iRetVal As KEYRETURN_STRUCT
        Dim lPluNo As Long
        Dim lQty As Long

        iRetVal = New KEYRETURN_STRUCT()
        iRetVal.szJournalText = String.Empty
        iRetVal.szText = String.Empty
        lPluNo = 0
        lQty = 1
        Dim objPluGroup As frmEntry

        objPluGroup = New frmEntry(cUsrTxt.Txt("PLU"), cMagCardConfig.eNumCardTypes.numCard_TradingAccount_43174437_Ref, 0, False, False, String.Empty)
        objPluGroup.DecimalPlaces = 0
        objPluGroup.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
        objPluGroup.ShowDialog(m_ObjBaseForm)


        If objPluGroup.DialogResult = Windows.Forms.DialogResult.OK Then
            lPluNo = CLng(objPluGroup.ReturnValue)
        Else
            iRetVal.bResetFunctionBarPage = False
            iRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError

        End If
        objPluGroup.Dispose()
        objPluGroup = Nothing

        If lPluNo > 0 Then
            lQty = cUtilities.StringToLong(szKeyPadValue)
            If lQty < 1 Then lQty = 1
            Dim objButton As New KeyboardControl.cButton(System.Drawing.Color.AliceBlue, 1, 1, 1, 1, KeyboardControl.cButton.eKeyBoardType.Numeric)
            objButton.KeyOffset = lPluNo
            objButton.KeyType = KeyboardControl.cButton.enumKeyTypes.ePLU
            iRetVal = ProcessPLU(gblOptions.cThisECR, gblOptions.szAppPath, objJournal, objTrans, objButton, objFromKeyboard, lQty, False, False, bFromMacro, 0, False, 0, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, gblOptions.cThisECR.EcrLocation, 0, objRearDisplay, objSalesBroadcast, objCCTVDevice, 0, 0, 0, 0, cTransItem.eAddSource.eNone, True)
        End If

        Return iRetVal
    End Function

    ''' <summary>
    ''' Prints two blank lines on this terminal's receipt printer, with no feed-and-cut and no logo.
    ''' A receipt printer number of 0 or less returns ResultError with a "No Receipt Printer
    ''' Defined" message.
    ''' </summary>
    Private Function PaperFeed_Function(objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim iRetVal As KEYRETURN_STRUCT
        iRetVal = New KEYRETURN_STRUCT()
        iRetVal.szJournalText = String.Empty
        iRetVal.szText = String.Empty
        If gblOptions.cThisECR.ReceiptPrinter > 0 Then
            Dim objDoc As New cPrintDocument()
            objDoc.DocDesc = "Paper Feed"
            objDoc.PrinterNo = gblOptions.cThisECR.ReceiptPrinter
            objDoc.AddBlankLine()
            objDoc.AddBlankLine()
            objDoc.WantFeedAndCut = False
            objDoc.SendLogo = False
            If objDoc.Lines > 0 Then
                objDoc.Print(gblOptions.szAppPath, gblOptions.cThisECR)
            End If
        Else
            iRetVal.bResetFunctionBarPage = False
            iRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
            iRetVal.szText = cUsrTxt.Txt("No Receipt Printer Defined")
        End If
        Return iRetVal
    End Function
    ''' <summary>
    ''' Asks the data-import service to run the export for this location, terminal and business
    ''' date. If the result is Nothing, szText takes the exporter's LastException. If the result
    ''' carries an error code, szText takes its error text.
    ''' </summary>
    Private Function ResendFourthExport_Function(objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim iRetVal As KEYRETURN_STRUCT
        iRetVal = New KEYRETURN_STRUCT()
        iRetVal.szJournalText = String.Empty
        iRetVal.szText = String.Empty
        Dim objExporter As New cEPOSDataImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
        Dim objResult As SoapApis.EposDataImport.cFourthExportResult
        objResult = objExporter.ExportFourthLocation(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.BusinessDate, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword)
        If objResult IsNot Nothing Then
            If objResult.m_eErrorCode = SoapApis.EposDataImport.eNumSalesErrorStatus.eError Then
                iRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
                iRetVal.szText = objResult.m_szError
            Else
                ' On success the title is "Success", and the text has a Sales line and a Wastage
                ' line, each only when its total is not zero, joined by CRLF. For example, sales
                ' of 12.5 with zero wastage gives one line, "Sales: " followed by the formatted
                ' value.
                iRetVal.szMsgBoxTitleText = "Success"
                iRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
                If objResult.m_dPluTotalValue <> 0 Then
                    If iRetVal.szText.Length > 0 Then
                        iRetVal.szText = iRetVal.szText & vbCrLf
                    End If
                    iRetVal.szText = iRetVal.szText & "Sales: " & Me.FormatVal(CDbl(objResult.m_dPluTotalValue))
                End If
                If objResult.m_dWastageTotalValue <> 0 Then
                    If iRetVal.szText.Length > 0 Then
                        iRetVal.szText = iRetVal.szText & vbCrLf
                    End If
                    iRetVal.szText = iRetVal.szText & "Wastage: " & Me.FormatVal(CDbl(objResult.m_dWastageTotalValue))
                End If
            End If

        Else
            iRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
            iRetVal.szText = objExporter.LastException
        End If
        ' The exporter is disposed on every path, after LastException has been read.
        objExporter.Dispose()
        objExporter = Nothing
        Return iRetVal
    End Function
    ''' <summary>
    ''' Builds the fixed report for this function type into the engine's report viewer. If that
    ''' fails, it returns an error message and keeps the function bar page.
    ''' </summary>
    Private Function PluDisabledReport_Function(objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As cClerkRec) As KEYRETURN_STRUCT
        Dim iRetVal As KEYRETURN_STRUCT
        iRetVal = New KEYRETURN_STRUCT()
        iRetVal.szJournalText = String.Empty
        iRetVal.szText = String.Empty
        Dim objReport As New cReportSummary()
        If objReport.ProduceFixedReport(objCurrentClerk, gblOptions.cThisECR, objRec.m_eFunctionType, m_objReportViewer, True) = False Then
            iRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
            iRetVal.szText = cUsrTxt.Txt("Failed To Produce Report")
            iRetVal.bResetFunctionBarPage = False
        End If
        Return iRetVal
    End Function

    ''' <summary>
    ''' Same as the disabled-PLU report, but when the function's auto-print flag is set, a report
    ''' that was produced is also printed once through PrintReport.
    ''' </summary>
    Private Function PluStockQtyReport_Function(objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As cClerkRec) As KEYRETURN_STRUCT
        Dim iRetVal As KEYRETURN_STRUCT
        iRetVal = New KEYRETURN_STRUCT()
        iRetVal.szJournalText = String.Empty
        iRetVal.szText = String.Empty
        Dim objFlags As New FunctionFlags.cPluStockQtyReport(objRec)

        Dim objReport As New cReportSummary()
        If objReport.ProduceFixedReport(objCurrentClerk, gblOptions.cThisECR, objRec.m_eFunctionType, m_objReportViewer, True) = False Then
            iRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
            iRetVal.szText = cUsrTxt.Txt("Failed To Produce Report")
            iRetVal.bResetFunctionBarPage = False
        Else
            If objFlags.GetFlag(FunctionFlags.cPluStockQtyReport.Flags.eAutoPrint) Then
                PrintReport(False, 1, m_objReportViewer, objCurrentClerk)

            End If
        End If
        Return iRetVal
    End Function
    ''' <summary>
    ''' If the directory C:\YESEFT does not exist, a popup offers two installs and Cancel, with the
    ''' third button preselected. After either install, configuration carries on. Cancel sets
    ''' bInstalling to True, and that skips configuration.
    ''' </summary>
    Private Function WorldPayConfig_Function(objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim iRetVal As KEYRETURN_STRUCT
        iRetVal = New KEYRETURN_STRUCT()
        iRetVal.szJournalText = String.Empty
        iRetVal.szText = String.Empty
        Dim bInstalling As Boolean = False
        If cUtilities.DirectoryExists("C:\YESEFT") = False Then
            Select Case SafeShowMsgBox("New Install", "Install WorldPay ?", 30, "Fixed PED", "Pay At Table", "Cancel", "", frmPopupBase.eButtonSelected.eButton3)
                Case frmPopupBase.eButtonSelected.eButton1
                    With New frmInstallSoftware(frmInstallSoftware.eInstallType.eWorldPayFixedPed, True, False)
                        .ShowDialog(m_ObjBaseForm)
                        .Dispose()
                    End With
                Case frmPopupBase.eButtonSelected.eButton2
                    With New frmInstallSoftware(frmInstallSoftware.eInstallType.eWorldPayAtTable, True, False)
                        .ShowDialog(m_ObjBaseForm)
                        .Dispose()
                    End With
                Case frmPopupBase.eButtonSelected.eButton3
                    bInstalling = True
            End Select
        End If
        If bInstalling = False Then
            Dim objFlags As New FunctionFlags.cWorldPayReport(objRec)
            With New frmChipAndPinProcess(gblOptions.szAppPath, 0, False, Nothing, 0, 0, Nothing, Nothing, False, 0, Nothing, String.Empty, Nothing, False, Nothing, Nothing, False, False, gblOptions.cThisECR.BusinessDate, cGlobalOptions.GetOption.LocationCode, m_objILinkServer, Me)
                ' Configuration runs through the chip-and-pin form for the RMS system. Config
                ' fills szText, and a False return marks the result as an error.
                If .Config(cEFTDevices.eEFTSystem.RMS, iRetVal.szText) = False Then
                    iRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
                End If
                .Dispose()
            End With
        End If
        Return iRetVal
    End Function
    ''' <summary>
    ''' Asks the user to choose a payment device of the given type. When none is selected, it
    ''' returns an error; the "No EFT Devices Configured" text is only set when the user did not
    ''' cancel, so a cancel gives an error with no message.
    ''' </summary>
    Private Function VerifonePointReport_Function(objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As cClerkRec, bUnattended As Boolean) As KEYRETURN_STRUCT
        Dim iRetVal As KEYRETURN_STRUCT
        iRetVal = New KEYRETURN_STRUCT()
        iRetVal.szJournalText = String.Empty
        iRetVal.szText = String.Empty
        Dim objDeviceResult As cGetDeviceDetailsResult = GetDeviceDetails(cEFTDevices.eEFTSystem.Verifone_CP, cEFTDevices.eEftMode.Netreveal_EFT)


        If objDeviceResult.m_objSelectedDevice Is Nothing Then
            iRetVal.iRetCode = EngineEnums.eNumRetCode.ResultError
            If objDeviceResult.m_bCancel = False Then
                iRetVal.szText = cUsrTxt.Txt("No EFT Devices Configured")
            End If
            iRetVal.bResetFunctionBarPage = False
        Else
            Dim objReportViewer As CustomControl.ReportView = Nothing
            Dim objReports As frmViewReceipts = Nothing
            ' In report mode the output goes into the engine's own report viewer. In any other
            ' mode a temporary viewer form collects it instead.
            If CurrentMode = EngineEnums.eMode.eReportMode Then
                objReportViewer = m_objReportViewer

            Else
                objReports = New frmViewReceipts("Verifone Report")
                objReportViewer = objReports.ReportViewControl
            End If
            Dim objFlags As New FunctionFlags.cVerifonePointReport(objRec)
            With New frmChipAndPinProcess(gblOptions.szAppPath, 0, False, Nothing, cChipAndPin.enumChipPinMode.eEFTReport, objFlags.m_eReportType, objReportViewer, objDeviceResult.m_objSelectedDevice, False, gblOptions.cThisECR.EcrNo, Nothing, CurrencySymbol, Nothing, False, objCurrentClerk, gblOptions.cThisECR, False, False, gblOptions.cThisECR.BusinessDate, cGlobalOptions.GetOption.LocationCode, m_objILinkServer, Me)
                .VerifonePointReport = objFlags.m_eReportType
                .AutoCloseTimeOut = 0
                .ShowDialog(m_ObjBaseForm)
                .Dispose()
            End With
            ' The temporary viewer is shown only when a user is present and the report has lines.
            ' It is disposed in every case.
            If Not objReports Is Nothing Then
                If bUnattended = False Then
                    If objReportViewer.Lines > 0 Then
                        objReports.ShowDialog(m_ObjBaseForm)
                    End If
                End If
                objReports.Dispose()
                objReports = Nothing
            End If

        End If

        Return iRetVal
    End Function

End Class
