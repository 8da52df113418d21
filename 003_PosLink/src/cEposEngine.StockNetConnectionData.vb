' Handles each request that arrives on the socket connection and builds the reply. It reads a job
' code and a request ID from the first two fields, prepares a working terminal record and clerk,
' then runs exactly one job case, which reads further numbered fields and fills numbered slots in
' a cStockNetConnection.cResponse. Order jobs decode order JSON into a
' cPepperRequests.cPosLinkOrder, find or open a tracked transaction through one shared cTracking,
' add items, payments or vouchers, and finish through FinalStockNetConnectionProc or
' FinalStockNetConnectionError, whose JSON goes into slot 9. Lookup jobs build JSON or
' pipe-separated text by hand from database tables, saved transaction files or other engine calls
' and put it in slot 3, while a few jobs only pick an IPosDataFormatter that fills the response
' after the job switch. The finished reply text, the job code and the request ID go back to the
' caller through the ByRef parameters.
Imports System.Text
Imports EposComms
Imports EposDatabase
Imports EposDatabase.FunctionFlags
Imports PosLink.Classes.GetPosData

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Does all of its work only when the socket read reports Success; on any read error it returns
    ''' without touching eReplyJob, szReplyData or szRequestID, so the caller keeps whatever values
    ''' it passed in. bError is declared outside the success branch and starts False, and because
    ''' exactly one job case runs per call, a case that never sets it (for example the tables status
    ''' or ping jobs) always reports False in slot 1.
    ''' </summary>
    Private Sub m_objStockNetConnection_OnDataRecieved(sender As Object, objReadRes As cSocket.cReadResult, ByRef eReplyJob As cStockNetConnection.eJobCode, ByRef szReplyData As String, ByRef szRequestID As String) Handles m_objStockNetConnectionV2.OnDataRecieved
        Dim bError As Boolean
        If objReadRes.m_eErrorCode = cSocket.eErrorCodes.Success Then
            ' Collects the reply in numbered slots. The convention used by most jobs below is slot
            ' 1 for the error flag and slot 2 for the error text, slot 3 for the main payload or
            ' track type, slot 4 for the track offset, slots 5 to 8 for transaction position,
            ' GUID, mode and refund type, slot 9 for order result JSON and slot 10 for the pay
            ' job's result flag.
            Dim objResponse As New cStockNetConnection.cResponse
            Dim objSockConnection As cStockNetConnection = DirectCast(sender, cStockNetConnection)
            ' One tracking object is shared by every order job in this call. The add order, add
            ' voucher, pay, get transaction, release and update jobs call Disconnect on it and
            ' then set it to Nothing, so nothing later in the same case may use it after that
            ' point.
            Dim objTracking As New cTracking
            ' Handed to FinalStockNetConnectionProc by the order jobs; only the pay job sends its
            ' value back to the caller, in slot 10.
            Dim bResult As Boolean = False
            ' Stays Nothing for every job except the data-formatter jobs (tables, medias,
            ' modifiers, price levels, allergens, dietary suitability and configuration). Those
            ' cases only create a formatter here, and the formatter fills the response after the
            ' job switch.
            Dim objPosData As IPosDataFormatter = Nothing
            Dim szError As String = String.Empty

            ' An empty data string skips every job and goes to the Invalid Data reply at the end,
            ' which writes only slots 1 and 2 and leaves eReplyJob and szRequestID as the caller
            ' passed them.
            If Not String.IsNullOrEmpty(objReadRes.DataString) Then
                ' Field 1 carries the job code and field 2 the request ID; every job reads its own
                ' arguments from field 3 upwards. Both values are written to the ByRef parameters
                ' straight away, so the caller gets the same job code and request ID back whatever
                ' the job later does.
                eReplyJob = DirectCast(cUtilities.StringToInt(objReadRes.StringValue(1)), cStockNetConnection.eJobCode)
                szRequestID = objReadRes.StringValue(2)

                ' Orders that arrive without a clerk run under this external application clerk.
                ' The add order, get transaction and update order jobs replace it with a clone of
                ' a real clerk when a Clerk track is asked for, so the transaction is opened under
                ' that clerk instead.
                Dim objExternalAppClerk As New cClerkRec
                objExternalAppClerk.InitExternalAppClerk()
                Dim objPOSLinkKeyEventArgs As New PosLinkKeyEventArgs
                ' Every job works on the object returned by CreateCopy rather than on
                ' gblOptions.cThisECR, so the terminal number and description set on the next
                ' lines are made on that object. UpdateEcrRec runs afterwards, so any values the
                ' cached PosLink application configuration sets take precedence over those two
                ' assignments; when no configuration is cached the record keeps 95 and "App".
                Dim objEcr As cECRRec = gblOptions.cThisECR.CreateCopy()
                objEcr.EcrNo = 95
                objEcr.Description = "App"
                Dim objAppConfig As cExternalAppConfiguration.cExterNalAppConfigRec = New cExternalAppConfiguration().FindCache(cExternalAppConfiguration.cExterNalAppConfigRec.eAppType.ePosLink)
                If objAppConfig IsNot Nothing Then
                    objAppConfig.UpdateEcrRec(objEcr)
                End If
                ' The interface looked up here supplies LocationID, which the add voucher and get
                ' order jobs pass into CreateOrderJSON when they rebuild an order's JSON.
                Dim objInterfaces As New cInterfaces
                Dim objPepperInterface As cInterfaces.cPepperInterface = DirectCast(objInterfaces.GetInterFace(cInterfaces.eInterfaceType.ePepper), cInterfaces.cPepperInterface)
                Dim objTabInterface As cInterfaces.cTabPaymentsInterface
                Dim objPepperOrder As cTransaction.cGetPepperOrderJsonResult = Nothing
                Dim objProcResult As cFinalStockNetConnectionProcResult = Nothing
                ' The tab payments interface is chosen by the connection's protocol version: eV2
                ' uses the ePosLinkV2 interface, while eV1 and any other version fall back to the
                ' ePosLink interface. Its tab range and bulk charge flag drive tab allocation in
                ' the add order job and the item adding calls in the order jobs.
                Select Case objSockConnection.VersionNo
                    Case cStockNetConnection.eVersion.eV1
                        objTabInterface = DirectCast(objInterfaces.GetInterFace(cInterfaces.eInterfaceType.ePosLink), cInterfaces.cTabPaymentsInterface)
                    Case cStockNetConnection.eVersion.eV2
                        objTabInterface = DirectCast(objInterfaces.GetInterFace(cInterfaces.eInterfaceType.ePosLinkV2), cInterfaces.cTabPaymentsInterface)
                    Case Else
                        objTabInterface = DirectCast(objInterfaces.GetInterFace(cInterfaces.eInterfaceType.ePosLink), cInterfaces.cTabPaymentsInterface)
                End Select

                ' Exactly one case runs per request; each case writes its own slots and log lines,
                ' and the common tail after End Select applies the formatter and produces the
                ' reply text.
                Select Case eReplyJob
                    ' The init job is a handshake only: it puts the text "OK" in slot 1, where
                    ' other jobs put the error flag, and writes nothing to slot 2.
                    Case cStockNetConnection.eJobCode.eInit
                        objResponse.AddResponseData(1, "OK")
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "Init")
                    Case cStockNetConnection.eJobCode.eCalculateOrder
                        Dim szOrderJSON As String
                        ' Field 3 carries the order JSON; the calculate job opens no track itself
                        ' and only returns what MakeTransactionFromJSON works out.
                        szOrderJSON = cUtilities.StringtoString(objReadRes.StringValue(3))
                        Dim objOrder As New cPepperRequests.cPosLinkOrder
                        ' DecodeOrderJSON fills objOrder using the working terminal record and
                        ' clerk, and its result carries the error flag and text; a decode failure
                        ' is reported in slots 1 and 2 without calling MakeTransactionFromJSON.
                        Dim objDecode As cPepperRequests.cPosLinkOrder.cDecodePosLinkJSONResult = objOrder.DecodeOrderJSON(szOrderJSON, objEcr, objExternalAppClerk)

                        If objDecode.m_bError = False Then
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "eCalculateOrder: " & szOrderJSON)

                            ' The result's JSON goes into slot 3 whether or not the result reports
                            ' an error, so the caller can receive JSON alongside an error flag.
                            Dim obProcResult As ProcessKioskOrderProcResult = MakeTransactionFromJSON(objOrder, objEcr, objExternalAppClerk, cLog.eLogType.ePosLinkLog, gblOptions.szAppPath)
                            bError = obProcResult.m_bError
                            szError = obProcResult.m_szError

                            objResponse.AddResponseData(3, obProcResult.m_szJSON)
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "CalculateOrder Return JSON: " & obProcResult.m_szJSON)
                        Else
                            bError = objDecode.m_bError
                            szError = objDecode.m_szError
                        End If
                        ' Slots 1 and 2 are written after the decode and calculation branches so
                        ' that both paths report through the same two slots.
                        objResponse.AddResponseData(1, bError)
                        objResponse.AddResponseData(2, szError)
                        If bError = True Then
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "CalculateOrder Return: ERROR Error: " & szError)
                        Else
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "CalculateOrder Return: OK")
                        End If
                    Case cStockNetConnection.eJobCode.eAddOrder
                        ' Fields 3 and 4 carry the requested track type and offset, field 5 the
                        ' order JSON and field 6 an integrator ID. The track fields are only a
                        ' default: order JSON that carries its own track information replaces them
                        ' below, and table reservations force the Table track type.
                        Dim eTrackType As cTransaction.eTrackType = objReadRes.LongValue(3)
                        Dim lTrackOffset As Long = objReadRes.LongValue(4)
                        Dim szOrderJSON As String
                        Dim szIntegratorId As String
                        szOrderJSON = cUtilities.StringtoString(objReadRes.StringValue(5))
                        szIntegratorId = cUtilities.StringtoString(objReadRes.StringValue(6))

                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "eAddOrder: " & eTrackType & " " & lTrackOffset & " " & szOrderJSON)

                        Dim objOrder As New cPepperRequests.cPosLinkOrder
                        ' The decode runs before the integrator ID is applied, so a non-empty
                        ' field 6 overrides whatever objOrder.IntegratorId the decode produced,
                        ' while an empty field 6 leaves the decoded value in place.
                        Dim objDecode As cPepperRequests.cPosLinkOrder.cDecodePosLinkJSONResult = objOrder.DecodeOrderJSON(szOrderJSON, objEcr, objExternalAppClerk)
                        Dim bLoggedIntoPepper As Boolean
                        ' Set True only for ePepper orders and for order types that fall to the
                        ' final Case Else of the lookup below. It decides whether a new track goes
                        ' through the user detail lookup and check-in record path or through the
                        ' plain open-track path.
                        bLoggedIntoPepper = False
                        If szIntegratorId.Length > 0 Then
                            objOrder.IntegratorId = szIntegratorId
                        End If
                        If objDecode.m_bError = False Then
                            ' When the JSON carries track information it wins over fields 3 and 4,
                            ' and the log line records the values actually used from here on.
                            If objOrder.TrackInfoInJSON Then
                                eTrackType = objOrder.TrackType
                                lTrackOffset = objOrder.TrackOffset
                                cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "AddOrder TrackInfo In JSON: " & eTrackType & " " & lTrackOffset & " " & szOrderJSON)
                            End If

                            Dim szOrderID As String
                            szOrderID = objOrder.OrderID

                            ' Kiosk and in-store orders are handed whole to their own processing
                            ' procedures, which report track type, offset and JSON in slots 3, 4
                            ' and 9; every other order type goes through the track checks, order
                            ' lookup and track opening that follow.
                            Select Case objOrder.OrderType
                                Case cStockNetConnection.enumOrderType.eKiosk
                                    ' An empty device ID is replaced with "0" before the kiosk
                                    ' order is processed, so the processing procedure always
                                    ' receives a non-empty kiosk ID.
                                    If objOrder.DeviceID.Length = 0 Then
                                        objOrder.DeviceID = "0"
                                    End If
                                    Dim objKioskArgs As New cGenericKiosk.KioskEventArgs(szOrderJSON, Nothing)
                                    Dim objKioskProcResult As ProcessKioskOrderProcResult = ProcessKioskOrderProc(objKioskArgs, objOrder, True, objEcr, objExternalAppClerk, cLog.eLogType.ePosLinkLog, gblOptions.szAppPath, eReplyJob, False, objSockConnection.VersionNo)
                                    bError = objKioskProcResult.m_bError
                                    szError = objKioskProcResult.m_szError
                                    objResponse.AddResponseData(3, objKioskProcResult.m_eTrackType)
                                    objResponse.AddResponseData(4, objKioskProcResult.m_lTrackOffset)
                                    objResponse.AddResponseData(9, objKioskProcResult.m_szJSON)
                                ' Same shape as the kiosk case, but through
                                ' ProcessInStoreOrderProc and without the device ID default.
                                Case cStockNetConnection.enumOrderType.eInStore
                                    Dim objKioskArgs As New cGenericKiosk.KioskEventArgs(szOrderJSON, Nothing)
                                    Dim objKioskProcResult As ProcessKioskOrderProcResult = ProcessInStoreOrderProc(objKioskArgs, objOrder, True, objEcr, objExternalAppClerk, cLog.eLogType.ePosLinkLog, gblOptions.szAppPath, eReplyJob, False, objSockConnection.VersionNo)
                                    bError = objKioskProcResult.m_bError
                                    szError = objKioskProcResult.m_szError
                                    objResponse.AddResponseData(3, objKioskProcResult.m_eTrackType)
                                    objResponse.AddResponseData(4, objKioskProcResult.m_lTrackOffset)
                                    objResponse.AddResponseData(9, objKioskProcResult.m_szJSON)
                                Case Else
                                    ' A table reservation always lands on a Table track, whatever
                                    ' fields 3 and 4 or the JSON said, because the reservation is
                                    ' later matched by table reference.
                                    If objOrder.OrderType = cStockNetConnection.enumOrderType.eTableReservation Then
                                        eTrackType = cTransaction.eTrackType.Table
                                    End If
                                    ' Only two track types are checked here: None is rejected, and
                                    ' Clerk is allowed only for ePosTransaction orders and only
                                    ' when the clerk exists. Any other track type passes through
                                    ' this Select unchanged with bError still False.
                                    Select Case eTrackType
                                        Case cTransaction.eTrackType.None
                                            bError = True
                                            szError = "TrackType Not Specified"
                                        Case cTransaction.eTrackType.Clerk
                                            If objOrder.OrderType <> cStockNetConnection.enumOrderType.ePosTransaction Then
                                                bError = True
                                                szError = "Clerk Type Not Allowed For OrderType " & objOrder.OrderType
                                            Else
                                                ' For a Clerk track the offset is the clerk number.
                                                ' The found clerk is cloned into
                                                ' objExternalAppClerk, so the track and every later
                                                ' call in this job run under that clerk rather than
                                                ' the external application clerk.
                                                Dim objClerk As cClerkRec = New cClerk().FindCache(lTrackOffset)
                                                If objClerk IsNot Nothing Then
                                                    objExternalAppClerk = objClerk.Clone
                                                Else
                                                    bError = True
                                                    szError = "Clerk Not Found"
                                                End If
                                            End If
                                    End Select
                                    If bError = False Then
                                        ' A POS transaction has no order ID of its own, so one is
                                        ' built from the track; for example a track type whose
                                        ' number is T and offset 5 gives "T:5". This also makes
                                        ' the ID non-empty so the No Order ID check below passes.
                                        If objOrder.OrderType = cStockNetConnection.enumOrderType.ePosTransaction Then
                                            szOrderID = eTrackType & ":" & lTrackOffset
                                        End If
                                        ' For a reservation the booking ID becomes the order ID.
                                        ' When the JSON gave no table reference, a positive offset
                                        ' on a Table track is used as the reference; for example
                                        ' offset 12 sets TableRef to "12", which
                                        ' GetOrdersFromTableRef then searches for.
                                        If objOrder.OrderType = cStockNetConnection.enumOrderType.eTableReservation Then
                                            szOrderID = objOrder.TableBookingId
                                            If objOrder.TableRef.Length = 0 AndAlso eTrackType = cTransaction.eTrackType.Table AndAlso lTrackOffset > 0 Then
                                                objOrder.TableRef = lTrackOffset
                                            End If
                                        End If
                                        ' An empty order ID means there is nothing to search for,
                                        ' so the job stops with "No Order ID" before any lookup.
                                        If szOrderID.Length > 0 Then
                                            Dim objGetPepperOrder As cGetPepperOrdersResult
                                            ' Each order type is searched for in its own way: by
                                            ' order ID and line type for ePepper, e5Loyalty,
                                            ' eTableCode and unmatched types, by track and
                                            ' transaction position for ePosTransaction, and by
                                            ' table reference for reservations.
                                            Select Case objOrder.OrderType
                                                Case cStockNetConnection.enumOrderType.ePepper
                                                    bLoggedIntoPepper = True
                                                    objGetPepperOrder = GetOrders(objOrder.OrderID, cTransItem.eLineTypes.eKioskItem, objOrder.IsTraining)
                                                Case cStockNetConnection.enumOrderType.e5Loyalty
                                                    objGetPepperOrder = GetOrders(objOrder.OrderID, cTransItem.eLineTypes.e5Loyalty, objOrder.IsTraining)
                                                Case cStockNetConnection.enumOrderType.ePosTransaction
                                                    objGetPepperOrder = GetOrders(eTrackType, lTrackOffset, objOrder.TransPos, objOrder.IsTraining)
                                                Case cStockNetConnection.enumOrderType.eTableCode
                                                    objGetPepperOrder = GetOrders(objOrder.OrderID, cTransItem.eLineTypes.eTableCode, objOrder.IsTraining)
                                                Case cStockNetConnection.enumOrderType.eTableReservation
                                                    ' The reservation search also reports where it
                                                    ' looked, and that track type and offset replace the
                                                    ' current ones, so the allocation and creation steps
                                                    ' below use the table that the reservation resolved
                                                    ' to.
                                                    objGetPepperOrder = GetOrdersFromTableRef(objOrder.TableRef, objOrder.TransPos, objOrder.IsTraining)
                                                    lTrackOffset = objGetPepperOrder.m_lSearchOffset
                                                    eTrackType = objGetPepperOrder.m_eSearchType
                                                Case Else
                                                    bLoggedIntoPepper = True
                                                    objGetPepperOrder = GetOrders(objOrder.OrderID, cTransItem.eLineTypes.eKioskItem, objOrder.IsTraining)
                                            End Select
                                            ' A lookup error is passed straight to slots 1 and 2.
                                            ' A new track is only opened when the lookup found no
                                            ' existing orders; otherwise the job reports where the
                                            ' existing order already lives.
                                            If objGetPepperOrder.m_bError = False Then
                                                If objGetPepperOrder.m_arrFoundOrders.Count = 0 Then

                                                    Dim bFound As Boolean
                                                    bFound = False
                                                    ' An offset of 0 asks for automatic allocation
                                                    ' within the tab interface's AllocateTabStart to
                                                    ' AllocateTabEnd range.
                                                    If lTrackOffset = 0 Then
                                                        Dim bSearch As Boolean
                                                        Dim lOffset As Long
                                                        Dim lMaxOffset As Long
                                                        Dim szDataKey As String
                                                        bSearch = True
                                                        lOffset = objTabInterface.AllocateTabStart
                                                        lMaxOffset = objTabInterface.AllocateTabEnd
                                                        ' A start below 1 is raised to 1, so offset 0, which
                                                        ' means no offset, is never handed out.
                                                        If lOffset < 1 Then
                                                            lOffset = 1
                                                        End If
                                                        ' Walks upwards from the start offset until it finds
                                                        ' a key not present in m_arrUsedOffsets, where keys
                                                        ' have the form "<track type number>:<offset>". For
                                                        ' example with the start at 1 and keys for offsets 1
                                                        ' and 2 of this track type already used, the keys
                                                        ' for 1 and 2 match, the key for 3 does not, and the
                                                        ' loop ends with lOffset = 3.
                                                        Do While bSearch = True
                                                            szDataKey = eTrackType & ":" & lOffset
                                                            bFound = False
                                                            For Each objLine As DictionaryEntry In objGetPepperOrder.m_arrUsedOffsets
                                                                If cUtilities.ObjectToString(objLine.Key) = szDataKey Then
                                                                    bFound = True
                                                                    Exit For
                                                                End If
                                                            Next
                                                            If bFound = False Then
                                                                'this offset is free
                                                                bSearch = False
                                                            Else
                                                                'try the next offset
                                                                lOffset = lOffset + 1
                                                            End If
                                                        Loop
                                                        ' A range end of 0 or less means the range has no
                                                        ' upper limit. With an end of 2 in the example
                                                        ' above, 3 is past the end, so the offset falls back
                                                        ' to 0, and the check below then reports "No
                                                        ' Offset".
                                                        If lMaxOffset > 0 Then
                                                            If lOffset > lMaxOffset Then
                                                                'all out of range
                                                                cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "Auto Tab Allocation Start > End: " & lOffset & " End: " & lMaxOffset)
                                                                lOffset = 0
                                                            End If
                                                        End If
                                                        lTrackOffset = lOffset
                                                    End If

                                                    ' Reached both with an offset supplied by the caller
                                                    ' and with one found above; 0 here means no usable
                                                    ' offset was found or given.
                                                    If lTrackOffset > 0 Then
                                                        Dim szDataKey As String
                                                        bFound = False
                                                        ' Track type and offset go into slots 3 and 4 before
                                                        ' the track is opened, so the caller learns the
                                                        ' chosen location even when a later step fails.
                                                        objResponse.AddResponseData(3, eTrackType)
                                                        objResponse.AddResponseData(4, lTrackOffset)
                                                        ' The used-offsets check is repeated here because a
                                                        ' caller-supplied offset skipped the search loop; an
                                                        ' offset that the loop found is already known to be
                                                        ' free and passes this check.
                                                        szDataKey = eTrackType & ":" & lTrackOffset
                                                        For Each objLine As DictionaryEntry In objGetPepperOrder.m_arrUsedOffsets
                                                            If cUtilities.ObjectToString(objLine.Key) = szDataKey Then
                                                                bFound = True
                                                                Exit For
                                                            End If
                                                        Next
                                                        If bFound = False Then
                                                            If bLoggedIntoPepper Then

                                                                'need to login
                                                                Dim objCheckin As New cListCheckedinGuestsResult
                                                                ' A fresh check-in record is created for this order
                                                                ' and handed both to GetPepperUserDetail and to
                                                                ' AddJSONItemsToTransaction, so whatever the user
                                                                ' lookup stores in it is available when the items
                                                                ' are added.
                                                                objCheckin.m_objPepperTab = New cPepperRequests.cPepperCheckinRec
                                                                Dim objPepperUserDetail As cPepperRequests.cGetPepperUserDetailResult
                                                                ' Without a user ID no lookup is made; a result with
                                                                ' m_bError False and an empty message is built by
                                                                ' hand so the same track-opening path below runs in
                                                                ' both cases.
                                                                If objOrder.UserID.Length > 0 Then
                                                                    objPepperUserDetail = GetPepperUserDetail(objOrder.UserID, objCheckin, 0, True, cLog.eLogType.ePosLinkLog)
                                                                Else
                                                                    objPepperUserDetail = New cPepperRequests.cGetPepperUserDetailResult
                                                                    objPepperUserDetail.m_bError = False
                                                                    objPepperUserDetail.m_szError = ""
                                                                End If
                                                                If objPepperUserDetail.m_bError = False Then
                                                                    Dim szTrackError As String = String.Empty
                                                                    ' GetTrack returns a result whose m_objTrans is
                                                                    ' Nothing when no transaction could be got, and
                                                                    ' szTrackError then carries the reason; an empty
                                                                    ' reason is replaced with "Failed To Create
                                                                    ' Transaction" below.
                                                                    Dim objTrans As cTransaction = objTracking.GetTrack(Nothing, False, eTrackType, lTrackOffset, True, False, objOrder.IsTraining, Nothing, Nothing, -1, Nothing, String.Empty, String.Empty, True, False, False, Nothing, Nothing, Nothing, 0, objExternalAppClerk, Nothing, objEcr, True, szTrackError, Nothing, Nothing, Nothing, "StockNet_OnDataRecieved", GetCurrentSession, gblOptions.szAppPath).m_objTrans
                                                                    If objTrans IsNot Nothing Then
                                                                        ' Slots 5 to 8 describe the transaction just opened:
                                                                        ' its current position, GUID, mode and refund type.
                                                                        objResponse.AddResponseData(5, objTrans.TransactionPos)
                                                                        objResponse.AddResponseData(6, objTrans.TransactionGUID)
                                                                        objResponse.AddResponseData(7, objTrans.TransactionMode)
                                                                        objResponse.AddResponseData(8, objTrans.RefundFlags.RefundType)
                                                                        Dim objAddedItems As cAddJSONItemsToTransactionResult = Nothing
                                                                        ' Any exception from adding the JSON items is logged
                                                                        ' through DoAssert and turned into an error result,
                                                                        ' so the job still reaches the error reply instead
                                                                        ' of leaving the handler without a reply.
                                                                        Try
                                                                            objAddedItems = AddJSONItemsToTransaction(objOrder, gblOptions.szAppPath, objTrans, objExternalAppClerk, objEcr, objPOSLinkKeyEventArgs, objCheckin, Nothing, Nothing, Nothing, objTabInterface, cLog.eLogType.ePosLinkLog, False, objTabInterface.Flag1(cInterfaces.cTabPaymentsInterface.eNumFlags.BulkChargeHotelGuestsOnCheckIn), False)
                                                                        Catch ex As Exception
                                                                            cUtilities.DoAssert(ex, cLog.eLogType.ePosLinkLog, gblOptions.szAppPath, "Crash In AddJSONItemsToTransaction")
                                                                            objAddedItems = New cAddJSONItemsToTransactionResult
                                                                            objAddedItems.AddError(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "", "Exception", "AddJSONItemsToTransaction Ex: " & ex.Message)
                                                                        End Try
                                                                        ' When adding the items produced a customer, that
                                                                        ' customer's line key becomes the order's ibsOrderID
                                                                        ' before the final step runs.
                                                                        If objAddedItems.m_objPepperCustomer IsNot Nothing Then
                                                                            objOrder.ibsOrderID = objAddedItems.m_objPepperCustomer.PepperLineKey
                                                                        End If
                                                                        ' On an item error the transaction is finished
                                                                        ' through FinalStockNetConnectionError with the
                                                                        ' result's original transaction; otherwise
                                                                        ' FinalStockNetConnectionProc receives the payment
                                                                        ' media and item, the total of payments and the
                                                                        ' change counts gathered while adding items. Either
                                                                        ' way the resulting JSON goes into slot 9.
                                                                        If objAddedItems.HasError Then
                                                                            bError = True
                                                                            szError = objAddedItems.m_szError
                                                                            objProcResult = FinalStockNetConnectionError(objTracking, objAddedItems.m_objOriginalTrans, objExternalAppClerk, objEcr, bError, szError, objOrder, objTrans.TransactionPos, eReplyJob, objAddedItems)
                                                                        Else
                                                                            objProcResult = FinalStockNetConnectionProc(objAddedItems.m_objMediaRec, objAddedItems.m_objPaymentItem, objTrans, objTracking, objEcr, objExternalAppClerk, objPOSLinkKeyEventArgs, bError, szError, objOrder.IsOpen, objAddedItems.m_dTotalPayments, bResult, objOrder, objTabInterface, cLog.eLogType.ePosLinkLog, objAddedItems.m_iChanges, objAddedItems.m_iMediaChanges, objAddedItems.m_iItemEdits)
                                                                        End If
                                                                        objResponse.AddResponseData(9, objProcResult.m_szJSON)
                                                                    Else
                                                                        If szTrackError.Length = 0 Then
                                                                            szTrackError = "Failed To Create Transaction"
                                                                        End If
                                                                        bError = True
                                                                        szError = szTrackError
                                                                    End If
                                                                Else
                                                                    bError = True
                                                                    ' A failed user lookup is reported with the API
                                                                    ' message prefixed, and no transaction is opened.
                                                                    szError = "Pepper API Error: " & objPepperUserDetail.m_szError
                                                                End If
                                                            Else
                                                                'not pepper, simple open track
                                                                Dim szTrackError As String = String.Empty
                                                                ' The same open, add and finish sequence as the
                                                                ' branch above, except that no check-in record is
                                                                ' passed and the last argument to
                                                                ' AddJSONItemsToTransaction is True instead of
                                                                ' False.
                                                                Dim objTrans As cTransaction = objTracking.GetTrack(Nothing, False, eTrackType, lTrackOffset, True, False, objOrder.IsTraining, Nothing, Nothing, -1, Nothing, String.Empty, String.Empty, True, False, False, Nothing, Nothing, Nothing, 0, objExternalAppClerk, Nothing, objEcr, True, szTrackError, Nothing, Nothing, Nothing, "StockNet_OnDataRecieved", GetCurrentSession, gblOptions.szAppPath).m_objTrans
                                                                If objTrans IsNot Nothing Then
                                                                    objResponse.AddResponseData(5, objTrans.TransactionPos)
                                                                    objResponse.AddResponseData(6, objTrans.TransactionGUID)
                                                                    objResponse.AddResponseData(7, objTrans.TransactionMode)
                                                                    objResponse.AddResponseData(8, objTrans.RefundFlags.RefundType)
                                                                    Dim objAddedItems As cAddJSONItemsToTransactionResult = Nothing
                                                                    Try
                                                                        objAddedItems = AddJSONItemsToTransaction(objOrder, gblOptions.szAppPath, objTrans, objExternalAppClerk, objEcr, objPOSLinkKeyEventArgs, Nothing, Nothing, Nothing, Nothing, objTabInterface, cLog.eLogType.ePosLinkLog, False, objTabInterface.Flag1(cInterfaces.cTabPaymentsInterface.eNumFlags.BulkChargeHotelGuestsOnCheckIn), True)
                                                                    Catch ex As Exception
                                                                        cUtilities.DoAssert(ex, cLog.eLogType.ePosLinkLog, gblOptions.szAppPath, "Crash In AddJSONItemsToTransaction")
                                                                        objAddedItems = New cAddJSONItemsToTransactionResult
                                                                        objAddedItems.AddError(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "", "Exception", "AddJSONItemsToTransaction Ex: " & ex.Message)
                                                                    End Try
                                                                    If objAddedItems.HasError Then
                                                                        bError = True
                                                                        szError = objAddedItems.m_szError
                                                                        objProcResult = FinalStockNetConnectionError(objTracking, objAddedItems.m_objOriginalTrans, objExternalAppClerk, objEcr, bError, szError, objOrder, objTrans.TransactionPos, eReplyJob, objAddedItems)
                                                                    Else
                                                                        objProcResult = FinalStockNetConnectionProc(objAddedItems.m_objMediaRec, objAddedItems.m_objPaymentItem, objTrans, objTracking, objEcr, objExternalAppClerk, objPOSLinkKeyEventArgs, bError, szError, objOrder.IsOpen, objAddedItems.m_dTotalPayments, bResult, objOrder, objTabInterface, cLog.eLogType.ePosLinkLog, objAddedItems.m_iChanges, objAddedItems.m_iMediaChanges, objAddedItems.m_iItemEdits)
                                                                    End If
                                                                    objResponse.AddResponseData(9, objProcResult.m_szJSON)
                                                                Else
                                                                    If szTrackError.Length = 0 Then
                                                                        szTrackError = "Failed To Create Transaction"
                                                                    End If
                                                                    bError = True
                                                                    szError = szTrackError
                                                                End If
                                                            End If

                                                            ' Runs after either branch, whether or not a
                                                            ' transaction was opened, and only on the path where
                                                            ' the track key was free; the shared tracking object
                                                            ' is not used again in this job.
                                                            objTracking.Disconnect()
                                                            objTracking = Nothing

                                                        Else
                                                            bError = True
                                                            ' The requested track type and offset are already in
                                                            ' use by another transaction, so no new one is
                                                            ' opened on them.
                                                            szError = "Track Already Exists"
                                                        End If
                                                    Else
                                                        bError = True
                                                        szError = "No Offset"
                                                    End If
                                                Else
                                                    ' An order found by the lookup is not duplicated;
                                                    ' its track type, offset and transaction position
                                                    ' are returned in slots 3 to 5 together with the
                                                    ' "Order Already Exists" error.
                                                    objResponse.AddResponseData(3, objGetPepperOrder.m_eFoundType)
                                                    objResponse.AddResponseData(4, objGetPepperOrder.m_lFoundOffset)
                                                    objResponse.AddResponseData(5, objGetPepperOrder.m_iFoundTransPOS)
                                                    bError = True
                                                    szError = "Order Already Exists"
                                                End If
                                            Else
                                                bError = objGetPepperOrder.m_bError
                                                szError = objGetPepperOrder.m_szError
                                            End If
                                        Else
                                            bError = True
                                            szError = "No Order ID"
                                        End If
                                    End If
                            End Select
                        Else
                            bError = objDecode.m_bError
                            szError = objDecode.m_szError
                        End If
                        ' Every path of the add order job, including the kiosk and in-store cases
                        ' and the decode failure, ends here with the error flag and text in slots
                        ' 1 and 2.
                        objResponse.AddResponseData(1, bError)
                        objResponse.AddResponseData(2, szError)
                        If bError = True Then
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "AddOrder Return: ERROR Error: " & szError)
                        Else
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "AddOrder Return: OK")
                        End If
                    Case cStockNetConnection.eJobCode.eGetPrinters
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "eGetPrinters")
                        Dim objPrinters As New cPrinters
                        Dim szGetPrintersJSON As String
                        szGetPrintersJSON = ""
                        szGetPrintersJSON = szGetPrintersJSON & "{"
                        Dim szPrintersJson As String
                        szPrintersJson = ""
                        ' Builds the reply by hand as {"printers": [ ... ]} with one object per
                        ' printer in PrinterNo order. When the table cannot be opened, the
                        ' printers array is left out and the reply is just "{}" with the database
                        ' error in slot 2.
                        If objPrinters.Open("Select * From " & objPrinters.TableName & " Order By PrinterNo", True) Then
                            Do While objPrinters.EOF = False
                                Dim objPrinterRec As New cPrintersRec
                                objPrinterRec.InitFromDatabase(objPrinters)
                                ' A comma goes before every object except the first, so two
                                ' printers give "{...},{...}" inside the array brackets.
                                If szPrintersJson.Length > 0 Then
                                    szPrintersJson = szPrintersJson & ","
                                End If
                                szPrintersJson = szPrintersJson & "{"
                                szPrintersJson = szPrintersJson & cUtilities.AddJSONField("printerno", objPrinterRec.m_lPrinterNo, False, True)
                                szPrintersJson = szPrintersJson & cUtilities.AddJSONField("description", objPrinterRec.Description, True, True)
                                szPrintersJson = szPrintersJson & cUtilities.AddJSONField("model", objPrinterRec.m_eModelNo, False, True)
                                szPrintersJson = szPrintersJson & cUtilities.AddJSONField("printertype", objPrinterRec.PrinterType, False, False)
                                szPrintersJson = szPrintersJson & "}"
                                objPrinters.MoveNext()
                            Loop
                            szGetPrintersJSON = szGetPrintersJSON & Chr(34) & "printers" & Chr(34) & ": [" & szPrintersJson & "]"
                        Else
                            bError = True
                            szError = objPrinters.GetLastError.Description
                        End If
                        ' The table is closed on both the success and the failure paths, before
                        ' the closing brace is added to the reply.
                        objPrinters.Close()
                        szGetPrintersJSON = szGetPrintersJSON & "}"

                        objResponse.AddResponseData(1, bError)
                        objResponse.AddResponseData(2, szError)
                        objResponse.AddResponseData(3, szGetPrintersJSON)
                        If bError = True Then
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "eGetPrinters Return: Error: " & szError)
                        Else
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "eGetPrinters Return: OK")
                        End If

                    Case cStockNetConnection.eJobCode.eGetTables

                        ' The tables job only picks its formatter here; PosDataTables writes the
                        ' response after the job switch, and no slots are set by this case.
                        objPosData = New PosDataTables

                    Case cStockNetConnection.eJobCode.eGetTablesStatus
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "eGetTablesStatus")
                        Dim szGetTablesJSON As String
                        szGetTablesJSON = ""
                        szGetTablesJSON = szGetTablesJSON & "{"
                        Dim szTablesJson As String
                        szTablesJson = ""
                        Dim bOpen As Boolean
                        Dim objTrack As New cTracking
                        Dim objTracksListResult As cTracking.GetTracksListResult
                        bOpen = False
                        ' Lists the Table tracks and reports each as one JSON object. When the
                        ' list comes back Nothing the reply is {"tables": []}; this case never
                        ' sets bError, so slot 1 always carries False.
                        objTracksListResult = objTrack.GetTracksList(cTransaction.eTrackType.Table, bOpen, True, False, cLog.eLogType.None, objExternalAppClerk, gblOptions.cThisECR, gblOptions.objCurrentTransaction, True, gblOptions.szAppPath, -1)
                        If objTracksListResult.m_arrTracks IsNot Nothing Then
                            For Each objTrackMasterRec As cTrackMasterRec In objTracksListResult.m_arrTracks
                                If szTablesJson.Length > 0 Then
                                    szTablesJson = szTablesJson & ","
                                End If
                                szTablesJson = szTablesJson & "{"
                                ' Each table object carries the reservation check ID as
                                ' tableBookingId and the track offset as tableNumber, alongside
                                ' its order, reservation status, spend limit, subtotal, the
                                ' terminal using it and course status.
                                szTablesJson = szTablesJson & cUtilities.AddJSONField("tableBookingId", objTrackMasterRec.ResCheckID, True, True)
                                szTablesJson = szTablesJson & cUtilities.AddJSONField("orderID", objTrackMasterRec.OrderID, True, True)
                                szTablesJson = szTablesJson & cUtilities.AddJSONField("resStatus", objTrackMasterRec.ResStatus, False, True)
                                szTablesJson = szTablesJson & cUtilities.AddJSONField("resType", objTrackMasterRec.ResType, False, True)
                                szTablesJson = szTablesJson & cUtilities.AddJSONField("validOpenTrack", objTrackMasterRec.ValidOpenTrack, False, True)
                                szTablesJson = szTablesJson & cUtilities.AddJSONField("trackSpendLimit", objTrackMasterRec.TrackSpendLimit, False, True)
                                szTablesJson = szTablesJson & cUtilities.AddJSONField("tableNumber", objTrackMasterRec.m_Offset, False, True)
                                szTablesJson = szTablesJson & cUtilities.AddJSONField("subTotal", objTrackMasterRec.m_dSubTotal, False, True)
                                szTablesJson = szTablesJson & cUtilities.AddJSONField("inUseOnEcr", objTrackMasterRec.m_iOnEcr, False, True)
                                szTablesJson = szTablesJson & cUtilities.AddJSONField("courseStatus", objTrackMasterRec.m_iCourseStatus, True, False)
                                szTablesJson = szTablesJson & "}"
                            Next
                        End If
                        ' The local tracking object made for this listing is disconnected here; it
                        ' is separate from the shared objTracking used by the order jobs.
                        objTrack.Disconnect()
                        szGetTablesJSON = szGetTablesJSON & Chr(34) & "tables" & Chr(34) & ": [" & szTablesJson & "]"
                        szGetTablesJSON = szGetTablesJSON & "}"

                        objResponse.AddResponseData(1, bError)
                        objResponse.AddResponseData(2, szError)
                        objResponse.AddResponseData(3, szGetTablesJSON)
                        If bError = True Then
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "eGetTablesStatus Return: Error: " & szError)
                        Else
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "eGetTablesStatus Return: OK")
                        End If
                    Case cStockNetConnection.eJobCode.eGetTableReservations
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "eGetTableReservations")
                        Dim szGetTableReservationsJSON As String
                        szGetTableReservationsJSON = ""
                        szGetTableReservationsJSON = szGetTableReservationsJSON & "{"
                        Dim szTableReservationsJson As String
                        szTableReservationsJson = ""
                        ' Without a reservations interface, or when the bookings call reports a
                        ' non-zero error state or no bookings list, the reply is just "{}" with
                        ' bError False, so the caller cannot tell these cases from a successful
                        ' call by the error flag alone.
                        If m_objResInterface IsNot Nothing Then
                            Dim objGetBookingsResult As cResTableInterface.cGetTodaysBookingsResult
                            objGetBookingsResult = m_objResInterface.GetTodaysBookings(True)

                            If (objGetBookingsResult.m_eErrorState = 0) AndAlso (objGetBookingsResult.m_arrBookings IsNot Nothing) Then
                                For Each objBooking As cResTableInterface.cCheckStatusInfo In objGetBookingsResult.m_arrBookings

                                    Dim lTableNo As Long = 0
                                    Dim objPlan As New cTablePlanDet
                                    ' Maps the booking's table reference to a table number through
                                    ' TablePlanDet, with quotes doubled so a reference such as
                                    ' O'Neil stays inside the SQL string. A reference with no
                                    ' matching row gives tableNo 0.
                                    If objPlan.Open("Select * From TablePlanDet Where ResTableRef='" & Replace(objBooking.TableNo, "'", "''") & "'", False) Then
                                        If objPlan.EOF = False Then
                                            lTableNo = objPlan.LongValue("TableNo")
                                        End If
                                    End If
                                    objPlan.Close()

                                    If szTableReservationsJson.Length > 0 Then
                                        szTableReservationsJson = szTableReservationsJson & ","
                                    End If
                                    szTableReservationsJson = szTableReservationsJson & "{"
                                    szTableReservationsJson = szTableReservationsJson & cUtilities.AddJSONField("tableBookingId", objBooking.ResCheckID, True, True)
                                    szTableReservationsJson = szTableReservationsJson & cUtilities.AddJSONField("bookingRef", objBooking.BookingRef, True, True)
                                    szTableReservationsJson = szTableReservationsJson & cUtilities.AddJSONField("guestName", objBooking.GuestName, True, True)
                                    szTableReservationsJson = szTableReservationsJson & cUtilities.AddJSONField("tableNo", lTableNo, False, True)
                                    szTableReservationsJson = szTableReservationsJson & cUtilities.AddJSONField("tableRef", objBooking.TableNo, True, True)
                                    szTableReservationsJson = szTableReservationsJson & cUtilities.AddJSONField("loyaltyCardNo", objBooking.LoyaltyCardNo, True, True)
                                    szTableReservationsJson = szTableReservationsJson & cUtilities.AddJSONField("arrivalStatus", objBooking.m_eArivalStatus, True, True)
                                    szTableReservationsJson = szTableReservationsJson & cUtilities.AddJSONField("covers", objBooking.m_iCovers, False, True)
                                    ' The booking time is formatted by cUtilities.FormatDateTime
                                    ' and sent as the last field of each booking object.
                                    szTableReservationsJson = szTableReservationsJson & cUtilities.AddJSONField("bookingTime", cUtilities.FormatDateTime(objBooking.m_dtBookingTime), True, False)
                                    szTableReservationsJson = szTableReservationsJson & "}"
                                Next
                                szGetTableReservationsJSON = szGetTableReservationsJSON & Chr(34) & "tablebookings" & Chr(34) & ": [" & szTableReservationsJson & "]"
                            End If
                        End If
                        szGetTableReservationsJSON = szGetTableReservationsJSON & "}"

                        objResponse.AddResponseData(1, bError)
                        objResponse.AddResponseData(2, szError)
                        objResponse.AddResponseData(3, szGetTableReservationsJSON)
                        If bError = True Then
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "eGetTableReservations Return: Error: " & szError)
                        Else
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "eGetTableReservations Return: OK")
                        End If
                    Case cStockNetConnection.eJobCode.eValidateGiftCard
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "eValidateGiftCard")
                        Dim szResultJSON As String
                        Dim szCardNumber As String
                        ' Field 3 carries the card number and field 4 an optional media type.
                        ' eCardType is an enum, so Nothing here means its zero value, and a zero
                        ' type makes the job search the card rules for a gift card type instead of
                        ' mapping the given one.
                        Dim eCardType As cMediaRec.eNumMediaTypes = Nothing
                        Dim eGiftSystem As cCheckGiftCardBalance.eGiftCardSystem

                        szCardNumber = ""
                        szResultJSON = ""

                        'Get The Card Number
                        Try
                            ' If reading either field throws, the card type is reset to its zero
                            ' value, and a card number that was never read stays empty, which
                            ' leads to the "No Card Number" reply.
                            szCardNumber = objReadRes.StringValue(3)
                            eCardType = objReadRes.IntValue(4)
                        Catch ex As Exception
                            eCardType = Nothing
                        End Try

                        If szCardNumber.Length > 0 Then
                            Dim eCardLevelType As cMagCardConfig.eNumCardTypes
                            eCardLevelType = Nothing

                            Dim objMagCardConfig As New cMagCardConfig()
                            Dim objResult As cMagCardConfig.cCheckManualEntry
                            ' A given media type is mapped to the matching card rule type; any
                            ' media type outside the nine gift card types listed is rejected with
                            ' "Media Not GiftCard Type".
                            If eCardType <> Nothing Then
                                Select Case eCardType
                                    Case cMediaRec.eNumMediaTypes.eValueLink
                                        eCardLevelType = cMagCardConfig.eNumCardTypes.eValueLink
                                    Case cMediaRec.eNumMediaTypes.eEpay
                                        eCardLevelType = cMagCardConfig.eNumCardTypes.eEpay
                                    Case cMediaRec.eNumMediaTypes.ePepperGiftCard
                                        eCardLevelType = cMagCardConfig.eNumCardTypes.ePepperGiftCard
                                    Case cMediaRec.eNumMediaTypes.eGivex
                                        eCardLevelType = cMagCardConfig.eNumCardTypes.eGivex
                                    Case cMediaRec.eNumMediaTypes.eTouchGift
                                        eCardLevelType = cMagCardConfig.eNumCardTypes.eTouchGift
                                    Case cMediaRec.eNumMediaTypes.eSVS
                                        eCardLevelType = cMagCardConfig.eNumCardTypes.eSVS
                                    Case cMediaRec.eNumMediaTypes.eGiftCard
                                        eCardLevelType = cMagCardConfig.eNumCardTypes.eGiftCard
                                    Case cMediaRec.eNumMediaTypes.eBlackhawk
                                        eCardLevelType = cMagCardConfig.eNumCardTypes.eBlackhawk
                                    Case cMediaRec.eNumMediaTypes.eWebGiftCard
                                        eCardLevelType = cMagCardConfig.eNumCardTypes.eWebGiftCard
                                    Case Else
                                        bError = True
                                        szError = "Media Not GiftCard Type"
                                End Select
                                If bError = False AndAlso eCardLevelType <> Nothing Then
                                    ' When the card matches any rule for that type, the first
                                    ' matching rule's m_szOffset replaces the card number that was
                                    ' sent, and that value is what the balance check uses.
                                    objResult = objMagCardConfig.CheckManualEntry(szCardNumber, eCardLevelType, objEcr)
                                    If objResult.m_arrValidRules.Count > 0 Then
                                        szCardNumber = objResult.m_arrValidRules(0).m_szOffset
                                    End If
                                End If
                            Else
                                ' With no type given, CheckManualEntry is called with a zero rule
                                ' type. The loop takes the first rule whose type
                                ' GiftSystemFromCardType does not flag as non-gift, and uses that
                                ' rule's offset and type.
                                objResult = objMagCardConfig.CheckManualEntry(szCardNumber, eCardLevelType, objEcr)
                                If objResult.m_arrValidRules.Count > 0 Then
                                    Dim bNotGiftCard As Boolean

                                    For Each objRule As cMagCardConfig.cCheckManualEntry.cRulesResult In objResult.m_arrValidRules
                                        bNotGiftCard = False

                                        ' Here GiftSystemFromCardType is called only for its ByRef
                                        ' flag; its returned gift system is ignored, and the one
                                        ' actually used is worked out again below.
                                        GiftSystemFromCardType(objRule.m_objRec.m_eRuleType, bNotGiftCard)

                                        If bNotGiftCard = False Then
                                            szCardNumber = objRule.m_szOffset
                                            eCardLevelType = objRule.m_objRec.m_eRuleType

                                            Exit For
                                            ' Exit will break the loop
                                        End If
                                    Next
                                    ' eCardLevelType keeps its zero value when every matching rule
                                    ' was flagged as non-gift, and that case is reported the same
                                    ' way as having no rule at all.
                                    If eCardLevelType = Nothing Then
                                        bError = True
                                        szError = "No Rule For This Card"
                                    End If
                                Else
                                    bError = True
                                    szError = "No Rule For This Card"
                                End If
                            End If

                            If bError = False Then
                                If eCardLevelType <> Nothing Then
                                    ' Turns the resolved rule type into the gift card system to
                                    ' query; the same ByRef flag doubles as the error flag, so a
                                    ' type it flags becomes "Card Is Not A Gift Card".
                                    eGiftSystem = GiftSystemFromCardType(eCardLevelType, bError)
                                    If bError = True Then
                                        szError = "Card Is Not A Gift Card"
                                    End If
                                Else
                                    bError = True
                                    szError = "Card Is Not A Gift Card"
                                End If
                            End If
                            If bError = False Then
                                Dim objCheckGiftBalanceResult As cCheckGiftBalanceResult
                                ' A return code of 0 is the only success; any other code passes
                                ' the result's own error text into slot 2, and a Nothing result is
                                ' reported as "Unknown Error".
                                objCheckGiftBalanceResult = CheckGiftBalanceProc(objEcr, szCardNumber, True, eGiftSystem, objExternalAppClerk)
                                If objCheckGiftBalanceResult IsNot Nothing Then
                                    If objCheckGiftBalanceResult.iRetCode = 0 Then
                                        szResultJSON = szResultJSON & "{"
                                        szResultJSON = szResultJSON & cUtilities.AddJSONField("cardno", objCheckGiftBalanceResult.szCardNo, True, True)
                                        szResultJSON = szResultJSON & cUtilities.AddJSONField("balance", objCheckGiftBalanceResult.dBalance, False, True)
                                        ' Valid-from and valid-to are only included when their
                                        ' year is after 1900, so an unset date is left out of the
                                        ' JSON rather than sent.
                                        If objCheckGiftBalanceResult.dtValidFrom.Year > 1900 Then
                                            szResultJSON = szResultJSON & cUtilities.AddJSONField("validfrom", objCheckGiftBalanceResult.dtValidFrom, True)
                                        End If
                                        If objCheckGiftBalanceResult.dtValidTo.Year > 1900 Then
                                            szResultJSON = szResultJSON & cUtilities.AddJSONField("validto", objCheckGiftBalanceResult.dtValidTo, True)
                                        End If
                                        szResultJSON = szResultJSON & cUtilities.AddJSONField("giftType", objCheckGiftBalanceResult.eGiftType, False, False)
                                        szResultJSON = szResultJSON & "}"
                                    Else
                                        bError = True
                                        szError = objCheckGiftBalanceResult.szError
                                    End If
                                Else
                                    bError = True
                                    szError = "Unknown Error"
                                End If
                            End If
                        Else
                            bError = True
                            szError = "No Card Number"
                        End If
                        objResponse.AddResponseData(1, bError)
                        objResponse.AddResponseData(2, szError)
                        objResponse.AddResponseData(3, szResultJSON)
                        If bError = True Then
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "eValidateLoyaltyMember Return: Error: " & szError)
                        Else
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "eValidateLoyaltyMember Return: OK")
                        End If
                    Case cStockNetConnection.eJobCode.eValidateLoyaltyMember
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "eValidateLoyaltyMember")
                        Dim szResultJSON As String
                        Dim eLoyaltyType As cLoyalty.eLoyaltyType
                        Dim szCardNumber As String

                        szCardNumber = ""
                        szResultJSON = ""

                        'Get The Card Number
                        Try
                            ' Field 3 carries the loyalty type and field 4 the card number, read
                            ' in the opposite order to the gift card job. A read failure resets
                            ' the type to its zero value, and a card number that was never read
                            ' stays empty.
                            eLoyaltyType = objReadRes.IntValue(3)
                            szCardNumber = objReadRes.StringValue(4)
                        Catch ex As Exception
                            eLoyaltyType = Nothing
                        End Try

                        If szCardNumber.Length > 0 Then
                            ' LoyaltyFunctionProc is called with the working terminal record and
                            ' clerk, the loyalty type and the card number; its m_bError and
                            ' m_szText decide the error reply, and on success the card number,
                            ' name, points balance and cash balance become the JSON in slot 3.
                            Dim objEnterLoyaltyDetailsResult As cEnterLoyaltyDetailsResult = LoyaltyFunctionProc(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, objExternalAppClerk, objPOSLinkKeyEventArgs, True, objEcr, False, False, eLoyaltyType, szCardNumber)
                            If objEnterLoyaltyDetailsResult IsNot Nothing Then
                                If objEnterLoyaltyDetailsResult.m_bError = True Then
                                    bError = True
                                    szError = objEnterLoyaltyDetailsResult.m_szText
                                Else
                                    szResultJSON = szResultJSON & "{"
                                    szResultJSON = szResultJSON & cUtilities.AddJSONField("cardno", objEnterLoyaltyDetailsResult.m_szCardNo, True, True)
                                    szResultJSON = szResultJSON & cUtilities.AddJSONField("name", objEnterLoyaltyDetailsResult.m_szName, True, True)
                                    szResultJSON = szResultJSON & cUtilities.AddJSONField("pointsbalance", objEnterLoyaltyDetailsResult.m_lPointsBalance, False, True)
                                    szResultJSON = szResultJSON & cUtilities.AddJSONField("cashbalance", objEnterLoyaltyDetailsResult.m_dCashBalance, False, False)
                                    szResultJSON = szResultJSON & "}"
                                End If
                            Else
                                bError = True
                                szError = "Unknown Error"
                            End If

                        Else
                            bError = True
                            szError = "No Card Number"
                        End If
                        objResponse.AddResponseData(1, bError)
                        objResponse.AddResponseData(2, szError)
                        objResponse.AddResponseData(3, szResultJSON)
                        If bError = True Then
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "eValidateLoyaltyMember Return: Error: " & szError)
                        Else
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "eValidateLoyaltyMember Return: OK")
                        End If
                    Case cStockNetConnection.eJobCode.eGetPrintGroups
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "eGetPrintGroups")
                        Dim objPrintGroups As New cPrintGroup
                        Dim szGetPrintGroupJSON As String
                        szGetPrintGroupJSON = ""
                        szGetPrintGroupJSON = szGetPrintGroupJSON & "{"
                        Dim szPrintGroupJson As String
                        szPrintGroupJson = ""
                        ' Same construction as the printers job: {"printgroups": [ ... ]} in
                        ' PrintGroupNo order, or "{}" with the database error when the table
                        ' cannot be opened.
                        If objPrintGroups.Open("Select * From " & objPrintGroups.TableName & " Order By PrintGroupNo", True) Then
                            Do While objPrintGroups.EOF = False
                                Dim objPrintGroupRec As New cPrintGroupRec
                                objPrintGroupRec.InitFromDatabase(objPrintGroups)
                                If szPrintGroupJson.Length > 0 Then
                                    szPrintGroupJson = szPrintGroupJson & ","
                                End If
                                szPrintGroupJson = szPrintGroupJson & "{"
                                szPrintGroupJson = szPrintGroupJson & cUtilities.AddJSONField("printgroup", objPrintGroupRec.m_lPrintGroupNo, False, True)
                                szPrintGroupJson = szPrintGroupJson & cUtilities.AddJSONField("description", objPrintGroupRec.Description, True, False)
                                szPrintGroupJson = szPrintGroupJson & "}"
                                objPrintGroups.MoveNext()
                            Loop
                            szGetPrintGroupJSON = szGetPrintGroupJSON & Chr(34) & "printgroups" & Chr(34) & ": [" & szPrintGroupJson & "]"
                        Else
                            bError = True
                            szError = objPrintGroups.GetLastError.Description
                        End If
                        objPrintGroups.Close()
                        szGetPrintGroupJSON = szGetPrintGroupJSON & "}"

                        objResponse.AddResponseData(1, bError)
                        objResponse.AddResponseData(2, szError)
                        objResponse.AddResponseData(3, szGetPrintGroupJSON)
                        If bError = True Then
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "eGetPrintGroups Return: Error: " & szError)
                        Else
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "eGetPrintGroups Return: OK")
                        End If
                    Case cStockNetConnection.eJobCode.eGetReceipt
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "eGetReceipt")
                        Dim szGetReceiptJSON As String
                        Dim szPrintTextJSON As String

                        szGetReceiptJSON = ""
                        szPrintTextJSON = ""

                        szGetReceiptJSON = szGetReceiptJSON & "{"
                        Dim szTransGUID As String
                        Dim iTransPOS As Int32
                        Dim lPrinterNo As Int32
                        ' Field 3 carries the transaction GUID, field 4 the transaction position
                        ' and field 5 a printer number; a printer number of 0 or less returns the
                        ' receipt text without printing it.
                        szTransGUID = objReadRes.StringValue(3)
                        iTransPOS = objReadRes.IntValue(4)
                        lPrinterNo = objReadRes.IntValue(5)
                        If szTransGUID.Length > 0 Then
                            Dim objReceiptHistory As New cReceiptHistory
                            Dim objReceiptHistoryrec As New cReceiptHistoryRec
                            Dim objPrintDoc As New cPrintDocument
                            ' The receipt is found by GUID and position together, with quotes in
                            ' the GUID doubled for the SQL string; only the first matching row is
                            ' used.
                            If objReceiptHistory.Open("Select * From ReceiptHistory Where TransGUID='" & Replace(szTransGUID, "'", "''") & "' AND TransPos=" & iTransPOS, True) Then
                                If objReceiptHistory.EOF = False Then
                                    objReceiptHistoryrec.InitFromDatabase(objReceiptHistory)

                                    Dim szFile As String

                                    ' Saved receipts live under the application path in
                                    ' ReceiptHistory, in a folder named by MakeDateString from the
                                    ' sale date. The zip form is tried first and the plain text
                                    ' form only when no zip exists.
                                    szFile = gblOptions.szAppPath & "ReceiptHistory\" _
                                    & cUtilities.MakeDateString(objReceiptHistoryrec.m_dtSaleDate) _
                                    & "\" & objReceiptHistoryrec.m_szFileName & ".zip"

                                    Dim szLoadFile As String
                                    szLoadFile = ""

                                    If cUtilities.FileExists(szFile) Then
                                        szLoadFile = szFile
                                    Else
                                        szFile = gblOptions.szAppPath & "ReceiptHistory\" _
                                        & cUtilities.MakeDateString(objReceiptHistoryrec.m_dtSaleDate) _
                                        & "\" & objReceiptHistoryrec.m_szFileName & ".txt"

                                        If cUtilities.FileExists(szFile) Then
                                            szLoadFile = szFile
                                        End If
                                    End If

                                    If szLoadFile.Length > 0 Then
                                        If objPrintDoc.Load(szLoadFile) Then
                                            ' The print count is set one above the stored count
                                            ' before printing, so the printed copy carries its new
                                            ' count. Print returns False on failure and fills
                                            ' szError, which becomes the job's error.
                                            objPrintDoc.PrinterNo = lPrinterNo
                                            objPrintDoc.PrintCount = objReceiptHistoryrec.m_iPrintCount + 1
                                            If lPrinterNo > 0 Then
                                                bError = (Not objPrintDoc.Print(gblOptions.szAppPath, gblOptions.cThisECR, False, szError, 1))
                                            End If

                                            ' The document's text is rendered for the eRD600
                                            ' printer model with carriage-return line markers and
                                            ' then split on line feeds; each piece becomes one
                                            ' {"line": ...} object in the printText array.
                                            Dim arrText() As String = objPrintDoc.PrintText(Nothing, cPrinters.eNumPrinterModels.eRD600, False, cPrintDocument.eFormatLineEndMarker.eCr).Split(ControlChars.Lf)
                                            For I As Int32 = 0 To arrText.Length - 1
                                                If szPrintTextJSON.Length > 0 Then
                                                    szPrintTextJSON = szPrintTextJSON & ","
                                                End If
                                                szPrintTextJSON = szPrintTextJSON & "{"
                                                szPrintTextJSON = szPrintTextJSON & cUtilities.AddJSONField("line", arrText(I), True, False)
                                                szPrintTextJSON = szPrintTextJSON & "}"
                                            Next

                                            szGetReceiptJSON = szGetReceiptJSON & Chr(34) & "printText" & Chr(34) & ": [" & szPrintTextJSON & "]"
                                        Else
                                            bError = True
                                            szError = "Failed To Load File " & szLoadFile
                                        End If
                                    Else
                                        bError = True
                                        szError = "Receipt File Not Found"
                                    End If
                                Else
                                    bError = True
                                    szError = "Receipt Not Found"
                                End If
                            Else
                                bError = True
                                szError = "No GUID Supplied"
                            End If
                            ' The stored print count is only updated when a record was actually
                            ' read (ID above 0), a printer was asked for and nothing failed, so
                            ' returning receipt text alone never changes the count. For example a
                            ' stored count of 2 becomes 3 after one successful print.
                            objReceiptHistory.Close()
                            If objReceiptHistoryrec.m_lID > 0 Then
                                If lPrinterNo > 0 Then
                                    If bError = False Then
                                        objReceiptHistoryrec.m_iPrintCount = objPrintDoc.PrintCount
                                        objReceiptHistory.Execute("UPDATE ReceiptHistory SET PrintCount=" & objPrintDoc.PrintCount & " WHERE ID = " & objReceiptHistoryrec.m_lID, True)
                                    End If
                                End If
                            End If
                        Else
                            bError = True
                            szError = "No GUID Supplied"
                        End If

                        ' The closing brace is added on every path, so a failure still returns a
                        ' well-formed "{}" in slot 3.
                        szGetReceiptJSON = szGetReceiptJSON & "}"

                        objResponse.AddResponseData(1, bError)
                        objResponse.AddResponseData(2, szError)
                        objResponse.AddResponseData(3, szGetReceiptJSON)
                        If bError = True Then
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "eGetReceipt Return: Error: " & szError)
                        Else
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "eGetReceipt Return: OK")
                        End If
                    Case cStockNetConnection.eJobCode.eGetMedias

                        objPosData = New PosDataMedia

                    Case cStockNetConnection.eJobCode.eGetModifiers

                        objPosData = New PosDataModifier

                    Case cStockNetConnection.eJobCode.eGetPriceLevels

                        objPosData = New PosDataPriceLevel

                    Case cStockNetConnection.eJobCode.eGetAllergens

                        objPosData = New PosDataAllergen

                    Case cStockNetConnection.eJobCode.eGetDietarySuitability

                        objPosData = New PosDataDietarySuitability

                    Case cStockNetConnection.eJobCode.eConfiguration

                        objPosData = New PosDataConfiguration

                    Case cStockNetConnection.eJobCode.eValidateClerk
                        Dim szClerkCode As String
                        Dim eSignOnType As cStockNetConnection.enumSignOnType
                        ' Field 3 carries the clerk code and field 4 how it was entered; a PIN
                        ' code is converted to a number before the lookup, while Dallas and swipe
                        ' card codes are looked up as text.
                        szClerkCode = objReadRes.StringValue(3)
                        eSignOnType = objReadRes.IntValue(4)
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "eValidateClerk: " & szClerkCode & " Type: " & eSignOnType)
                        Dim objClerk As cClerkRec
                        objClerk = Nothing
                        Dim objDB As New cClerk
                        Dim szResultJSON As String
                        szResultJSON = ""
                        Dim objClerkSecurity As New cClerkSecurity
                        Dim objSecurityRec As cClerkSecurityRec
                        Dim objHHSecurityRec As cClerkSecurityRec
                        objSecurityRec = Nothing
                        objHHSecurityRec = Nothing
                        Select Case eSignOnType
                            Case cStockNetConnection.enumSignOnType.eClerkPin
                                objClerk = objDB.FindClerkBySignOnCode(cUtilities.StringToLong(szClerkCode))
                                If objClerk Is Nothing Then
                                    bError = True
                                    szError = "Clerk Not Found"
                                End If
                            Case cStockNetConnection.enumSignOnType.eDallas
                                objClerk = objDB.FindClerkByDallasCode(szClerkCode)
                                If objClerk Is Nothing Then
                                    bError = True
                                    szError = "Clerk Not Found"
                                End If
                            Case cStockNetConnection.enumSignOnType.eMagCode
                                objClerk = objDB.FindClerkBySwipeCardCode(szClerkCode)
                                If objClerk Is Nothing Then
                                    bError = True
                                    szError = "Clerk Not Found"
                                End If
                            Case Else
                                bError = True
                                szError = "Invalid SignOnType"
                        End Select
                        ' The JSON object is opened even when no clerk was found, so a failed
                        ' lookup returns "{}" in slot 3 alongside the error.
                        szResultJSON = szResultJSON & "{"
                        'add to json clerk
                        If objClerk IsNot Nothing Then
                            szResultJSON = szResultJSON & cUtilities.AddJSONField("ClerkID", objClerk.ClerkID, False, True)
                            szResultJSON = szResultJSON & cUtilities.AddJSONField("Name", objClerk.Description, True, True)
                            szResultJSON = szResultJSON & cUtilities.AddJSONField("Disabled", objClerk.ClerkDisabled, False, True)
                            szResultJSON = szResultJSON & cUtilities.AddJSONField("Training", objClerk.TrainingClerk, False, False)

                            ' The clerk's security level for the terminal is required: without it
                            ' the job fails with "Invalid Clerk Security Level", even though the
                            ' clerk fields are already in the JSON.
                            objSecurityRec = objClerkSecurity.FindCache(objClerk.GetSecurityLevel(False))
                            If objSecurityRec IsNot Nothing Then
                                szResultJSON = szResultJSON & ","
                                ' Writes the key with "{" as its value to open a nested
                                ' SecurityLevel object by hand; the closing brace is appended
                                ' after the last flag, so the fields between must stay in this
                                ' order.
                                szResultJSON = szResultJSON & cUtilities.AddJSONField("SecurityLevel", "{", False, False)
                                szResultJSON = szResultJSON & cUtilities.AddJSONField("AllowedSalesMode", objSecurityRec.m_bAllowedSalesMode, False, True)
                                szResultJSON = szResultJSON & cUtilities.AddJSONField("AllowErrorCorrectLastItem", objSecurityRec.m_bAllowedErrorCorrect, False, True)
                                szResultJSON = szResultJSON & cUtilities.AddJSONField("AllowErrorCorrectAllItems", objSecurityRec.m_bAllowedErrorCorrectAllItems, False, True)
                                szResultJSON = szResultJSON & cUtilities.AddJSONField("AllowErrorCorrectStoredItems", objSecurityRec.m_bAllowErrorCorrectStoredItems, False, True)
                                szResultJSON = szResultJSON & cUtilities.AddJSONField("AllowedRefund", objSecurityRec.m_bAllowedRefund, False, True)
                                szResultJSON = szResultJSON & cUtilities.AddJSONField("AllowZeroBalanceTransaction", objSecurityRec.m_bAllowZeroBalanceSale, False, True)
                                szResultJSON = szResultJSON & cUtilities.AddJSONField("AllowErrorCorrectServiceCharge", objSecurityRec.m_bAllowErrorCorrectServiceCharge, False, True)
                                szResultJSON = szResultJSON & cUtilities.AddJSONField("AllowErrorCorrectAfterSubTotal", objSecurityRec.m_bAllowErrorCorrectAfterSubTotal, False, True)
                                szResultJSON = szResultJSON & cUtilities.AddJSONField("AllowIncreaseTrackSpendLimit", objSecurityRec.m_bAllowincreaseTrackSpendLimit, False, True)
                                szResultJSON = szResultJSON & cUtilities.AddJSONField("PinEntryLogonDisabled", objSecurityRec.m_bPinEntryLogonDisabled, False, True)
                                szResultJSON = szResultJSON & cUtilities.AddJSONField("CompulsoryTableCovers", objSecurityRec.m_bCompulsoryTableCovers, False, True)
                                szResultJSON = szResultJSON & cUtilities.AddJSONField("CompulsoryTABCovers", objSecurityRec.m_bCompulsoryTabCovers, False, True)
                                szResultJSON = szResultJSON & cUtilities.AddJSONField("CompulsoryClerkCovers", objSecurityRec.m_bCompulsoryClerkCovers, False, False)
                                szResultJSON = szResultJSON & "}"
                                ' The handheld security level is optional: when it is not found
                                ' the SecurityLevelHandheld object is simply left out and no error
                                ' is raised.
                                objHHSecurityRec = objClerkSecurity.FindCache(objClerk.GetSecurityLevel(True))
                                If objHHSecurityRec IsNot Nothing Then
                                    szResultJSON = szResultJSON & ","
                                    szResultJSON = szResultJSON & cUtilities.AddJSONField("SecurityLevelHandheld", "{", False, False)
                                    szResultJSON = szResultJSON & cUtilities.AddJSONField("AllowedSalesMode", objHHSecurityRec.m_bAllowedSalesMode, False, True)
                                    szResultJSON = szResultJSON & cUtilities.AddJSONField("AllowErrorCorrectLastItem", objHHSecurityRec.m_bAllowedErrorCorrect, False, True)
                                    szResultJSON = szResultJSON & cUtilities.AddJSONField("AllowErrorCorrectAllItems", objHHSecurityRec.m_bAllowedErrorCorrectAllItems, False, True)
                                    szResultJSON = szResultJSON & cUtilities.AddJSONField("AllowErrorCorrectStoredItems", objHHSecurityRec.m_bAllowErrorCorrectStoredItems, False, True)
                                    szResultJSON = szResultJSON & cUtilities.AddJSONField("AllowedRefund", objHHSecurityRec.m_bAllowedRefund, False, True)
                                    szResultJSON = szResultJSON & cUtilities.AddJSONField("AllowZeroBalanceTransaction", objHHSecurityRec.m_bAllowZeroBalanceSale, False, True)
                                    szResultJSON = szResultJSON & cUtilities.AddJSONField("AllowErrorCorrectServiceCharge", objHHSecurityRec.m_bAllowErrorCorrectServiceCharge, False, True)
                                    szResultJSON = szResultJSON & cUtilities.AddJSONField("AllowErrorCorrectAfterSubTotal", objHHSecurityRec.m_bAllowErrorCorrectAfterSubTotal, False, True)
                                    szResultJSON = szResultJSON & cUtilities.AddJSONField("AllowIncreaseTrackSpendLimit", objHHSecurityRec.m_bAllowincreaseTrackSpendLimit, False, True)
                                    szResultJSON = szResultJSON & cUtilities.AddJSONField("PinEntryLogonDisabled", objHHSecurityRec.m_bPinEntryLogonDisabled, False, True)
                                    szResultJSON = szResultJSON & cUtilities.AddJSONField("CompulsoryTableCovers", objHHSecurityRec.m_bCompulsoryTableCovers, False, True)
                                    szResultJSON = szResultJSON & cUtilities.AddJSONField("CompulsoryTABCovers", objHHSecurityRec.m_bCompulsoryTabCovers, False, True)
                                    szResultJSON = szResultJSON & cUtilities.AddJSONField("CompulsoryClerkCovers", objHHSecurityRec.m_bCompulsoryClerkCovers, False, False)
                                    szResultJSON = szResultJSON & "}"
                                End If
                            Else
                                bError = True
                                szError = "Invalid Clerk Security Level"
                            End If

                        End If

                        szResultJSON = szResultJSON & "}"
                        objResponse.AddResponseData(1, bError)
                        objResponse.AddResponseData(2, szError)
                        objResponse.AddResponseData(3, szResultJSON)
                        If bError = True Then
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "ValidateClerk Return: Error: " & szError)
                        Else
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "ValidateClerk Return: OK")
                        End If
                    Case cStockNetConnection.eJobCode.eAddVoucher
                        Dim szOrderID As String
                        Dim eOrderType As cStockNetConnection.enumOrderType
                        ' Field 3 carries the order ID and field 4 the order type; the order
                        ' lookup runs before the voucher fields are read or checked, so a missing
                        ' voucher code still costs one lookup.
                        szOrderID = objReadRes.StringValue(3)
                        eOrderType = objReadRes.IntValue(4)

                        Dim objGetPepperOrder As cGetPepperOrdersResult
                        ' The same lookup by order type as in the add order job, except that
                        ' nothing is filtered as training, and a POS transaction order ID is
                        ' treated as a transaction GUID.
                        Select Case eOrderType
                            Case cStockNetConnection.enumOrderType.ePepper
                                objGetPepperOrder = GetOrders(szOrderID, cTransItem.eLineTypes.eKioskItem, False)
                            Case cStockNetConnection.enumOrderType.e5Loyalty
                                objGetPepperOrder = GetOrders(szOrderID, cTransItem.eLineTypes.e5Loyalty, False)
                            Case cStockNetConnection.enumOrderType.ePosTransaction
                                objGetPepperOrder = GetOrdersFromTransGUID(szOrderID, 0, False)
                            Case cStockNetConnection.enumOrderType.eTableCode
                                objGetPepperOrder = GetOrders(szOrderID, cTransItem.eLineTypes.eTableCode, False)
                            Case cStockNetConnection.enumOrderType.eTableReservation
                                objGetPepperOrder = GetOrdersFromTableRef(szOrderID, 0, False)
                            Case Else
                                objGetPepperOrder = GetOrders(szOrderID, cTransItem.eLineTypes.eKioskItem, False)
                        End Select
                        Dim szVoucherNumber As String
                        Dim eVoucherSystem As cRedeemWebVoucher.enumVoucherSystem
                        ' Field 5 carries the voucher number and field 6 the voucher system; a
                        ' zero voucher system is reported as "No Voucher Type".
                        szVoucherNumber = objReadRes.StringValue(5)
                        eVoucherSystem = objReadRes.IntValue(6)

                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "eAddVoucher: " & szVoucherNumber & " Type: " & eVoucherSystem)
                        If szVoucherNumber.Length > 0 Then
                            If eVoucherSystem <> Nothing Then
                                If objGetPepperOrder.m_bError = False Then
                                    ' Exactly one matching order must exist: none gives "Order Not
                                    ' Found" and more than one gives "Multiple Transactions Exist
                                    ' For The Order", so a voucher is never applied to a guessed
                                    ' transaction.
                                    If objGetPepperOrder.m_arrFoundOrders.Count > 0 Then
                                        If objGetPepperOrder.m_arrFoundOrders.Count = 1 Then
                                            objPepperOrder = objGetPepperOrder.m_arrFoundOrders(0)
                                            ' Transactions held on a Clerk track are refused here,
                                            ' unlike the add order and get transaction jobs, which
                                            ' accept Clerk tracks.
                                            If objPepperOrder.m_eTrackType <> cTransaction.eTrackType.Clerk Then
                                                Dim szTrackError As String = String.Empty
                                                Dim objTrans As cTransaction

                                                cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "Get Track: " & objPepperOrder.m_eTrackType & " Offset: " & objPepperOrder.m_lTrackOffset)
                                                ' The track is fetched using the found order's track
                                                ' type, offset, training flag and bill number, so
                                                ' the voucher lands on the transaction the lookup
                                                ' found.
                                                objTrans = objTracking.GetTrack(Nothing, False, objPepperOrder.m_eTrackType, objPepperOrder.m_lTrackOffset, False, False, objPepperOrder.m_bIsTraining, Nothing, Nothing, objPepperOrder.m_lBillNo, Nothing, String.Empty, String.Empty, True, False, False, Nothing, Nothing, Nothing, 0, objExternalAppClerk, Nothing, objEcr, True, szTrackError, Nothing, Nothing, Nothing, "StockNEt_OnDataRecieved", GetCurrentSession, gblOptions.szAppPath).m_objTrans
                                                If objTrans IsNot Nothing Then
                                                    objPepperOrder = objGetPepperOrder.m_arrFoundOrders(0)
                                                    ' Moves the opened transaction to the order's
                                                    ' position before redeeming, so the voucher applies
                                                    ' to that position rather than whichever position
                                                    ' the track opened on.
                                                    objTrans.TransactionPos = objPepperOrder.m_iTransPos

                                                    ' Slots 3 to 8 are taken from the transaction held
                                                    ' in the lookup result, not from the one just opened
                                                    ' by GetTrack.
                                                    objResponse.AddResponseData(3, objPepperOrder.m_objTrans.TrackType)
                                                    objResponse.AddResponseData(4, objPepperOrder.m_objTrans.Offset)
                                                    objResponse.AddResponseData(5, objPepperOrder.m_iTransPos)
                                                    objResponse.AddResponseData(6, objPepperOrder.m_objTrans.TransactionGUID)
                                                    objResponse.AddResponseData(7, objPepperOrder.m_objTrans.TransactionMode)
                                                    objResponse.AddResponseData(8, objPepperOrder.m_objTrans.RefundFlags.RefundType)

                                                    Dim szOrderJSON As String
                                                    ' Rebuilds order JSON from the found transaction and
                                                    ' decodes it into a fresh order object; that object
                                                    ' is only needed to give FinalStockNetConnectionProc
                                                    ' the order details.
                                                    szOrderJSON = objPepperOrder.m_objTrans.CreateOrderJSON(szOrderID, objPepperOrder.m_szUserID, objPepperOrder.m_iTransPos, objPepperOrder.m_szibsOrderID, objPepperInterface.LocationID, String.Empty, Nothing, True, False, Nothing, eOrderType, cTransaction.eTrackType.None, 0, String.Empty, Nothing, gblOptions.szVersionString, "", Nothing)
                                                    Dim objOrder As New cPepperRequests.cPosLinkOrder

                                                    objOrder.DecodeOrderJSON(szOrderJSON, objEcr, objExternalAppClerk)

                                                    Dim objKeyReturn As New KEYRETURN_STRUCT
                                                    objKeyReturn.szJournalText = String.Empty
                                                    objKeyReturn.szText = String.Empty
                                                    ' RedeemWebVoucherProc applies the voucher to the
                                                    ' opened transaction; a return code of 0 counts as
                                                    ' success, and any other code passes its text into
                                                    ' slot 2.
                                                    Dim objResult As cRedeemVoucherResult = RedeemWebVoucherProc(eVoucherSystem, Nothing, Nothing, objTrans, False, szVoucherNumber, True, objExternalAppClerk, objPOSLinkKeyEventArgs, Nothing, True, Nothing, Nothing, Nothing, objEcr, False)

                                                    objKeyReturn.iRetCode = objResult.iRetCode
                                                    objKeyReturn.szText = objResult.szText

                                                    If objKeyReturn.iRetCode = 0 Then
                                                        bError = False
                                                        szError = String.Empty
                                                    Else
                                                        bError = True
                                                        szError = objKeyReturn.szText
                                                    End If

                                                    ' The transaction is finished whether or not the
                                                    ' voucher was accepted, with the current error flag
                                                    ' and text passed in, and the resulting JSON is
                                                    ' returned in slot 9.
                                                    objProcResult = FinalStockNetConnectionProc(Nothing, Nothing, objTrans, objTracking, objEcr, objExternalAppClerk, objPOSLinkKeyEventArgs, bError, szError, True, 0, bResult, objOrder, objTabInterface, cLog.eLogType.ePosLinkLog, 0, 0, 0)

                                                    objResponse.AddResponseData(9, objProcResult.m_szJSON)
                                                Else
                                                    bError = True
                                                    If szTrackError.Length > 0 Then
                                                        szError = "Failed To Get Transaction: " & szTrackError
                                                    Else
                                                        szError = "Failed To Get Transaction"
                                                    End If
                                                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "Get Track Error: " & szError)
                                                End If

                                                objTracking.Disconnect()
                                                objTracking = Nothing

                                            Else
                                                bError = True
                                                szError = "You Cannot Update Clerk Transactions"
                                            End If
                                        Else
                                            bError = True
                                            szError = "Multiple Transactions Exist For The Order"
                                        End If
                                    Else
                                        bError = True
                                        szError = "Order Not Found"
                                    End If
                                Else
                                    bError = objGetPepperOrder.m_bError
                                    szError = objGetPepperOrder.m_szError
                                End If
                            Else
                                bError = True
                                szError = "No Voucher Type"
                            End If
                        Else
                            bError = True
                            szError = "No Voucher Code"
                        End If

                        objResponse.AddResponseData(1, bError)
                        objResponse.AddResponseData(2, szError)

                        If bError = True Then
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "AddVoucher Return: Error: " & szError)
                        Else
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "AddVoucher Return: OK")
                        End If

                    Case cStockNetConnection.eJobCode.ePayTransaction
                        Dim eTrackType As cTransaction.eTrackType
                        Dim lTrackOffset As Long
                        Dim lMediaNo As Long
                        Dim dValue As Double
                        Dim iTransPos As Int32

                        ' Fields 3 to 7 carry the track type, track offset, media number, payment
                        ' amount and transaction position. An unknown media number is rejected
                        ' before any track is opened.
                        eTrackType = objReadRes.LongValue(3)
                        lTrackOffset = objReadRes.LongValue(4)
                        lMediaNo = objReadRes.LongValue(5)
                        dValue = objReadRes.DoubleValue(6)
                        iTransPos = objReadRes.IntValue(7)

                        Dim objMedia As cMediaRec = New cMedia().FindCache(lMediaNo)
                        If objMedia IsNot Nothing Then

                            Dim szTrackError As String = String.Empty
                            Dim objTrans As cTransaction = objTracking.GetTrack(Nothing, False, eTrackType, lTrackOffset, False, False, False, Nothing, Nothing, -1, Nothing, String.Empty, String.Empty, True, False, False, Nothing, Nothing, Nothing, 0, objExternalAppClerk, Nothing, objEcr, True, szTrackError, Nothing, Nothing, Nothing, "StockNet_OnDataRecieved", GetCurrentSession, gblOptions.szAppPath).m_objTrans
                            If objTrans IsNot Nothing Then
                                ' The position must exist in the transaction and must not already
                                ' be cashed off; both failures still run
                                ' FinalStockNetConnectionError and return its JSON in slot 9.
                                If objTrans.TransactionPosExists(iTransPos) Then
                                    If objTrans.TransactionCashedOff(iTransPos) = False Then
                                        ' Selects the requested position so the slots written next
                                        ' and the payment added below refer to it.
                                        objTrans.TransactionPos = iTransPos

                                        objResponse.AddResponseData(5, objTrans.TransactionPos)
                                        objResponse.AddResponseData(6, objTrans.TransactionGUID)
                                        objResponse.AddResponseData(7, objTrans.TransactionMode)
                                        objResponse.AddResponseData(8, objTrans.RefundFlags.RefundType)

                                        ' The subtotal is prepared only when it has not been done
                                        ' yet, so a second payment on the same position does not
                                        ' prepare it again.
                                        If objTrans.DoneSubTotal = False Then
                                            PrepareSubTotal(Nothing, gblOptions.szAppPath, False, objTrans, objExternalAppClerk, Nothing, Nothing, Nothing, Nothing, objEcr, objPOSLinkKeyEventArgs, True, False, False, False, cLog.eLogType.None)
                                        End If

                                        Dim objAddedItem As cTransItem
                                        ' Adds the payment as a media line for the given amount,
                                        ' recorded with the ePosLink add source, the working
                                        ' terminal's location and the base currency.
                                        objAddedItem = objTrans.AddMedia(Nothing, CurrencySymbolFormatted, objMedia, dValue, objExternalAppClerk, objEcr, Nothing, Nothing, Nothing, 0, String.Empty, 0, Nothing, DateTime.MinValue, String.Empty, 0, String.Empty, String.Empty, String.Empty, 0, 0, 0, 0, String.Empty, 1, False, CLng(objEcr.EcrLocation), 0, cTransItem.eAddSource.ePosLink, String.Empty, String.Empty, 0, String.Empty, 0, 0, Nothing, String.Empty, BaseCurrency, Nothing, String.Empty, String.Empty, String.Empty, DateTime.MinValue, String.Empty, String.Empty, String.Empty, 0, String.Empty)

                                        Dim objOrder As New cPepperRequests.cPosLinkOrder
                                        ' The pay job receives no order JSON, so an order object
                                        ' is built from the transaction and position to give the
                                        ' final step its order details.
                                        objOrder.InitFromTrans(objTrans, iTransPos, cStockNetConnection.enumOrderType.ePosTransaction, objEcr, gblOptions.szVersionString, objExternalAppClerk)
                                        ' The payment amount is passed as the payments total;
                                        ' bResult, filled through this call, is returned in slot
                                        ' 10.
                                        objProcResult = FinalStockNetConnectionProc(objMedia, objAddedItem, objTrans, objTracking, objEcr, objExternalAppClerk, objPOSLinkKeyEventArgs, bError, szError, False, CDec(dValue), bResult, objOrder, objTabInterface, cLog.eLogType.ePosLinkLog, 0, 0, 0)
                                        objResponse.AddResponseData(9, objProcResult.m_szJSON)
                                        objResponse.AddResponseData(10, bResult)
                                    Else
                                        bError = True
                                        szError = "Transaction Already Finalised At This Position"
                                        objProcResult = FinalStockNetConnectionError(objTracking, objTrans, objExternalAppClerk, objEcr, bError, szError, Nothing, iTransPos, eReplyJob, Nothing)
                                        objResponse.AddResponseData(9, objProcResult.m_szJSON)
                                    End If
                                Else
                                    bError = True
                                    szError = "No Transaction At This Position"
                                    objProcResult = FinalStockNetConnectionError(objTracking, objTrans, objExternalAppClerk, objEcr, bError, szError, Nothing, iTransPos, eReplyJob, Nothing)
                                    objResponse.AddResponseData(9, objProcResult.m_szJSON)
                                End If

                            Else
                                ' An opened track that yields no transaction is reported with the
                                ' tracking error, or with "Transaction Not Started" when that text
                                ' is empty.
                                If szTrackError.Length = 0 Then
                                    szTrackError = "Transaction Not Started"
                                End If
                                bError = True
                                szError = szTrackError
                            End If
                            objTracking.Disconnect()
                            objTracking = Nothing

                        Else
                            bError = True
                            szError = "Invalid Media"
                        End If
                        objResponse.AddResponseData(1, bError)
                        objResponse.AddResponseData(2, szError)
                        If bError = True Then
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "PayTransaction Return: ERROR Error: " & szError)
                        Else
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "PayTransaction Return: OK")
                        End If
                    Case cStockNetConnection.eJobCode.eGetKioskOrders
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "In GetKioskOrders")
                        Dim szKioskOrderRef As String
                        Dim szKioskID As String
                        Dim iStatusCode As Int32

                        ' Fields 3 to 5 filter by order reference, kiosk ID and status code; an
                        ' empty text or a status of -1 or less turns that filter off, so all three
                        ' off lists every kiosk order.
                        szKioskOrderRef = objReadRes.StringValue(3)
                        szKioskID = objReadRes.StringValue(4)
                        iStatusCode = objReadRes.IntValue(5)

                        Dim objKiosk As New cKioskOrders
                        Dim szJSON As New StringBuilder
                        Dim szSelect As String = "Select * From " & objKiosk.TableName
                        Dim szWhere As String = String.Empty
                        ' Each filter adds " WHERE " first or " AND " after, with quotes doubled.
                        ' For example reference "A1", no kiosk ID and status 2 give " WHERE
                        ' KioskOrderRef='A1' AND StatusCode=2".
                        If szKioskOrderRef.Length > 0 Then
                            If szWhere.Length = 0 Then
                                szWhere = szWhere & " WHERE "
                            Else
                                szWhere = szWhere & " AND "
                            End If

                            szWhere = szWhere & "KioskOrderRef='" & Replace(szKioskOrderRef, "'", "''") & "'"
                        End If
                        If szKioskID.Length > 0 Then
                            If szWhere.Length = 0 Then
                                szWhere = szWhere & " WHERE "
                            Else
                                szWhere = szWhere & " AND "
                            End If
                            szWhere = szWhere & "KioskID='" & Replace(szKioskID, "'", "''") & "'"
                        End If
                        If iStatusCode > -1 Then
                            If szWhere.Length = 0 Then
                                szWhere = szWhere & " WHERE "
                            Else
                                szWhere = szWhere & " AND "
                            End If
                            szWhere = szWhere & "StatusCode=" & iStatusCode
                        End If
                        szSelect &= szWhere
                        If objKiosk.Open(szSelect, False) Then
                            If objKiosk.EOF = False Then
                                Do While objKiosk.EOF = False

                                    Dim objKioskRec As New cKioskOrders.cKioskOrdersRec
                                    objKioskRec.InitFromDataBase(objKiosk)
                                    ' Each order's transaction is read from
                                    ' KioskOrders\<TrackGUID>.bin under the application path; rows
                                    ' whose file is missing or fails to deserialize are skipped
                                    ' silently and add nothing to the reply.
                                    Dim szFileName As String = gblOptions.szAppPath & "KioskOrders" & "\" & objKiosk.StringValue("TrackGUID") & ".bin"
                                    If cUtilities.FileExists(szFileName) Then
                                        Dim objTrans As cTransaction
                                        ' Deserialize writes its error into szError even on rows
                                        ' that are then skipped, so slot 2 can carry text while
                                        ' slot 1 stays False.
                                        objTrans = cTransaction.Deserialize(szFileName, False, szError)
                                        If objTrans IsNot Nothing Then
                                            Dim objTotals As cGetTotalsResult
                                            Dim dTotalTakings As Double
                                            Dim dTotalDue As Double
                                            objTotals = objTrans.GetTotals(False)
                                            dTotalTakings = objTotals.m_dTotalTakings
                                            ' The amount still due is the sale total less takings;
                                            ' for example a sale total of 25.00 with 10.00 taken
                                            ' gives 15.00.
                                            dTotalDue = CDbl(objTotals.m_dSaleTotal) - dTotalTakings
                                            ' Despite the variable name the reply is not JSON:
                                            ' records are joined by "|" and each record holds 20
                                            ' comma-separated fields in the fixed order below,
                                            ' ending with the refund type and training flag. A
                                            ' text field containing a comma or "|" would shift the
                                            ' fields the caller reads.
                                            If szJSON.Length > 0 Then
                                                szJSON.Append("|")
                                            End If
                                            szJSON.Append(objKioskRec.KioskOrderRef & ",")
                                            szJSON.Append(objKioskRec.KioskID & ",")
                                            szJSON.Append(objKioskRec.KioskLocation & ",")
                                            szJSON.Append(objKioskRec.KPRemainTime & ",")
                                            szJSON.Append(objKioskRec.m_dCookingTimeMins & ",")
                                            szJSON.Append(objKioskRec.m_eKPStatus & ",")
                                            szJSON.Append(objKioskRec.m_eOrderType & ",")
                                            szJSON.Append(objKioskRec.m_eTrackType & ",")
                                            szJSON.Append(objKioskRec.m_iTerminalNo & ",")
                                            szJSON.Append(objKioskRec.m_szTrackGUID & ",")
                                            szJSON.Append(cUtilities.MakeJSONDateTime(objKioskRec.m_dtOrderTime, False) & ",")
                                            szJSON.Append(cUtilities.MakeJSONDateTime(objKioskRec.m_dtKPPrintTime, False) & ",")
                                            szJSON.Append(cUtilities.MakeJSONDateTime(objKioskRec.m_dtBusinessDate, False) & ",")
                                            szJSON.Append(cUtilities.MakeJSONDateTime(objKioskRec.m_dtCollectionTime, False) & ",")
                                            szJSON.Append(cUtilities.MakeJSONDateTime(objKioskRec.m_dtCollectedTime, False) & ",")
                                            szJSON.Append(objKioskRec.m_lTrackOffset & ",")
                                            szJSON.Append(objTotals.m_dSaleTotal & ",")
                                            szJSON.Append(dTotalDue & ",")
                                            szJSON.Append(objTrans.RefundFlags.RefundType & ",")
                                            szJSON.Append(objTrans.TrainingTrack)
                                        End If
                                    End If
                                    objKiosk.MoveNext()
                                Loop
                            Else
                                ' A query that matches no rows is reported as an error, "No
                                ' Orders", rather than as an empty list.
                                bError = True
                                szError = "No Orders"
                            End If
                        Else
                            bError = True
                            szError = objKiosk.GetLastError.Description
                        End If
                        objKiosk.Close()
                        objResponse.AddResponseData(1, bError)
                        objResponse.AddResponseData(2, szError)
                        objResponse.AddResponseData(3, szJSON.ToString)

                        If bError = True Then
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "GetKioskOrders Return: ERROR Error: " & szError)
                        Else
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "GetKioskOrders Return: OK")
                        End If

                    Case cStockNetConnection.eJobCode.eGetInStoreOrders
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "In GetInStoreOrders")
                        Dim szInstoreOrderRef As String
                        Dim szInstoreID As String
                        Dim iStatusCode As Int32

                        ' The in-store listing takes the same three fields as the kiosk listing,
                        ' but field 4 is read and never used as a filter; only the order ID and
                        ' status code narrow the query.
                        szInstoreOrderRef = objReadRes.StringValue(3)
                        szInstoreID = objReadRes.StringValue(4)
                        iStatusCode = objReadRes.IntValue(5)

                        Dim objInstore As New cInstoreOrders
                        Dim szJSON As New StringBuilder
                        Dim szSelect As String = "Select * From " & objInstore.TableName
                        Dim szWhere As String = String.Empty
                        If szInstoreOrderRef.Length > 0 Then
                            If szWhere.Length = 0 Then
                                szWhere = szWhere & " WHERE "
                            Else
                                szWhere = szWhere & " AND "
                            End If

                            szWhere = szWhere & "OrderId='" & Replace(szInstoreOrderRef, "'", "''") & "'"
                        End If

                        If iStatusCode > -1 Then
                            If szWhere.Length = 0 Then
                                szWhere = szWhere & " WHERE "
                            Else
                                szWhere = szWhere & " AND "
                            End If
                            szWhere = szWhere & "StatusCode=" & iStatusCode
                        End If
                        szSelect &= szWhere
                        If objInstore.Open(szSelect, False) Then
                            If objInstore.EOF = False Then
                                Do While objInstore.EOF = False

                                    Dim objInstoreRec As New cInstoreOrders.cInStoreOrdersRec
                                    objInstoreRec.InitFromDataBase(objInstore)
                                    ' The file location comes from cInstoreOrders.GetFileName
                                    ' instead of being built here as in the kiosk job.
                                    Dim szFileName As String = cInstoreOrders.GetFileName(gblOptions.szAppPath, objInstore.StringValue("TrackGUID"))
                                    If cUtilities.FileExists(szFileName) Then
                                        Dim objTrans As cTransaction
                                        objTrans = cTransaction.Deserialize(szFileName, False, szError)
                                        If objTrans IsNot Nothing Then
                                            Dim objTotals As cGetTotalsResult
                                            Dim dTotalTakings As Double
                                            Dim dTotalDue As Double
                                            objTotals = objTrans.GetTotals(False)
                                            dTotalTakings = objTotals.m_dTotalTakings
                                            dTotalDue = CDbl(objTotals.m_dSaleTotal) - dTotalTakings
                                            If szJSON.Length > 0 Then
                                                szJSON.Append("|")
                                            End If
                                            ' Same "|" and comma format as the kiosk listing but
                                            ' with 18 fields per record, since in-store rows have
                                            ' no kiosk ID or location.
                                            szJSON.Append(objInstoreRec.OrderId & ",")
                                            szJSON.Append(objInstoreRec.KPRemainTime & ",")
                                            szJSON.Append(objInstoreRec.m_dCookingTimeMins & ",")
                                            szJSON.Append(objInstoreRec.m_eKPStatus & ",")
                                            szJSON.Append(objInstoreRec.m_eOrderType & ",")
                                            szJSON.Append(objInstoreRec.m_eTrackType & ",")
                                            szJSON.Append(objInstoreRec.m_iTerminalNo & ",")
                                            szJSON.Append(objInstoreRec.m_szTrackGUID & ",")
                                            szJSON.Append(cUtilities.MakeJSONDateTime(objInstoreRec.m_dtOrderTime, False) & ",")
                                            szJSON.Append(cUtilities.MakeJSONDateTime(objInstoreRec.m_dtKPPrintTime, False) & ",")
                                            szJSON.Append(cUtilities.MakeJSONDateTime(objInstoreRec.m_dtBusinessDate, False) & ",")
                                            szJSON.Append(cUtilities.MakeJSONDateTime(objInstoreRec.m_dtCollectionTime, False) & ",")
                                            szJSON.Append(cUtilities.MakeJSONDateTime(objInstoreRec.m_dtCollectedTime, False) & ",")
                                            szJSON.Append(objInstoreRec.m_lTrackOffset & ",")
                                            szJSON.Append(objTotals.m_dSaleTotal & ",")
                                            szJSON.Append(dTotalDue & ",")
                                            szJSON.Append(objTrans.RefundFlags.RefundType & ",")
                                            szJSON.Append(objTrans.TrainingTrack)
                                        End If
                                    End If
                                    objInstore.MoveNext()
                                Loop
                            Else
                                bError = True
                                szError = "No Orders"
                            End If
                        Else
                            bError = True
                            szError = objInstore.GetLastError.Description
                        End If
                        objInstore.Close()
                        objResponse.AddResponseData(1, bError)
                        objResponse.AddResponseData(2, szError)
                        objResponse.AddResponseData(3, szJSON.ToString)

                        If bError = True Then
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "GetInStoreOrders Return: Error: " & szError)
                        Else
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "GetInStoreOrders Return: OK")
                        End If
                    Case cStockNetConnection.eJobCode.eGetKioskOrderDetail
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "In GetKioskOrders")
                        Dim szKioskOrderID As String
                        Dim szKioskID As String
                        ' Field 3 carries the kiosk order reference and field 4 the kiosk ID; both
                        ' must match a row for the order to be found.
                        szKioskOrderID = objReadRes.StringValue(3)
                        szKioskID = objReadRes.StringValue(4)

                        Dim objKiosk As New cKioskOrders
                        Dim szKioskOrderPath As String
                        Dim szTransJSON As String
                        szKioskOrderPath = gblOptions.szAppPath & "KioskOrders"
                        szTransJSON = String.Empty
                        If objKiosk.Open("Select * From " & objKiosk.TableName & " Where KioskOrderRef='" & Replace(szKioskOrderID, "'", "''") & "' AND KioskID='" & Replace(szKioskID, "'", "''") & "'", False) Then
                            If objKiosk.EOF = True Then
                                bError = True
                                szError = "Order " & szKioskOrderID & " Does Not Exist"
                            Else

                                Dim objKioskOrderRec As New cKioskOrders.cKioskOrdersRec
                                objKioskOrderRec.InitFromDataBase(objKiosk)

                                Dim fPath As String
                                fPath = szKioskOrderPath & "\" & objKiosk.StringValue("TrackGUID") & ".bin"
                                If cUtilities.FileExists(fPath) Then
                                    ' A file that fails to deserialize sets the error flag, and
                                    ' the message comes from Deserialize through szError.
                                    Dim objTrans As cTransaction = cTransaction.Deserialize(fPath, False, szError)
                                    If objTrans Is Nothing Then
                                        bError = True
                                    Else
                                        ' The saved transaction is turned into kiosk order JSON
                                        ' using the row's open state, kiosk ID and status code,
                                        ' and returned in slot 3.
                                        szTransJSON = objTrans.CreateOrderJSON(szKioskOrderID, "", objTrans.TransactionPos, objTrans.TransactionGUID, "", String.Empty, Nothing, objKioskOrderRec.IsOpen, False, Nothing, cStockNetConnection.enumOrderType.eKiosk, objTrans.TrackType, objTrans.Offset, objKioskOrderRec.KioskID, objKioskOrderRec.m_eStatusCode, gblOptions.szVersionString, "", Nothing)
                                    End If
                                Else
                                    bError = True
                                    szError = "Order Track Does Not Exist"
                                End If
                            End If
                        Else
                            bError = True
                            szError = objKiosk.GetLastError.Description
                        End If
                        objKiosk.Close()

                        objResponse.AddResponseData(1, bError)
                        objResponse.AddResponseData(2, szError)
                        objResponse.AddResponseData(3, szTransJSON)

                        If bError = True Then
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "GetKioskOrders Return: ERROR Error: " & szError)
                        Else
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "GetKioskOrders Return: OK")
                        End If
                    Case cStockNetConnection.eJobCode.eGetTransactionList
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "In GetTransactionList")
                        Dim eTrackType As cTransaction.eTrackType
                        Dim lTrackOffset As Long

                        ' Fields 3 and 4 carry the track type and offset whose transactions are
                        ' listed.
                        eTrackType = objReadRes.LongValue(3)
                        lTrackOffset = objReadRes.LongValue(4)

                        Dim objGetPepperOrder As cGetPepperOrdersResult
                        objGetPepperOrder = GetOrders(eTrackType, lTrackOffset)
                        Dim szJSON As New StringBuilder
                        If objGetPepperOrder.m_bError = False Then
                            ' A Nothing list is reported as "No Open Transactions", while an empty
                            ' list gives an empty slot 3 with no error.
                            If objGetPepperOrder.m_arrFoundOrders IsNot Nothing Then
                                For Each objOrder As cTransaction.cGetPepperOrderJsonResult In objGetPepperOrder.m_arrFoundOrders
                                    If objOrder.m_objTrans IsNot Nothing Then
                                        Dim objTotals As cGetTotalsResult
                                        ' Totals are taken for the listed position only, so each
                                        ' position in a shared track reports its own amount to pay
                                        ' and sale total.
                                        objTotals = objOrder.m_objTrans.GetTotalsForTransPos(objOrder.m_iTransPos)
                                        If szJSON.Length > 0 Then
                                            szJSON.Append("|")
                                        End If
                                        ' Each record has 10 comma-separated fields: track type,
                                        ' offset, GUID, position, mode, refund type, total to pay,
                                        ' sale total, locked flag and training flag; records are
                                        ' joined by "|".
                                        szJSON.Append(objOrder.m_eTrackType & ",")
                                        szJSON.Append(objOrder.m_lTrackOffset & ",")
                                        szJSON.Append(objOrder.m_objTrans.TransactionGUID & ",")
                                        szJSON.Append(objOrder.m_iTransPos & ",")
                                        szJSON.Append(objOrder.m_objTrans.TransactionMode & ",")
                                        szJSON.Append(objOrder.m_objTrans.RefundFlags.RefundType & ",")
                                        szJSON.Append(objTotals.m_dTotalToPay & ",")
                                        szJSON.Append(objTotals.m_dSaleTotal & ",")
                                        szJSON.Append(objOrder.m_bLocked & ",")
                                        szJSON.Append(objOrder.m_bIsTraining)
                                    End If
                                Next
                            Else
                                bError = True
                                szError = "No Open Transactions"
                            End If
                        Else
                            bError = True
                            szError = objGetPepperOrder.m_szError
                        End If

                        objResponse.AddResponseData(1, bError)
                        objResponse.AddResponseData(2, szError)
                        objResponse.AddResponseData(3, szJSON.ToString)

                        If bError = True Then
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "GetTransactionList Return: ERROR Error: " & szError)
                        Else
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "GetTransactionList Return: OK")
                        End If
                    Case cStockNetConnection.eJobCode.eGetTransaction
                        Dim eTrackType As cTransaction.eTrackType
                        Dim lTrackOffset As Long
                        Dim iTransPOS As Int32
                        Dim bLock As Boolean
                        ' Fields 3 to 6 carry the track type, offset, transaction position and a
                        ' lock flag; the lock flag is passed to GetTrack.
                        eTrackType = objReadRes.LongValue(3)
                        lTrackOffset = objReadRes.LongValue(4)
                        iTransPOS = objReadRes.IntValue(5)
                        bLock = objReadRes.BoolValue(6)
                        ' A track type of None or an offset of 0 or less is rejected before any
                        ' track is opened.
                        If eTrackType <> cTransaction.eTrackType.None Then
                            If lTrackOffset > 0 Then
                                ' For a Clerk track the offset is the clerk number, and a clone of
                                ' that clerk replaces the external application clerk before the
                                ' track is fetched.
                                If eTrackType = cTransaction.eTrackType.Clerk Then
                                    Dim objClerk As cClerkRec = New cClerk().FindCache(lTrackOffset)
                                    If objClerk IsNot Nothing Then
                                        objExternalAppClerk = objClerk.Clone
                                    Else
                                        bError = True
                                        szError = "Clerk Not Found"
                                    End If
                                End If
                                If bError = False Then
                                    Dim szTrackError As String = String.Empty
                                    Dim objTrans As cTransaction = objTracking.GetTrack(Nothing, False, eTrackType, lTrackOffset, False, False, bLock, Nothing, Nothing, -1, Nothing, String.Empty, String.Empty, True, False, False, Nothing, Nothing, Nothing, 0, objExternalAppClerk, Nothing, objEcr, True, szTrackError, Nothing, Nothing, Nothing, "StockNet_OnDataREcieved", GetCurrentSession, gblOptions.szAppPath).m_objTrans
                                    If objTrans IsNot Nothing Then
                                        If objTrans.TransactionPosExists(iTransPOS) = True Then

                                            objResponse.AddResponseData(5, iTransPOS)
                                            objResponse.AddResponseData(6, objTrans.TransactionGUID)
                                            objResponse.AddResponseData(7, objTrans.TransactionMode)
                                            objResponse.AddResponseData(8, objTrans.RefundFlags.RefundType)

                                            Dim szIbsOrderID As String
                                            Dim szUserID As String
                                            Dim szPepperSite As String
                                            szUserID = "0"
                                            szPepperSite = ""
                                            ' Defaults used when the transaction has no kiosk item
                                            ' line: user ID "0", an empty site, and the
                                            ' transaction's own GUID as the order key.
                                            szIbsOrderID = objTrans.TransactionGUID
                                            Dim objPepperItem As cTransItem
                                            ' When a kiosk item line exists, its user ID, location
                                            ' ID and line key replace those defaults in the order
                                            ' JSON.
                                            objPepperItem = objTrans.GetLineItem(cTransItem.eLineTypes.eKioskItem)
                                            If objPepperItem IsNot Nothing Then
                                                szUserID = objPepperItem.UserID
                                                szPepperSite = objPepperItem.PepperLocationID
                                                szIbsOrderID = objPepperItem.PepperLineKey
                                            End If
                                            Dim szOrderJSON As String
                                            ' The order JSON is built as an ePosTransaction order
                                            ' for the requested position and returned in slot 9.
                                            szOrderJSON = objTrans.CreateOrderJSON(String.Empty, szUserID, iTransPOS, szIbsOrderID, szPepperSite, String.Empty, Nothing, True, False, Nothing, cStockNetConnection.enumOrderType.ePosTransaction, objTrans.TrackType, objTrans.Offset, String.Empty, Nothing, gblOptions.szVersionString, "", Nothing)
                                            objResponse.AddResponseData(9, szOrderJSON)
                                        Else
                                            bError = True
                                            szError = "No Transaction At This Position"
                                        End If

                                        ' FinalStockNetConnectionError runs on both the found and
                                        ' the missing position paths, receiving the current error
                                        ' flag and text, and its result is not put into the reply.
                                        objProcResult = FinalStockNetConnectionError(objTracking, objTrans, objExternalAppClerk, objEcr, bError, szError, Nothing, iTransPOS, eReplyJob, Nothing)
                                    Else
                                        If szTrackError.Length = 0 Then
                                            szTrackError = "Transaction Not Started"
                                        End If
                                        bError = True
                                        szError = szTrackError
                                    End If
                                End If
                            Else
                                bError = True
                                szError = "No Track Offset"
                            End If
                        Else
                            bError = True
                            szError = "Invalid Track Type"
                        End If
                        ' Runs on every path of this job, including the early rejections where no
                        ' track was opened.
                        objTracking.Disconnect()
                        objTracking = Nothing

                        objResponse.AddResponseData(1, bError)
                        objResponse.AddResponseData(2, szError)

                        If bError = True Then
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "GetTransaction Return: ERROR Error: " & szError)
                        Else
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "GetTransaction Return: OK")
                        End If
                    Case cStockNetConnection.eJobCode.ePingTerminal
                        Dim iPauseMiliSec As Int32
                        ' Field 3 carries a pause in milliseconds. The version string goes into
                        ' slot 3, and a positive pause blocks this handler for that long before
                        ' the reply text is produced.
                        iPauseMiliSec = objReadRes.IntValue(3)
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "In PingTerminal")
                        objResponse.AddResponseData(1, bError)
                        objResponse.AddResponseData(2, szError)
                        objResponse.AddResponseData(3, gblOptions.szVersionString)
                        If iPauseMiliSec > 0 Then
                            System.Threading.Thread.Sleep(iPauseMiliSec)
                        End If

                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "Out PingTerminal")
                    Case cStockNetConnection.eJobCode.eGetOrder
                        Dim szOrderID As String
                        Dim eOrderType As cStockNetConnection.enumOrderType
                        ' Fields 3 and 4 carry the order ID and order type; unlike the add voucher
                        ' job, in-store orders are looked up through GetInStoreOrders.
                        szOrderID = objReadRes.StringValue(3)
                        eOrderType = objReadRes.IntValue(4)

                        Dim objGetPepperOrder As cGetPepperOrdersResult
                        Select Case eOrderType
                            Case cStockNetConnection.enumOrderType.ePepper
                                objGetPepperOrder = GetOrders(szOrderID, cTransItem.eLineTypes.eKioskItem, False)
                            Case cStockNetConnection.enumOrderType.e5Loyalty
                                objGetPepperOrder = GetOrders(szOrderID, cTransItem.eLineTypes.e5Loyalty, False)
                            Case cStockNetConnection.enumOrderType.ePosTransaction
                                objGetPepperOrder = GetOrdersFromTransGUID(szOrderID, 0, False)
                            Case cStockNetConnection.enumOrderType.eTableCode
                                objGetPepperOrder = GetOrders(szOrderID, cTransItem.eLineTypes.eTableCode, False)
                            Case cStockNetConnection.enumOrderType.eTableReservation
                                objGetPepperOrder = GetOrdersFromTableRef(szOrderID, 0, False)
                            Case cStockNetConnection.enumOrderType.eInStore
                                objGetPepperOrder = GetInStoreOrders(szOrderID, False)
                            Case Else
                                objGetPepperOrder = GetOrders(szOrderID, cTransItem.eLineTypes.eKioskItem, False)
                        End Select

                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "GetOrder: " & szOrderID & " Type: " & eOrderType)

                        If objGetPepperOrder.m_bError = False Then
                            ' As in the add voucher job, exactly one matching order is required;
                            ' none gives "No Transaction" and more than one gives "Multiple
                            ' Transactions Exist For The Order".
                            If objGetPepperOrder.m_arrFoundOrders.Count > 0 Then
                                If objGetPepperOrder.m_arrFoundOrders.Count = 1 Then
                                    objPepperOrder = objGetPepperOrder.m_arrFoundOrders(0)
                                    objResponse.AddResponseData(3, objPepperOrder.m_objTrans.TrackType)
                                    objResponse.AddResponseData(4, objPepperOrder.m_objTrans.Offset)
                                    objResponse.AddResponseData(5, objPepperOrder.m_iTransPos)
                                    objResponse.AddResponseData(6, objPepperOrder.m_objTrans.TransactionGUID)
                                    objResponse.AddResponseData(7, objPepperOrder.m_objTrans.TransactionMode)
                                    objResponse.AddResponseData(8, objPepperOrder.m_objTrans.RefundFlags.RefundType)

                                    Dim szOrderJSON As String
                                    ' Rebuilds the order's JSON from the found transaction with
                                    ' the interface's location ID and returns it in slot 9; no
                                    ' track is opened by this job.
                                    szOrderJSON = objPepperOrder.m_objTrans.CreateOrderJSON(szOrderID, objPepperOrder.m_szUserID, objPepperOrder.m_iTransPos, objPepperOrder.m_szibsOrderID, objPepperInterface.LocationID, String.Empty, Nothing, True, False, Nothing, eOrderType, cTransaction.eTrackType.None, 0, String.Empty, Nothing, gblOptions.szVersionString, "", Nothing)
                                    objResponse.AddResponseData(9, szOrderJSON)
                                Else
                                    bError = True
                                    szError = "Multiple Transactions Exist For The Order"
                                End If
                            Else
                                bError = True
                                szError = "No Transaction"
                            End If
                        Else
                            bError = objGetPepperOrder.m_bError
                            szError = objGetPepperOrder.m_szError
                        End If

                        objResponse.AddResponseData(1, bError)
                        objResponse.AddResponseData(2, szError)

                        If bError = True Then
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "GetOrder Return: ERROR Error: " & szError)
                        Else
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "GetOrder Return: OK")
                        End If

                    Case cStockNetConnection.eJobCode.eReleaseOrder
                        Dim szOrderID As String
                        Dim bAddToPOS As Boolean

                        ' Field 3 carries the held order ID and field 4 whether its items should
                        ' also be added to the transaction.
                        szOrderID = objReadRes.StringValue(3)
                        bAddToPOS = objReadRes.BoolValue(4)

                        Dim objActionHeldOrderResult As cStockNetConnection.cActionHeldOrderResult
                        ' The held order is acted on through the connection object itself, and its
                        ' result supplies the order, its transaction and the lookup details
                        ' written into slots 3 to 8.
                        objActionHeldOrderResult = objSockConnection.ActionHeldOrder(szOrderID, bAddToPOS)
                        If objActionHeldOrderResult.m_bError = False Then

                            objResponse.AddResponseData(3, objActionHeldOrderResult.m_objOrder.m_objPepperRes.m_objTrans.TrackType)
                            objResponse.AddResponseData(4, objActionHeldOrderResult.m_objOrder.m_objPepperRes.m_objTrans.Offset)
                            objResponse.AddResponseData(5, objActionHeldOrderResult.m_objOrder.m_objPepperRes.m_iTransPos)
                            objResponse.AddResponseData(6, objActionHeldOrderResult.m_objOrder.m_objPepperRes.m_objTrans.TransactionGUID)
                            objResponse.AddResponseData(7, objActionHeldOrderResult.m_objOrder.m_objPepperRes.m_objTrans.TransactionMode)
                            objResponse.AddResponseData(8, objActionHeldOrderResult.m_objOrder.m_objPepperRes.m_objTrans.RefundFlags.RefundType)

                            ' Items are only added when asked; an item error runs
                            ' FinalStockNetConnectionError and sets bError, which stops the normal
                            ' final step below.
                            If bAddToPOS Then
                                Dim objAddedItems As cAddJSONItemsToTransactionResult = Nothing
                                Try
                                    objAddedItems = AddJSONItemsToTransaction(objActionHeldOrderResult.m_objOrder.m_objOrder, gblOptions.szAppPath, objActionHeldOrderResult.m_objOrder.m_objTrans, objExternalAppClerk, objEcr, objPOSLinkKeyEventArgs, Nothing, Nothing, Nothing, Nothing, objTabInterface, cLog.eLogType.ePosLinkLog, False, objTabInterface.Flag1(cInterfaces.cTabPaymentsInterface.eNumFlags.BulkChargeHotelGuestsOnCheckIn), False)
                                Catch ex As Exception
                                    cUtilities.DoAssert(ex, cLog.eLogType.ePosLinkLog, gblOptions.szAppPath, "Crash In AddJSONItemsToTransaction")
                                    objAddedItems = New cAddJSONItemsToTransactionResult
                                    objAddedItems.AddError(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "", "Exception", "AddJSONItemsToTransaction Ex: " & ex.Message)
                                End Try
                                If objAddedItems.HasError Then
                                    bError = True
                                    szError = objAddedItems.m_szError
                                    objProcResult = FinalStockNetConnectionError(objTracking, objAddedItems.m_objOriginalTrans, objExternalAppClerk, objEcr, bError, szError, objActionHeldOrderResult.m_objOrder.m_objOrder, objActionHeldOrderResult.m_objOrder.m_objTrans.TransactionPos, eReplyJob, objAddedItems)
                                End If
                            End If

                            ' Without an item error the held order's transaction is finished
                            ' normally, with a payments total of 0 and no change counts.
                            If bError = False Then
                                objProcResult = FinalStockNetConnectionProc(Nothing, Nothing, objActionHeldOrderResult.m_objOrder.m_objTrans, objTracking, objEcr, objExternalAppClerk, objPOSLinkKeyEventArgs, bError, szError, objActionHeldOrderResult.m_objOrder.m_objOrder.IsOpen, 0, bResult, objActionHeldOrderResult.m_objOrder.m_objOrder, objTabInterface, cLog.eLogType.ePosLinkLog, 0, 0, 0)
                            End If
                            ' Either the error path or the normal final step has set objProcResult
                            ' by this point, so slot 9 always gets its JSON on the success branch
                            ' of ActionHeldOrder.
                            objResponse.AddResponseData(9, objProcResult.m_szJSON)
                        Else
                            bError = True
                            szError = objActionHeldOrderResult.m_szError
                        End If

                        objResponse.AddResponseData(1, bError)
                        objResponse.AddResponseData(2, szError)

                        If bError = True Then
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "ReleaseOrder Return: ERROR Error: " & szError)
                        Else
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "ReleaseOrder Return: OK")
                        End If
                        objTracking.Disconnect()
                        objTracking = Nothing
                    Case cStockNetConnection.eJobCode.eUpdateOrder
                        Dim szOrderJSON As String
                        Dim iHeldOrderID As Int32
                        Dim szIntegratorId As String
                        ' Field 3 carries the order JSON, field 4 a held order ID and field 5 an
                        ' integrator ID; a held order ID above 0 makes the job store a held order
                        ' instead of adding items.
                        szOrderJSON = cUtilities.StringtoString(objReadRes.StringValue(3))
                        iHeldOrderID = cUtilities.StringToInt(objReadRes.IntValue(4))
                        szIntegratorId = cUtilities.StringtoString(objReadRes.StringValue(5))

                        Dim objOrder As New cPepperRequests.cPosLinkOrder
                        Dim objDecode As cPepperRequests.cPosLinkOrder.cDecodePosLinkJSONResult = objOrder.DecodeOrderJSON(szOrderJSON, objEcr, objExternalAppClerk)

                        If szIntegratorId.Length > 0 Then
                            objOrder.IntegratorId = szIntegratorId
                        End If

                        If objDecode.m_bError = False Then
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "eUpdateOrder: " & szOrderJSON)

                            Dim objGetPepperOrder As cGetPepperOrdersResult
                            Select Case objOrder.OrderType
                                Case cStockNetConnection.enumOrderType.eKiosk
                                    If objOrder.DeviceID.Length = 0 Then
                                        objOrder.DeviceID = "0"
                                    End If
                                    'Need to just grab the orders from the Kiosk DataTable and check
                                    Dim objKiosk As New cKioskOrders
                                    ' An existing kiosk order is required: it must match both the
                                    ' order reference and the device ID, the latter defaulted to
                                    ' "0" above when empty.
                                    If objKiosk.Open("Select * From " & objKiosk.TableName & " Where KioskOrderRef='" & Replace(objOrder.OrderID, "'", "''") & "' AND KioskID='" & Replace(objOrder.DeviceID, "'", "''") & "'", False) Then
                                        If objKiosk.EOF = True Then
                                            bError = True
                                            szError = "Order " & objOrder.OrderID & " Does Not Exist"
                                        End If
                                    Else
                                        bError = True
                                        szError = objKiosk.GetLastError.Description
                                    End If
                                    objKiosk.Close()
                                    If bError = True Then
                                        ' GoTo jumps to the common reply code at the end of this
                                        ' job, which writes slots 1 and 2 and logs the outcome;
                                        ' the kiosk and in-store paths always leave through it.
                                        GoTo PosLinkUpdateOrderExit
                                    Else
                                        Dim objKioskArgs As New cGenericKiosk.KioskEventArgs(szOrderJSON, Nothing)
                                        Dim objKioskProcResult As ProcessKioskOrderProcResult = ProcessKioskOrderProc(objKioskArgs, objOrder, True, objEcr, objExternalAppClerk, cLog.eLogType.ePosLinkLog, gblOptions.szAppPath, eReplyJob, False, objSockConnection.VersionNo)
                                        bError = objKioskProcResult.m_bError
                                        szError = objKioskProcResult.m_szError
                                        objResponse.AddResponseData(3, objKioskProcResult.m_eTrackType)
                                        objResponse.AddResponseData(4, objKioskProcResult.m_lTrackOffset)
                                        objResponse.AddResponseData(9, objKioskProcResult.m_szJSON)
                                        GoTo PosLinkUpdateOrderExit
                                    End If

                                Case cStockNetConnection.enumOrderType.eInStore
                                    Dim objOrdersDb As New cInstoreOrders
                                    Dim objDBRec As cInstoreOrders.cInStoreOrdersRec
                                    objDBRec = Nothing
                                    ' An in-store order must already exist for the order ID and
                                    ' training flag before the processing procedure is called.
                                    objDBRec = objOrdersDb.GetOrder(objOrder.OrderID, objOrder.IsTraining)

                                    If objDBRec Is Nothing Then
                                        bError = True
                                        szError = "Order " & objOrder.OrderID & " Does Not Exist"
                                    End If
                                    If bError = True Then
                                        GoTo PosLinkUpdateOrderExit
                                    Else
                                        Dim objKioskArgs As New cGenericKiosk.KioskEventArgs(szOrderJSON, Nothing)
                                        Dim objKioskProcResult As ProcessKioskOrderProcResult = ProcessInStoreOrderProc(objKioskArgs, objOrder, True, objEcr, objExternalAppClerk, cLog.eLogType.ePosLinkLog, gblOptions.szAppPath, eReplyJob, False, objSockConnection.VersionNo)
                                        bError = objKioskProcResult.m_bError
                                        szError = objKioskProcResult.m_szError
                                        objResponse.AddResponseData(3, objKioskProcResult.m_eTrackType)
                                        objResponse.AddResponseData(4, objKioskProcResult.m_lTrackOffset)
                                        objResponse.AddResponseData(9, objKioskProcResult.m_szJSON)
                                        GoTo PosLinkUpdateOrderExit
                                    End If
                                Case Else
                                    ' The track checks match the add order job, but use the track
                                    ' type and offset decoded from the JSON, since this job has no
                                    ' separate track fields.
                                    Select Case objOrder.TrackType
                                        Case cTransaction.eTrackType.None
                                            bError = True
                                            szError = "TrackType Not Specified"
                                        Case cTransaction.eTrackType.Clerk
                                            If objOrder.OrderType <> cStockNetConnection.enumOrderType.ePosTransaction Then
                                                bError = True
                                                szError = "Clerk Type Not Allowed For OrderType " & objOrder.OrderType
                                            Else
                                                Dim objClerk As cClerkRec = New cClerk().FindCache(objOrder.TrackOffset)
                                                If objClerk IsNot Nothing Then
                                                    objExternalAppClerk = objClerk.Clone
                                                Else
                                                    bError = True
                                                    szError = "Clerk Not Found"
                                                End If
                                            End If
                                    End Select
                                    If bError = True Then
                                        GoTo PosLinkUpdateOrderExit
                                    End If
                                    Select Case objOrder.OrderType
                                        Case cStockNetConnection.enumOrderType.ePepper
                                            objGetPepperOrder = GetOrders(objOrder.OrderID, cTransItem.eLineTypes.eKioskItem, objOrder.IsTraining)
                                        Case cStockNetConnection.enumOrderType.e5Loyalty
                                            objGetPepperOrder = GetOrders(objOrder.OrderID, cTransItem.eLineTypes.e5Loyalty, objOrder.IsTraining)
                                        Case cStockNetConnection.enumOrderType.ePosTransaction
                                            objGetPepperOrder = GetOrders(objOrder.TrackType, objOrder.TrackOffset, objOrder.TransPos, objOrder.IsTraining)
                                        Case cStockNetConnection.enumOrderType.eTableCode
                                            objGetPepperOrder = GetOrders(objOrder.OrderID, cTransItem.eLineTypes.eTableCode, objOrder.IsTraining)
                                        Case cStockNetConnection.enumOrderType.eTableReservation
                                            ' For a reservation the search result's track type and
                                            ' offset are written back into the order object, so
                                            ' later steps use the table the reservation resolved
                                            ' to.
                                            objGetPepperOrder = GetOrdersFromTableRef(objOrder.TableRef, objOrder.TransPos, objOrder.IsTraining)
                                            objOrder.TrackType = objGetPepperOrder.m_eSearchType
                                            objOrder.TrackOffset = objGetPepperOrder.m_lSearchOffset
                                        Case Else
                                            objGetPepperOrder = GetOrders(objOrder.OrderID, cTransItem.eLineTypes.eKioskItem, objOrder.IsTraining)
                                    End Select
                                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "eUpdateOrder: " & szOrderJSON)

                                    If objGetPepperOrder.m_bError = False Then
                                        If objGetPepperOrder.m_arrFoundOrders.Count > 0 Then
                                            If objGetPepperOrder.m_arrFoundOrders.Count = 1 Then
                                                objPepperOrder = objGetPepperOrder.m_arrFoundOrders(0)
                                                ' An order whose transaction is already cashed off
                                                ' cannot be updated and is reported as "Transaction
                                                ' Already Finalised".
                                                If objPepperOrder.m_bCashedOff = False Then
                                                    If objDecode.m_bError = False Then
                                                        Dim szTrackError As String = String.Empty
                                                        Dim objTrans As cTransaction

                                                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "Get Track: " & objPepperOrder.m_eTrackType & " Offset: " & objPepperOrder.m_lTrackOffset)
                                                        ' The track is fetched with the found order's own
                                                        ' track type, offset, training flag and bill number.
                                                        objTrans = objTracking.GetTrack(Nothing, False, objPepperOrder.m_eTrackType, objPepperOrder.m_lTrackOffset, False, False, objPepperOrder.m_bIsTraining, Nothing, Nothing, objPepperOrder.m_lBillNo, Nothing, String.Empty, String.Empty, True, False, False, Nothing, Nothing, Nothing, 0, objExternalAppClerk, Nothing, objEcr, True, szTrackError, Nothing, Nothing, Nothing, "StockNEt_OnDataRecieved", GetCurrentSession, gblOptions.szAppPath).m_objTrans
                                                        If objTrans IsNot Nothing Then
                                                            objPepperOrder = objGetPepperOrder.m_arrFoundOrders(0)
                                                            ' Selects the order's position on the opened
                                                            ' transaction before any items or held order are
                                                            ' added.
                                                            objTrans.TransactionPos = objPepperOrder.m_iTransPos

                                                            objResponse.AddResponseData(3, objPepperOrder.m_objTrans.TrackType)
                                                            objResponse.AddResponseData(4, objPepperOrder.m_objTrans.Offset)
                                                            objResponse.AddResponseData(5, objPepperOrder.m_iTransPos)
                                                            objResponse.AddResponseData(6, objPepperOrder.m_objTrans.TransactionGUID)
                                                            objResponse.AddResponseData(7, objPepperOrder.m_objTrans.TransactionMode)
                                                            objResponse.AddResponseData(8, objPepperOrder.m_objTrans.RefundFlags.RefundType)

                                                            ' With a held order ID the order is stored through
                                                            ' AddHeldOrder on the connection, and slot 9 is not
                                                            ' written; only its error, if any, is reported.
                                                            If iHeldOrderID > 0 Then
                                                                Dim objAddHeldOrderResult As cStockNetConnection.cAddHeldOrderResult
                                                                objAddHeldOrderResult = objSockConnection.AddHeldOrder(iHeldOrderID, objOrder, objPepperOrder, objTrans, objExternalAppClerk, objEcr, eReplyJob)
                                                                If objAddHeldOrderResult.m_bError = True Then
                                                                    bError = True
                                                                    szError = objAddHeldOrderResult.m_szError
                                                                End If
                                                            Else
                                                                Dim objAddedItems As cAddJSONItemsToTransactionResult = Nothing
                                                                Try
                                                                    ' Without a held order ID the JSON items are added
                                                                    ' and the transaction finished exactly as in the add
                                                                    ' order job, with any exception turned into an error
                                                                    ' result.
                                                                    objAddedItems = AddJSONItemsToTransaction(objOrder, gblOptions.szAppPath, objTrans, objExternalAppClerk, objEcr, objPOSLinkKeyEventArgs, Nothing, Nothing, Nothing, Nothing, objTabInterface, cLog.eLogType.ePosLinkLog, False, objTabInterface.Flag1(cInterfaces.cTabPaymentsInterface.eNumFlags.BulkChargeHotelGuestsOnCheckIn), False)
                                                                Catch ex As Exception
                                                                    cUtilities.DoAssert(ex, cLog.eLogType.ePosLinkLog, gblOptions.szAppPath, "Crash In AddJSONItemsToTransaction")
                                                                    objAddedItems = New cAddJSONItemsToTransactionResult
                                                                    objAddedItems.AddError(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "", "Exception", "AddJSONItemsToTransaction Ex: " & ex.Message)
                                                                End Try
                                                                If objAddedItems.HasError Then
                                                                    bError = True
                                                                    szError = objAddedItems.m_szError
                                                                    objProcResult = FinalStockNetConnectionError(objTracking, objAddedItems.m_objOriginalTrans, objExternalAppClerk, objEcr, bError, szError, objOrder, objTrans.TransactionPos, eReplyJob, objAddedItems)
                                                                Else
                                                                    objProcResult = FinalStockNetConnectionProc(objAddedItems.m_objMediaRec, objAddedItems.m_objPaymentItem, objTrans, objTracking, objEcr, objExternalAppClerk, objPOSLinkKeyEventArgs, bError, szError, objOrder.IsOpen, objAddedItems.m_dTotalPayments, bResult, objOrder, objTabInterface, cLog.eLogType.ePosLinkLog, objAddedItems.m_iChanges, objAddedItems.m_iMediaChanges, objAddedItems.m_iItemEdits)
                                                                End If
                                                                objResponse.AddResponseData(9, objProcResult.m_szJSON)
                                                            End If

                                                        Else
                                                            bError = True
                                                            If szTrackError.Length > 0 Then
                                                                szError = "Failed To Get Transaction: " & szTrackError
                                                            Else
                                                                szError = "Failed To Get Transaction"
                                                            End If
                                                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "Get Track Error: " & szError)

                                                        End If

                                                        ' Runs whether or not the transaction was got, on
                                                        ' every path that reached GetTrack.
                                                        objTracking.Disconnect()
                                                        objTracking = Nothing

                                                    Else
                                                        bError = objDecode.m_bError
                                                        szError = objDecode.m_szError
                                                    End If
                                                Else
                                                    bError = True
                                                    szError = "Transaction Already Finalised"
                                                End If
                                            Else
                                                bError = True
                                                szError = "Multiple Transactions Exist For The Order"
                                            End If
                                        Else
                                            bError = True
                                            szError = "Order Not Found"
                                        End If
                                    Else
                                        bError = objGetPepperOrder.m_bError
                                        szError = objGetPepperOrder.m_szError
                                    End If
                            End Select
                        Else
                            bError = objDecode.m_bError
                            szError = objDecode.m_szError
                        End If
' Every path of the update order job ends here, including the GoTo exits of the kiosk, in-store
' and track-check paths.
PosLinkUpdateOrderExit:
                        objResponse.AddResponseData(1, bError)
                        objResponse.AddResponseData(2, szError)
                        If bError = True Then
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "UpdateOrder Return: ERROR Error: " & szError)
                        Else
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "UpdateOrder Return: OK")
                        End If
                    ' An unrecognised job code still produces a reply, with an error in slots 1
                    ' and 2.
                    Case Else
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "Unknown Job")
                        bError = True
                        szError = "Unknown Job"
                        objResponse.AddResponseData(1, bError)
                        objResponse.AddResponseData(2, szError)
                End Select

                ' Formatter jobs fill the response only here, after the job switch; every other
                ' job has already written its slots.
                If objPosData IsNot Nothing Then
                    objPosData.GetPosData(objResponse)
                End If

                ' The reply text is read once all slots are set and goes back through szReplyData;
                ' a Nothing reply is not logged at all.
                szReplyData = objResponse.ReplyData
                If szReplyData IsNot Nothing Then
                    If szReplyData.Length > 0 Then
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "ReplyData: " & szReplyData)
                    Else
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, "No Reply Data")
                    End If
                End If
            Else
                ' Empty request data is answered with an error in slots 1 and 2, while eReplyJob
                ' and szRequestID keep the values the caller passed in.
                bError = True
                szError = "Invalid Data"
                objResponse.AddResponseData(1, bError)
                objResponse.AddResponseData(2, szError)
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLinkLog, szError)
                szReplyData = objResponse.ReplyData
            End If

        End If
    End Sub

End Class
