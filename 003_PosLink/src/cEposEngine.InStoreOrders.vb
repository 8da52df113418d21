' Takes one in-store order request and either cancels the order or creates or updates its row in
' the in-store orders table. The order's live transaction is kept on disk as a .bin file under
' "InStoreOrders", named by the transaction GUID that the row stores in TrackGUID. A new order
' gets a fresh transaction that is serialized at once. The row and file are then reloaded, the
' bill number, order details, kitchen print time and JSON items are applied, and an order that is
' not left open is committed through ProcessMediaFinal. The transaction is then re-serialized and
' the row updated. bCalcOnly forces the new-order branch and skips serialization, reading the
' track file and the steps gated on it.
Imports System.IO
Imports EposDatabase.cTransaction
Imports EposDatabase.cOrders
Imports EposDatabase
Imports EposDatabase.cInterfaces
Imports CustomControl.CustomJournal
Imports CustomControl
Imports EposDatabase.cCashManagement
Imports HoneywellDriver.cHoneywell
Imports HoneywellDriver
Imports EposDatabase.cPayPoint
Imports SoapApis.cSOAPApis.PMSInHouseItem
Imports EposDatabase.cMediaRec
Imports System.Drawing.Imaging
Imports EposDatabase.cGlobalOptions
Imports System.Drawing.Drawing2D.PathPointType
Imports EposDatabase.cTables
Imports HoneywellDriver.cGoldParse
Imports PosLink.EngineEnums
Imports EposDatabase.cPendingVoid
Imports EposDatabase.cProductBase
Imports SoapApis.cSOAPApis
Imports EposDatabase.cReservations
Imports EposDatabase.cReceipt
Imports EposDatabase.cCustomer
Imports EposDatabase.cOnScreenKeys
Imports EposDatabase.cPrinters
Imports EposDatabase.cSalesBroadcast
Imports EposDatabase.cSeats
Imports EposDatabase.cOrderStatus
Imports PosLink.cPepperRequests
Imports EposDatabase.cPepperLoggedIn
Imports EposWebComms.cEposApiClient
Imports EposDatabase.cCardTypeControl
Imports System.Runtime.InteropServices
Imports CustomControl.frmKeypadcs
Imports EposDatabase.cKioskOrders
Imports EposWebComms
Imports EposDatabase.cGenericAPIKeys
Imports EposDatabase.cMenuItemModifyRules
Imports NWML
Imports Newtonsoft.Json
Imports EposDatabase.cSalesFromIntegration
Imports PosLink.cStockNetConnection
Imports PosLink.cEnumsAndTypes
Imports PosLink.cKioskBase
Imports System.ServiceProcess
Imports SingleInstancing
Imports EposDatabase.cGroups
Imports EposDatabase.cMediaGroups
Imports EposDatabase.cPOSButtonImages


Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Any error text written to objResult.m_szError also stops the later steps, because each stage
    ''' checks that the string is still empty. The result always carries the order JSON where a
    ''' transaction was reached, so callers get order state even on some failures.
    ''' </summary>
    Private Function ProcessInStoreOrderProc(ByRef e As cGenericKiosk.KioskEventArgs, _
                                             ByVal objPosLinkOrder As cPepperRequests.cPosLinkOrder, _
                                             ByVal bFromAPI As Boolean, _
                                             ByVal objEcr As EposDatabase.cECRRec, _
                                             ByVal objKioskClerk As cClerkRec, _
                                             ByVal eLogID As EposDatabase.cLog.eLogType, _
                                             ByVal szAppPath As String, _
                                             ByVal eStockNetJobCode As cStockNetConnection.eJobCode, _
                                             ByVal bCalcOnly As Boolean, _
                                             ByVal eVersionNo As cStockNetConnection.eVersion _
                                             ) As ProcessKioskOrderProcResult

        ' objResult gathers the error flag, error text, JSON and tracking details that are
        ' returned to the caller.
        Dim objResult As New ProcessKioskOrderProcResult

        Dim objInstoreOrders As New cInstoreOrders()
        Dim szReceiptText As String = String.Empty
        Dim bComplete As Boolean = False
        ' dAmountPayed is filled from ProcessMediaFinal or GetTotals but is not copied into
        ' objResult.
        Dim dAmountPayed As Double = 0F
        Dim eStatusCode As EposDatabase.cKioskOrders.cKioskOrdersRec.eStatusCode
        ' objDummyArgs is a blank key-event argument passed to engine hooks that normally run from
        ' keyboard input, so they can be reused for orders arriving without a key press.
        Dim objDummyArgs As New PosLinkKeyEventArgs

        ' The tab payments interface is picked by StockNet version; its Flag1(2) is later passed
        ' to OnCompleteOrderProc. Any version other than V1 or V2 falls back to the V1 interface.
        Dim objInterface As New EposDatabase.cInterfaces
        Dim objTabPaymentsInterface As cTabPaymentsInterface
        Select Case eVersionNo
            Case cStockNetConnection.eVersion.eV1
                objTabPaymentsInterface = objInterface.GetInterFace(EposDatabase.cInterfaces.eInterfaceType.eTAB_Payments)
            Case cStockNetConnection.eVersion.eV2
                objTabPaymentsInterface = objInterface.GetInterFace(EposDatabase.cInterfaces.eInterfaceType.eTAB_PaymentsV2)
            Case Else
                objTabPaymentsInterface = objInterface.GetInterFace(EposDatabase.cInterfaces.eInterfaceType.eTAB_Payments)
        End Select

        cLog.Log(szAppPath, eLogID, "In ProcessInStoreOrderProc" _
                                    & " CalcOnly: " & bCalcOnly _
                                    )
        ' An OrderID of "0" is treated the same as no ID, so it ends in the "No Order ID" error
        ' rather than creating a row keyed on "0".
        If (objPosLinkOrder.OrderID = "0") Then
            objPosLinkOrder.OrderID = ""
        End If
        If (objPosLinkOrder.OrderID.Length > 0) Then

            eStatusCode = objPosLinkOrder.OrderStatus
            ' A request whose OrderStatus equals 6 goes down the cancel path; every other status
            ' is processed as an order submission.
            If (eStatusCode = 6) Then
                ' CancelOrder returns its own error state and, when it found one, the order's
                ' transaction; the error fields are copied straight into the result.
                Dim objResult2 = objInstoreOrders.CancelOrder(szAppPath, objPosLinkOrder.OrderID)
                objResult.m_bError = objResult2.m_bError
                objResult.m_szError = objResult2.m_szError
                If (Not objResult2.m_objTransaction Is Nothing) Then
                    If (Not objResult2.m_bError) Then
                        ' See if we have a void backup sequence....
                        Dim objVoidItems = objResult2.m_objTransaction.VOIDTransaction(szAppPath, eLogID, Nothing, String.Empty, objKioskClerk, objEcr, Nothing, Nothing, Nothing, Nothing, 0, 0)
                        ' Do the backup void sequence here.
                        If (Not objVoidItems Is Nothing) Then
                            For Each objItem As cTransItem In objVoidItems
                                If (Not objItem Is Nothing) Then
                                    OnBeforeErrorCorrectItem(objEcr, Nothing, objItem, cTransItem.eCorrectionType.eCorrectLastItem, objKioskClerk, objDummyArgs, objResult2.m_objTransaction, Nothing, True, Nothing, Nothing, Nothing, True)
                                    OnAfterErrorCorrectItem(Nothing, objItem, cTransItem.eCorrectionType.eCorrectLastItem, True, False, False, objResult2.m_objTransaction, False, objKioskClerk, objDummyArgs, Nothing, True, False, False, Nothing, objEcr, Nothing, Nothing, Nothing, Nothing, True, 0, False, False)
                                End If
                            Next
                        End If
                    End If
                    ' The bill code text becomes the receipt text inside the cancel response JSON;
                    ' bComplete is still False here, so the JSON is built with its open flag True.
                    Dim szBillCode As String = DoPrintBillCode(objPosLinkOrder, objResult2.m_objTransaction, objKioskClerk, objEcr)
                    objResult.m_szJSON = objResult2.m_objTransaction.CreateOrderJSON(objPosLinkOrder.OrderID, objPosLinkOrder.UserID, objResult2.m_objTransaction.TransactionPos, objResult2.m_objTransaction.TransactionGUID, objPosLinkOrder.LocationID, String.Empty, Nothing, Not bComplete, False, Nothing, objPosLinkOrder.OrderType, objResult2.m_objTransaction.TrackType, objResult2.m_objTransaction.Offset, objPosLinkOrder.DeviceID, objResult2.m_eStatus, gblOptions.szVersionString, szBillCode, Nothing)
                End If
            Else
                ' The row is matched on both OrderId and the training flag, so a training order
                ' and a live order with the same ID are separate rows. Single quotes in the ID are
                ' doubled for the SQL literal, e.g. O'Neil becomes O''Neil.
                If (objInstoreOrders.Open("Select * From " & objInstoreOrders.TableName & " Where OrderId='" & Replace(objPosLinkOrder.OrderID, "'", "''") & "' AND Training=" & cRecordset.BoolToInt(objPosLinkOrder.IsTraining))) Then
                    ' szAppPath is joined without a separator, so it must already end with one for
                    ' the folder to sit inside the application directory.
                    Dim szParentDirectory As String = szAppPath & "InStoreOrders"
                    Dim szTrackGUID As String = String.Empty
                    Dim dtOrderTime As Date = Date.Now
                    ' The row's business date defaults to the terminal's business date. A
                    ' collection-from time with a year after 1900 overrides it, so a pre-order
                    ' collected on a later day is filed under that day; a year of 1900 or earlier
                    ' counts as unset.
                    Dim dtBusinessDay As Date = cUtilities.MakeDate(objEcr.BusinessDate.Day, objEcr.BusinessDate.Month, objEcr.BusinessDate.Year)
                    Dim objKioskTrans As cTransaction = Nothing
                    If (objPosLinkOrder.WebOrderCollectionTimeFrom.Year > 1900) Then
                        dtBusinessDay = cUtilities.MakeDate(objPosLinkOrder.WebOrderCollectionTimeFrom.Day, objPosLinkOrder.WebOrderCollectionTimeFrom.Month, objPosLinkOrder.WebOrderCollectionTimeFrom.Year)
                    End If

                    ' A missing row means a new order. Calc-only mode always takes the new-order
                    ' branch, even when a row exists, so the stored transaction is never loaded.
                    Dim bEOF As Boolean = objInstoreOrders.EOF
                    If (bCalcOnly) Then
                        bEOF = True
                    End If
                    If (bEOF) Then
                        ' An order with no tracking type becomes a staff clerk tab owned by the
                        ' kiosk clerk.
                        If (objPosLinkOrder.TrackType = eTrackType.eNone) Then
                            objPosLinkOrder.TrackType = eTrackType.eStaffClerk
                            objPosLinkOrder.TrackOffset = objKioskClerk.ClerkID
                        End If
                        ' The tracking clerk and the acting clerk start as the requested offset
                        ' and the kiosk clerk. For example, offset 0 falls back to the kiosk
                        ' clerk. Offset 12 found in the clerk cache makes clerk 12 both owner and
                        ' actor. Offset 12 not found keeps 12 as owner while the kiosk clerk still
                        ' acts.
                        Dim lTrackClerkNo As Long = objPosLinkOrder.TrackOffset
                        Dim lActingClerkNo As Long = objKioskClerk.ClerkID
                        If (objPosLinkOrder.TrackType = eTrackType.eStaffClerk) Then
                            If (lTrackClerkNo < 1) Then
                                lTrackClerkNo = objKioskClerk.ClerkID
                            Else
                                ' The cached clerk is cloned before it replaces objKioskClerk, so
                                ' later changes made through objKioskClerk in this method go to
                                ' the clone rather than the cache entry.
                                Dim objClerk As cClerkRec = (New cClerk).FindCache(lTrackClerkNo)
                                If (Not objClerk Is Nothing) Then
                                    objKioskClerk = objClerk.Clone
                                    lActingClerkNo = lTrackClerkNo
                                End If
                            End If
                            ' An order without its own clerk ID inherits the tracking clerk
                            ' number.
                            If (objPosLinkOrder.ClerkId < 1) Then
                                objPosLinkOrder.ClerkId = lTrackClerkNo
                            End If
                        End If
                        objKioskTrans = New cTransaction(objPosLinkOrder.TrackType, lTrackClerkNo, lActingClerkNo, objEcr.EcrNo, False, objEcr.EcrLocation, False, objPosLinkOrder.SeatingArea)

                        ' The new row is added even in calc-only mode, but the Update near the end
                        ' is skipped there, so nothing is written. TrackGUID is what later finds
                        ' the .bin file again.
                        objInstoreOrders.AddNew()
                        objInstoreOrders.SetFields("OrderId", objPosLinkOrder.OrderID)
                        objInstoreOrders.SetFields("BusinessDate", dtBusinessDay)
                        objInstoreOrders.SetFields("StatusCode", cKioskOrdersRec.eStatusCode.eEposPending)
                        objInstoreOrders.SetFields("OrderTime", dtOrderTime)
                        objInstoreOrders.SetFields("KPStatus", cKioskOrdersRec.eKPSendStatus.eKPNotSend)
                        objInstoreOrders.SetFields("IntegratorId", objPosLinkOrder.IntegratorId)
                        objInstoreOrders.SetFields("TrackGUID", objKioskTrans.TransactionGUID)
                        objInstoreOrders.SetFields("Training", objPosLinkOrder.IsTraining)

                        If Not (objKioskTrans Is Nothing) Then
                            objKioskTrans.OrderType = cTransaction.eNumOrderType.eInstore
                            ' Price level is set up before any seating area change, so that change
                            ' starts from the transaction's initial pricing.
                            cTracking.InitPriceLevel(Nothing, Nothing, objKioskTrans, Nothing, objKioskClerk, objEcr, Nothing, Nothing, Nothing)
                            ' The terminal's default seating area is applied only when the request
                            ' gave none; a requested area is applied later, after the file reload.
                            If (objKioskTrans.SeatingArea < 1) Then
                                If (objEcr.DefaultSeatArea > 0) Then
                                    ChangeSeatingArea(Nothing, objEcr.DefaultSeatArea, objKioskTrans, objKioskClerk, objEcr)
                                End If
                            End If
                            ' The track file path is built from the new transaction's GUID,
                            ' matching the TrackGUID stored in the row.
                            szTrackGUID = szParentDirectory & "\" & objKioskTrans.TransactionGUID & ".bin"
                            If Not (bCalcOnly) Then
                                ' The new transaction is written out straight away so the
                                ' file-exists check below finds it; a serialization error lands in
                                ' m_szError and stops all later steps.
                                objKioskTrans.Serialize(szTrackGUID, objResult.m_szError)
                            End If
                        End If
                    Else
                        ' For an existing row the stored status is kept in eStatusCode, and it is
                        ' what the JSON and the row get back unless the order completes this time.
                        eStatusCode = objInstoreOrders.IntValue("StatusCode")
                        szTrackGUID = szParentDirectory & "\" & objInstoreOrders.StringValue("TrackGUID") & ".bin"
                        ' Only a row with StatusCode 0 is reopened for editing; any other status
                        ' ends processing with an error naming that status, so finished orders
                        ' cannot be resubmitted.
                        If (objInstoreOrders.IntValue("StatusCode") = 0) Then
                            objInstoreOrders.Edit()
                        Else
                            objResult.m_szError = "Order Status " & cKioskOrdersRec.GetStatusString(objInstoreOrders.IntValue("StatusCode"))
                        End If
                    End If

                    If (objResult.m_szError.Length = 0) Then
                        If (szTrackGUID.Length > 0) Then
                            ' Both new and existing orders reload the transaction from disk here,
                            ' so the rest of the method always works on the serialized copy
                            ' outside calc-only mode.
                            Dim bFileExists As Boolean = cUtilities.FileExists(szTrackGUID)
                            If (bCalcOnly) Then
                                bFileExists = True
                            End If
                            If (bFileExists) Then
                                If Not (bCalcOnly) Then
                                    objKioskTrans = cTransaction.Deserialize(szTrackGUID, False, objResult.m_szError)
                                End If
                                If Not (objKioskTrans Is Nothing) Then
                                    objResult.m_eTrackType = objKioskTrans.TrackType
                                    objResult.m_lTrackOffset = objKioskTrans.Offset

                                    ' An existing row keeps its bill number; only a row without
                                    ' one, below 1, draws a new number.
                                    Dim lBillNo As Long = objInstoreOrders.LongValue("BillNo")
                                    If Not (bCalcOnly) Then
                                        If (lBillNo < 1) Then
                                            Dim objTracking As New cTracking
                                            ' The generic kiosk interface decides the numbering.
                                            ' Sequential uses the kiosk order counter capped at
                                            ' MaxBillNo, and same-as-live shares the normal
                                            ' billing numbers. Any other setting leaves lBillNo as
                                            ' read from the row.
                                            Dim eSequence As cInterfaces.cGenericKioskInterface.eOrderSequence = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eGenericKiosk).OrderSequence
                                            Select Case eSequence
                                                Case cInterfaces.cGenericKioskInterface.eOrderSequence.eSequencial
                                                    lBillNo = objTracking.NextNumber(EposDatabase.cControl.ControlTypes.eNextKioskOrderNo, cGlobalOptions.GetOption.MaxBillNo, objKioskClerk, objEcr, True, gblOptions.szAppPath)
                                                Case cInterfaces.cGenericKioskInterface.eOrderSequence.eSameAsLive
                                                    lBillNo = objTracking.NextNumber(EposDatabase.cControl.ControlTypes.eBillingNumbers, objKioskClerk, objEcr, True, gblOptions.szAppPath)
                                            End Select
                                            ' The numbering connection is released right after
                                            ' use, and a number is only stored when it is
                                            ' positive.
                                            objTracking.Disconnect()
                                            If (lBillNo > 0) Then
                                                objInstoreOrders.SetFields("BillNo", lBillNo)
                                            End If
                                        End If
                                        ' The web order details are copied from the request on
                                        ' every submission, so resubmitting an order overwrites
                                        ' them on both the transaction and the row.
                                        objKioskTrans.BillNo = lBillNo
                                        If (objPosLinkOrder.PosLocation > 0) Then
                                            objKioskTrans.Location = objPosLinkOrder.PosLocation
                                        End If
                                        objKioskTrans.WebOrderDisplayNo = objPosLinkOrder.WebOrderDisplayNo
                                        objKioskTrans.WebOrderName = objPosLinkOrder.WebOrderName
                                        objKioskTrans.WebOrderPhone = objPosLinkOrder.WebOrderPhone
                                        objKioskTrans.WebOrderType = objPosLinkOrder.WebOrderType
                                        objKioskTrans.WebOrderCollectionTimeFrom = objPosLinkOrder.WebOrderCollectionTimeFrom
                                        objKioskTrans.WebOrderCollectionTimeTo = objPosLinkOrder.WebOrderCollectionTimeTo
                                        objKioskTrans.IntegratorId = objPosLinkOrder.IntegratorId
                                        ' The transaction's cooking time is raised to the
                                        ' configured minimum. For example, a 5-minute order with a
                                        ' 10-minute minimum stores 10.
                                        Dim dCookingTimeMins As Double = objKioskTrans.CookingTimeMins
                                        If (dCookingTimeMins < cGlobalOptions.GetOption.MinCookingTimeMins) Then
                                            dCookingTimeMins = cGlobalOptions.GetOption.MinCookingTimeMins
                                        End If
                                        objInstoreOrders.SetFields("CookingTimeMins", dCookingTimeMins)
                                        objInstoreOrders.SetFields("OrderType", objPosLinkOrder.WebOrderType)
                                        objInstoreOrders.SetFields("TrackType", objKioskTrans.TrackType)
                                        objInstoreOrders.SetFields("TrackOffset", objKioskTrans.Offset)
                                        objInstoreOrders.SetFields("IntegratorId", objKioskTrans.IntegratorId)
                                        objInstoreOrders.SetFields("TerminalNo", objEcr.EcrNo) ' So orders can be linked to a Terminal
                                        objInstoreOrders.SetFields("DisplayOrderId", objPosLinkOrder.WebOrderDisplayNo)

                                        ' Without a usable collection-from time, the collection
                                        ' time falls back to the row's OrderTime, so an immediate
                                        ' order collects when it was placed.
                                        If (objPosLinkOrder.WebOrderCollectionTimeFrom.Year > 1900) Then
                                            objInstoreOrders.SetFields("CollectionTime", objPosLinkOrder.WebOrderCollectionTimeFrom)
                                        Else
                                            objInstoreOrders.SetFields("CollectionTime", objInstoreOrders.DateValue("OrderTime"))
                                        End If

                                        ' The kitchen print time is the collection time minus the
                                        ' stored cooking time. For example, collection at 18:30
                                        ' with 20 minutes cooking prints at 18:10.
                                        Dim dtCollectionTime As DateTime = objInstoreOrders.DateValue("CollectionTime")
                                        Dim dCalcCookingTimeMins As Double = objInstoreOrders.DoubleValue("CookingTimeMins") * -1
                                        Dim dtKPPrintTime As DateTime = dtCollectionTime.AddMinutes(dCalcCookingTimeMins)

                                        objInstoreOrders.SetFields("KPPrintTime", dtKPPrintTime)


                                        ' A requested seating area is applied only when it differs
                                        ' from the transaction's current one, avoiding a repeat
                                        ' area change on each resubmission.
                                        If (objPosLinkOrder.SeatingArea > 0) Then
                                            If (objPosLinkOrder.SeatingArea <> objKioskTrans.SeatingArea) Then
                                                ChangeSeatingArea(Nothing, objPosLinkOrder.SeatingArea, objKioskTrans, objKioskClerk, objEcr)
                                            End If
                                        End If
                                        objKioskTrans.TrainingTrack = objPosLinkOrder.IsTraining
                                        ' The refund flag decides whether the lines added next are
                                        ' booked as refunds or as sales.
                                        If (objPosLinkOrder.IsRefund) Then
                                            objKioskTrans.RefundFlags.SetRefundType(cTransItem.eRefundType.eRefund)
                                        Else
                                            objKioskTrans.RefundFlags.SetRefundType(cTransItem.eRefundType.eSale)
                                        End If


                                        ' When the request did not state CalcSubTotalAdjustments,
                                        ' it is switched on before items are added.
                                        If (objPosLinkOrder.CalcSubTotalAdjustmentsFieldSpecified = False) Then
                                            objPosLinkOrder.CalcSubTotalAdjustments = True
                                        End If

                                        Dim objResultAddItems As cAddJSONItemsToTransactionResult = Nothing
                                        ' A crash while adding items is turned into an error
                                        ' result, so processing continues into the error branch
                                        ' and still returns JSON instead of throwing to the
                                        ' caller.
                                        Try
                                            objResultAddItems = AddJSONItemsToTransaction(objPosLinkOrder, szAppPath, objKioskTrans, objKioskClerk, objEcr, objDummyArgs, Nothing, Nothing, Nothing, Nothing, Nothing, eLogID, False, False, True)
                                        Catch exp As Exception
                                            cUtilities.DoAssert(exp, eLogID, szAppPath, "Crash In AddJSONItemsToTransaction")
                                            objResultAddItems = New cAddJSONItemsToTransactionResult()
                                            objResultAddItems.AddError(szAppPath, eLogID, "", "Exception", "AddJSONItemsToTransaction Ex: " & exp.Message)
                                        End Try
                                        If Not objResultAddItems.HasError Then
                                            ' The uncorrected media sale lines are gathered once
                                            ' here and later handed to OnCompleteOrderProc when
                                            ' the order completes.
                                            Dim objCursor As ArrayList = objKioskTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.eMediaSale)
                                            cLog.Log(szAppPath, eLogID, "JSON Items Added")
                                            ' An order flagged as open stays a running tab: no
                                            ' subtotal or payment commit happens and only its
                                            ' totals are read.
                                            If Not objPosLinkOrder.IsOpen Then
                                                cLog.Log(szAppPath, eLogID, "Processing Commit")


                                                ' When the added items produced no tax sub-lines and
                                                ' no subtotal has been done, PrepareSubTotal is run
                                                ' so taxes exist before the payment is finalised.
                                                Dim bTaxFound As Boolean = True

                                                Dim objCursor1 As ArrayList = objKioskTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.eTaxSubLine)
                                                If (Not objCursor1 Is Nothing) Then
                                                    If (objCursor1.Count = 0) Then
                                                        bTaxFound = False
                                                    End If
                                                Else
                                                    bTaxFound = False
                                                End If

                                                If Not bTaxFound Then
                                                    cLog.Log(szAppPath, eLogID, "No Tax Sub Lines Found")
                                                    If Not (objKioskTrans.DoneSubTotal) Then
                                                        cLog.Log(szAppPath, eLogID, "PrepareSubTotal In FinalStockNetConnectionProc")
                                                        PrepareSubTotal(Nothing, szAppPath, False, objKioskTrans, objKioskClerk, Nothing, Nothing, Nothing, Nothing, objEcr, objDummyArgs, True, False, False, False)
                                                    End If
                                                End If
                                                ' Kitchen sending is deferred when the print time is
                                                ' still ahead. For example, a print time of 18:10 at
                                                ' 17:00 defers it, and the row's KPStatus is set to
                                                ' pending instead.
                                                Dim bDontSendToKPNow As Boolean = False
                                                If (dtCollectionTime.Year > 1900) Then
                                                    If (dtKPPrintTime > DateTime.Now) Then
                                                        bDontSendToKPNow = True
                                                    End If
                                                Else
                                                    bDontSendToKPNow = False
                                                End If


                                                If Not (bCalcOnly) Then
                                                    cLog.Log(szAppPath, eLogID, "ProcessMediaFinal Start DontSendToKPNow: " & bDontSendToKPNow)
                                                    ' ProcessMediaFinal applies the payment and media
                                                    ' record produced by the item step, passing the
                                                    ' deferral flag and the request's print option; its
                                                    ' result drives completion, receipt text and kitchen
                                                    ' status.
                                                    Dim objProcessMediaFinalResult As cProcessMediaFinalResult = ProcessMediaFinal(objEcr, szAppPath, Nothing, objKioskTrans, objResultAddItems.m_objMediaRec, False, -1, objResultAddItems.m_objPaymentItem, True, objKioskClerk, 0D, 0, Nothing, False, False, objDummyArgs, Nothing, True, True, Nothing, objPosLinkOrder.PosLocation, cTransItem.eAddSource.eKiosk, Nothing, Nothing, Nothing, False, bDontSendToKPNow, False, m_objTabNotifications, True, cStockNetConnection.enumOrderType.eKiosk, cPrinters.eNumPrinterModels.eUnknownPrinter, objPosLinkOrder.PrintOption)
                                                    bComplete = objProcessMediaFinalResult.m_bComplete
                                                    If bComplete Then
                                                        cLog.Log(szAppPath, eLogID, "ProcessMediaFinal End Complete")
                                                        ' KP status records what happened to the kitchen
                                                        ' send. It is pending when deferred, and sent when
                                                        ' something printed or no kitchen result came back.
                                                        ' When a kitchen result came back with nothing
                                                        ' printed, the printer is marked as not found.
                                                        If (bDontSendToKPNow) Then
                                                            objInstoreOrders.SetFields("KPStatus", cKioskOrdersRec.eKPSendStatus.eKPPending)
                                                        Else
                                                            If Not (objProcessMediaFinalResult.m_objKPResult Is Nothing) Then
                                                                If (objProcessMediaFinalResult.m_objKPResult.AnyThingSent) Then
                                                                    objInstoreOrders.SetFields("KPStatus", cKioskOrdersRec.eKPSendStatus.eKPSend)
                                                                Else
                                                                    objInstoreOrders.SetFields("KPStatus", cKioskOrdersRec.eKPSendStatus.eKPPrinterNotFound)
                                                                End If
                                                            Else
                                                                objInstoreOrders.SetFields("KPStatus", cKioskOrdersRec.eKPSendStatus.eKPSend)
                                                            End If
                                                        End If
                                                    Else
                                                        cLog.Log(szAppPath, eLogID, "ProcessMediaFinal End Not Complete")
                                                    End If
                                                    ' BusinessDate is written again after
                                                    ' ProcessMediaFinal, so the row keeps the date
                                                    ' chosen at the start of this call.
                                                    objInstoreOrders.SetFields("BusinessDate", dtBusinessDay)
                                                    ' An error return from ProcessMediaFinal becomes the
                                                    ' method's error, which stops the serialize and
                                                    ' Update steps at the end; otherwise its receipt
                                                    ' text is kept for the JSON.
                                                    If (objProcessMediaFinalResult.m_iRetCode = eNumRetCode.ResultError) Then
                                                        objResult.m_szError = objProcessMediaFinalResult.m_szText
                                                    Else
                                                        szReceiptText = objProcessMediaFinalResult.m_szReceiptText
                                                        If (objProcessMediaFinalResult.m_bComplete) Then
                                                            cLog.Log(szAppPath, eLogID, "Order Complete")
                                                        Else
                                                            cLog.Log(szAppPath, eLogID, "Order Not Yet Complete")
                                                        End If
                                                    End If
                                                    dAmountPayed = objProcessMediaFinalResult.m_dRoundedPayTotal
                                                    Dim dAmountLeft As Double = objProcessMediaFinalResult.m_dRoundedSaleTotal - objProcessMediaFinalResult.m_dRoundedPayTotal

                                                    ' Only a completed order gets the complete status
                                                    ' and the completion hook; an incomplete one keeps
                                                    ' its earlier status so it can be submitted again.
                                                    If bComplete Then
                                                        eStatusCode = cKioskOrdersRec.eStatusCode.eEposComplete
                                                        OnCompleteOrderProc(objTabPaymentsInterface.Flag1(2), objCursor, objKioskTrans, "ProcessInStoreOrderProc", gblOptions.cThisECR, "In Store")
                                                    End If
                                                Else
                                                    Dim objGetTotalsResult = objKioskTrans.GetTotals()
                                                    dAmountPayed = objGetTotalsResult.m_dTotalTakings
                                                    Dim dAmountLeft As Double = objGetTotalsResult.m_dSaleTotal
                                                End If

                                            Else
                                                ' A Open Tab
                                                If Not (objKioskTrans Is Nothing) Then
                                                    Dim objGetTotalsResult = objKioskTrans.GetTotals()
                                                    dAmountPayed = objGetTotalsResult.m_dTotalTakings
                                                    Dim dAmountLeft As Double = objGetTotalsResult.m_dSaleTotal
                                                End If
                                            End If

                                            cLog.Log(szAppPath, eLogID, "Setting Status")
                                            If Not (objKioskTrans Is Nothing) Then
                                                cLog.Log(szAppPath, eLogID, "CreateOrderJSON Start")
                                                ' Receipt text is cleared when the request asks for
                                                ' no printing. Otherwise the ProcessMediaFinal text
                                                ' is used, or a bill code is generated when that
                                                ' text is empty.
                                                If (objPosLinkOrder.PrintOption <> cPepperRequests.ePrintOption.eNone) Then
                                                    If (szReceiptText.Length = 0) Then
                                                        szReceiptText = DoPrintBillCode(objPosLinkOrder, objKioskTrans, objKioskClerk, objEcr)
                                                    End If
                                                Else
                                                    szReceiptText = ""
                                                End If
                                                ' Not bComplete tells the JSON whether the order is
                                                ' still open.
                                                objResult.m_szJSON = objKioskTrans.CreateOrderJSON(objPosLinkOrder.OrderID, objPosLinkOrder.UserID, objKioskTrans.TransactionPos, objKioskTrans.TransactionGUID, objPosLinkOrder.LocationID, String.Empty, Nothing, Not bComplete, False, Nothing, objPosLinkOrder.OrderType, objKioskTrans.TrackType, objKioskTrans.Offset, objPosLinkOrder.DeviceID, eStatusCode, gblOptions.szVersionString, szReceiptText, Nothing)
                                            End If
                                            ' For a new order that did not complete, eStatusCode
                                            ' still holds the zero default of an unassigned local,
                                            ' so the row is stored with status 0 and stays
                                            ' editable by a later call.
                                            objInstoreOrders.SetFields("StatusCode", eStatusCode)
                                        Else
                                            ' Item errors are returned along with JSON built from
                                            ' the partly filled transaction, including the
                                            ' per-item error list from the add step.
                                            objResult.m_bError = True
                                            objResult.m_szError = objResultAddItems.m_szError
                                            objResult.m_szJSON = objKioskTrans.CreateOrderJSON(objPosLinkOrder.OrderID, objPosLinkOrder.UserID, objKioskTrans.TransactionPos, objKioskTrans.TransactionGUID, objPosLinkOrder.LocationID, String.Empty, Nothing, Not bComplete, False, Nothing, objPosLinkOrder.OrderType, objKioskTrans.TrackType, objKioskTrans.Offset, objPosLinkOrder.DeviceID, eStatusCode, gblOptions.szVersionString, szReceiptText, objResultAddItems.m_arrErrors)
                                        End If
                                    Else
                                        objResult.m_bError = True
                                        objResult.m_szError = "Failed To Get Transaction"
                                    End If
                                Else
                                    ' Reached when no transaction object exists after the file
                                    ' step, for example when Deserialize returns Nothing.
                                    objResult.m_bError = True
                                    objResult.m_szError = "Track File Not Found"
                                End If
                            Else
                                ' Reached when the track file path does not exist on disk.
                                objResult.m_bError = True
                                objResult.m_szError = "No Track File"
                            End If
                        End If
                    End If

                    ' The transaction is saved before the row, and a serialization error blocks
                    ' the row update. This keeps the row from pointing at a track file that was
                    ' not written.
                    If (objResult.m_szError.Length = 0) Then
                        cLog.Log(szAppPath, eLogID, "At End No Error")
                        If Not (objKioskTrans Is Nothing) Then
                            If Not (bCalcOnly) Then
                                objKioskTrans.Serialize(szTrackGUID, objResult.m_szError)
                            End If
                        End If
                        If (objResult.m_szError.Length = 0) Then
                            If Not (bCalcOnly) Then
                                ' A failed Update turns into an error carrying the recordset's
                                ' last error description.
                                If Not (objInstoreOrders.Update()) Then
                                    objResult.m_bError = True
                                    objResult.m_szError = "Failed To Update InStore Order Table: " & objInstoreOrders.GetLastError.Description
                                End If
                            End If
                        End If
                    Else
                        cLog.Log(szAppPath, eLogID, "At End Error")
                    End If
                Else
                    objResult.m_bError = True
                    objResult.m_szError = "Failed To Open InStore Order Table: " & objInstoreOrders.GetLastError.Description
                End If
                ' The table is closed on both the success and the failed-open paths.
                objInstoreOrders.Close()
            End If
        Else
            objResult.m_bError = True
            objResult.m_szError = "No Order ID"
        End If

        ' Any error text found so far also sets the error flag, so callers can rely on m_bError
        ' alone.
        If (objResult.m_szError.Length > 0) Then
            objResult.m_bError = True
        End If
        cLog.Log(szAppPath, eLogID, "At End CreateResponseJSON Start")
        If (objResult.m_bError) Then
            cLog.Log(szAppPath, eLogID, "Out ProcessInstoreOrderProc Error: " & objResult.m_szError)
        Else
            cLog.Log(szAppPath, eLogID, "Out ProcessInStoreOrderProc No Error")
        End If

        ' After a successful real submission, an open in-store orders form is told to stop
        ' waiting. Errors from the cast or the flag are swallowed so the order result still
        ' returns.
        If Not (objResult.m_bError) Then
            If Not (bCalcOnly) Then
                Try
                    If (m_objCurrentSplitBill.m_eMode = eContainterForm.eShowInStoreOrders) Then
                        If Not (m_objCurrentSplitBillForm Is Nothing) Then
                            Try
                                CType(m_objCurrentSplitBillForm, frmInStoreOrders).BreakWait = True
                            Catch exp As Exception

                            End Try
                        End If
                    End If
                Catch exp As Exception
                    cUtilities.DoAssert(exp, eLogID, szAppPath, "Ex ProcessOrdersProc SplitBillForm")
                End Try

            End If
        End If
        ' The result is returned whether processing succeeded or failed; m_bError and m_szError
        ' tell the two apart.
        Return objResult
    End Function

End Class
