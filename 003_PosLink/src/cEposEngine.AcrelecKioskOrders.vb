' Handles the three events raised by the Acrelec kiosk object in m_objAcrelecKiosk, and writes
' every answer back through the ByRef event arguments. OnOrderSend gives the order a bill number
' if it lacks one and copies the order details onto its transaction. A completed order is then
' finalised through ProcessMediaFinal, which records its kitchen-print status; any other order is
' totalled and its bill is printed to text. OnValidateVouchers redeems pending EagleEye and
' StockNet vouchers in turn, stops at the first failure and reverses whatever it redeemed in that
' call. OnOrderStatus reports a fixed OK status along with the business date and the data version.
Option Explicit On
Option Strict On

Imports EposDatabase
Imports EposDatabase.FunctionFlags

Imports CustomControl
Imports EposComms

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Acrelec Self Order Kiosk"

    ''' <summary>
    ''' Takes the kiosk order in e.m_objKioskOrder and its working transaction in
    ''' e.m_objKioskOrderResult, and reports back through e: OrderComplete, BillText, AmountPaid,
    ''' AmountDue, TaxLines, TotalTax and the error fields.
    ''' </summary>
    Private Sub m_objAcrelecKiosk_OnOrderSend(sender As Object, ByRef e As cAcrelecKiosk.AcrelecAllocateOrderEventArgs) Handles m_objAcrelecKiosk.OnOrderSend

        Dim objInterface As cInterfaces.cAcrelecKioskInterface = CType((New cInterfaces).GetInterFace(cInterfaces.eInterfaceType.AcrelecKioskInterface), cInterfaces.cAcrelecKioskInterface)

        ' Only an order whose BillNo is zero or negative gets a new number. A number set by an
        ' earlier send is kept, so sending the same order again reuses it.
        If e.m_objKioskOrder.BillNo < 1 Then

            Dim objTracking As New cTracking
            ' The StockNetNumber sequence draws from the cOrderNumberCamefrom counter, bounded by
            ' the MaxBillNo option. Every other sequence draws from the cOrderNumber counter.
            Select Case objInterface.OrderSequence
                Case cInterfaces.cAcrelecKioskInterface.eOrderSequence.StockNetNumber
                    e.m_objKioskOrder.BillNo = objTracking.NextNumber(cControl.ControlTypes.cOrderNumberCamefrom, cGlobalOptions.GetOption.MaxBillNo, e.m_objKioskClerk, gblOptions.cThisECR, True, gblOptions.szAppPath)
                Case Else
                    e.m_objKioskOrder.BillNo = objTracking.NextNumber(cControl.ControlTypes.cOrderNumber, e.m_objKioskClerk, gblOptions.cThisECR, True, gblOptions.szAppPath)
            End Select

            objTracking.Disconnect()

            ' The number is saved to the kiosk order store only when allocation returned a
            ' positive value. Otherwise nothing is stored, and the next send tries to allocate
            ' again.
            If e.m_objKioskOrder.BillNo > 0 Then
                Dim objKiosk As New cKioskOrders
                objKiosk.UpdateBillNo(e.m_objKioskOrder)
            End If

        End If

        e.m_objKioskOrderResult.m_objTransaction.BillNo = e.m_objKioskOrder.BillNo

        e.m_objKioskOrderResult.m_objTransaction.WebOrderType = e.m_objKioskOrder.m_eOrderType

        ' Under StockNetNumber the transaction's WebOrderNo is left as it is; under any other
        ' sequence it mirrors the bill number.
        If objInterface.OrderSequence <> cInterfaces.cAcrelecKioskInterface.eOrderSequence.StockNetNumber Then
            e.m_objKioskOrderResult.m_objTransaction.WebOrderNo = e.m_objKioskOrder.BillNo
        End If

        ' When the kiosk supplies a display number, that number is shown instead, and the
        ' transaction's BillNo is reset to 0. The kiosk order itself keeps its allocated BillNo.
        ' DisplayOrderNo must not be Nothing here, because its Length is read.
        If e.m_objKioskOrder.DisplayOrderNo.Length > 0 Then
            e.m_objKioskOrderResult.m_objTransaction.WebOrderDisplayNo = e.m_objKioskOrder.DisplayOrderNo
            e.m_objKioskOrderResult.m_objTransaction.BillNo = 0
        End If

        ' The year test treats unset dates such as Date.MinValue, whose year is 1, as having no
        ' collection time. A real collection time becomes both ends of the collection window.
        If e.m_objKioskOrder.m_dtCollectionTime.Year > 2000 Then
            e.m_objKioskOrderResult.m_objTransaction.WebOrderCollectionTimeFrom = e.m_objKioskOrder.m_dtCollectionTime
            e.m_objKioskOrderResult.m_objTransaction.WebOrderCollectionTimeTo = e.m_objKioskOrder.m_dtCollectionTime
        End If

        ' A copy of the ECR record is used, so overrides from the kiosk comms app configuration
        ' apply to this call only and leave gblOptions.cThisECR unchanged.
        Dim objECR As cECRRec = gblOptions.cThisECR.CreateCopy
        Dim objAppConfig As cExternalAppConfiguration.cExterNalAppConfigRec = New cExternalAppConfiguration().FindCache(cExternalAppConfiguration.cExterNalAppConfigRec.eAppType.Acrelec_KioskComms)
        If Not (objAppConfig Is Nothing) Then
            objAppConfig.UpdateEcrRec(objECR)
        End If


        ' Only orders that the kiosk marks OrderComplete are finalised. Any other status goes to
        ' the Else branch, which totals and prints the bill.
        If e.m_objKioskOrder.m_eStatusCode = cKioskOrders.cKioskOrdersRec.eStatusCode.OrderComplete Then

            Dim bDontSendToKPNow = False

            ' Kitchen printing is deferred when a collection time is set and the KP print time has
            ' not yet passed. For example, a KP print time of 12:30 checked at 12:10 defers
            ' printing.
            If e.m_objKioskOrder.m_dtCollectionTime.Year > 1900 Then
                If e.m_objKioskOrder.m_dtKPPrintTime >= Date.Now Then
                    bDontSendToKPNow = True
                End If
            Else
                bDontSendToKPNow = False
            End If
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.HospButtons, "ProcessMediaFinal Start DontSendToKPNow: " & bDontSendToKPNow)
            Dim objESC As New PosLinkKeyEventArgs
            ' Finalises the transaction with its media record and media line item, on behalf of
            ' the kiosk clerk at e.m_iPosLocation, using the ECR copy built above.
            ' bDontSendToKPNow decides whether the kitchen is sent the order now.
            Dim objFinalResult As cProcessMediaFinalResult = ProcessMediaFinal(objECR, gblOptions.szAppPath, Nothing, e.m_objKioskOrderResult.m_objTransaction, e.m_objKioskOrderResult.m_objMediaRec, False, -1, e.m_objKioskOrderResult.m_objMediaLineItem, True,
                                                                               e.m_objKioskClerk, 0, 0, Nothing, False, False, objESC, Nothing, True, True, Nothing,
                                                                               e.m_iPosLocation, cTransItem.eAddSource.GroupOrder, Nothing, Nothing, Nothing, False, bDontSendToKPNow, False, m_objTabNotifications, True, cStockNetConnection.enumOrderType.eKiosk,
                                                                               cPrinters.eNumPrinterModels.SCO, cPepperRequests.ePrintOption.eNone)


            ' On an error only the error fields are set, and OrderComplete and BillText keep their
            ' values. Tax and amounts are still filled in below.
            If objFinalResult.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                e.m_objKioskOrderResult.m_bError = True
                e.m_objKioskOrderResult.m_szError = objFinalResult.m_szText
            Else
                e.OrderComplete = objFinalResult.m_bComplete
                e.BillText = objFinalResult.m_szReceiptText
                If e.OrderComplete Then
                    ' KP status rules: a deferred print gives PendingPrint; no KP result gives
                    ' Printed; a KP result with nothing sent gives Failed.
                    If bDontSendToKPNow Then
                        e.m_objKioskOrder.m_eKPStatus = cKioskOrders.cKioskOrdersRec.eKPSendStatus.PendingPrint
                    Else
                        If Not objFinalResult.m_objKPResult Is Nothing Then
                            If objFinalResult.m_objKPResult.AnyThingSent Then
                                e.m_objKioskOrder.m_eKPStatus = cKioskOrders.cKioskOrdersRec.eKPSendStatus.Printed
                            Else
                                e.m_objKioskOrder.m_eKPStatus = cKioskOrders.cKioskOrdersRec.eKPSendStatus.Failed
                            End If
                        Else
                            e.m_objKioskOrder.m_eKPStatus = cKioskOrders.cKioskOrdersRec.eKPSendStatus.Printed
                        End If
                    End If

                    ' The KP status is saved only once the order is complete.
                    Dim objKioskOrders As New cKioskOrders
                    objKioskOrders.UpdateKPStatus(e.m_objKioskOrder)

                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.HospButtons, "Order Complete DontSendToKPNow: " & bDontSendToKPNow & " KP Status: " & e.m_objKioskOrder.m_eKPStatus)
                Else

                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.HospButtons, "Order Not Yet Complete")

                End If
            End If
            e.TaxLines = objFinalResult.m_arrTaxLines
            If Not objFinalResult.m_arrTaxLines Is Nothing Then
                ' Each line's TotalTax is added onto whatever e.TotalTax already holds. For
                ' example, lines of 1.20 and 0.30 add 1.50.
                For Each objTaxLine As cTaxRatesRec In objFinalResult.m_arrTaxLines
                    e.TotalTax += CDec(objTaxLine.TotalTax)
                Next
            End If

            e.AmountPaid = objFinalResult.m_dRoundedPayTotal
            ' AmountDue is the rounded sale total minus the rounded payments. For example, a sale
            ' of 12.50 with 10.00 paid leaves 2.50 due.
            e.AmountDue = objFinalResult.m_dRoundedSaleTotal - objFinalResult.m_dRoundedPayTotal

            ' The transaction is written to the track file only when a path is given; a serialise
            ' error lands in m_szError.
            If Not e.m_objKioskOrderResult.m_szTrackFile Is Nothing AndAlso e.m_objKioskOrderResult.m_szTrackFile.Length > 0 AndAlso Not e.m_objKioskOrderResult.m_objTransaction Is Nothing Then
                e.m_objKioskOrderResult.m_objTransaction.Serialize(e.m_objKioskOrderResult.m_szTrackFile, e.m_objKioskOrderResult.m_szError)
            End If

        Else
            ' For orders that are not complete, AmountPaid is the total takings and AmountDue is
            ' the sale total minus those takings. No tax lines are returned.
            Dim objTotals As cGetTotalsResult = e.m_objKioskOrderResult.m_objTransaction.GetTotals(False)
            e.AmountPaid = CDec(objTotals.m_dTotalTakings)
            e.AmountDue = CDec(objTotals.m_dSaleTotal) - e.AmountPaid
            e.TaxLines = Nothing
            If Not e.m_objKioskOrderResult.m_szTrackFile Is Nothing AndAlso e.m_objKioskOrderResult.m_szTrackFile.Length > 0 AndAlso Not e.m_objKioskOrderResult.m_objTransaction Is Nothing Then
                ' The flag is cleared before both the bill print and the serialisation below, so
                ' both see it as False.
                e.m_objKioskOrderResult.m_objTransaction.Transaction.NeedSubAdjustmentRecalc = False
                Dim objPrintingResult As cPrinting.cPrintResult = cPrinting.PrintBill(Nothing, e.m_objKioskOrderResult.m_objTransaction, 1, False, e.m_objKioskClerk,
                                                                       False, cPrinting.eStubPrintOptions.AllStubData, True, 0, 0,
                                                                       Nothing, True, False, objECR, cPrinting.eNumSendType.ePrinter, True, Nothing, Nothing, Nothing, True, False)
                If Not objPrintingResult Is Nothing AndAlso Not objPrintingResult.PrintDocument Is Nothing Then
                    ' Renders the bill as text for the RXXXX model with CRLF line ends. If there
                    ' is no print result or print document, BillText keeps its earlier value.
                    e.BillText = objPrintingResult.PrintDocument.PrintText(Nothing, cPrinters.eNumPrinterModels.RXXXX, True, cPrintDocument.eFormatLineEndMarker.eCRLF)
                End If
                e.m_objKioskOrderResult.m_objTransaction.Serialize(e.m_objKioskOrderResult.m_szTrackFile, e.m_objKioskOrderResult.m_szError)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Redeems the order's vouchers against its transaction as a unit within one call: any failure
    ''' reverses every voucher redeemed in that call. Results are returned in e.VoucherLines and the
    ''' error fields.
    ''' </summary>
    Private Sub m_objAcrelecKiosk_OnValidateVouchers(sender As Object, ByRef e As cAcrelecKiosk.AcrelecAllocateOrderEventArgs) Handles m_objAcrelecKiosk.OnValidateVouchers
        If Not e.m_objKioskOrder.m_arrVoucherItems Is Nothing AndAlso e.m_objKioskOrder.m_arrVoucherItems.Length > 0 Then

            ' A voucher on an order that is not yet complete is redeemed as suspended; this flag
            ' is passed to both voucher systems.
            Dim bIsSuspended As Boolean = False
            If e.m_objKioskOrder.m_eStatusCode = cKioskOrders.cKioskOrdersRec.eStatusCode.OrderComplete Then
                bIsSuspended = False
            Else
                bIsSuspended = True
            End If
            If Not e.m_objKioskOrder.m_arrVoucherItems Is Nothing AndAlso e.m_objKioskOrder.m_arrVoucherItems.Length > 0 Then
                e.VoucherLines = New ArrayList
                Dim arrEagleEyeVouchersToReverse As New ArrayList
                Dim objECR As cECRRec = gblOptions.cThisECR.CreateCopy
                Dim objAppConfig As cExternalAppConfiguration.cExterNalAppConfigRec = New cExternalAppConfiguration().FindCache(cExternalAppConfiguration.cExterNalAppConfigRec.eAppType.Acrelec_KioskComms)
                If Not (objAppConfig Is Nothing) Then
                    objAppConfig.UpdateEcrRec(objECR)
                End If
                For Each objVoucherItem As cKioskOrders.cKioskOrdersRec.cKioskOrderVoucherItem In e.m_objKioskOrder.m_arrVoucherItems
                    ' Only Pending items that have a type are redeemed, and only these are added
                    ' to VoucherLines. Processed or Failed items from earlier calls are skipped.
                    ' The type match ignores case, and unknown types are ignored.
                    If objVoucherItem.m_eStatus = cKioskOrders.cKioskOrdersRec.cKioskOrderVoucherItem.eVoucherStatus.Pending Then
                        If objVoucherItem.m_szVoucherType.Length > 0 Then
                            Select Case objVoucherItem.m_szVoucherType.ToUpper
                                Case "EAGLEEYE"
                                    Dim objVoucherResult As cRedeemVoucherResult = RedeemWebVoucherEagleEye(Nothing, Nothing, e.m_objKioskOrderResult.m_objTransaction, objVoucherItem.m_szVoucherCode, False, e.m_objKioskClerk, Nothing, Nothing, True, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, e.m_objKioskOrder.m_iOnEcr, Nothing, Nothing, Nothing, cKeyboardWedge.ReaderTypes.NotSet, bIsSuspended, objECR)
                                    If objVoucherResult.iRetCode = eNumRetCode.ResultOK Then
                                        objVoucherItem.m_eStatus = cKioskOrders.cKioskOrdersRec.cKioskOrderVoucherItem.eVoucherStatus.Processed
                                        objVoucherItem.m_dValue = CDbl(objVoucherResult.TotalDisc)
                                        ' A successful redemption is remembered so it can be
                                        ' undone if a later voucher fails.
                                        arrEagleEyeVouchersToReverse.Add(objVoucherResult)
                                    Else
                                        objVoucherItem.m_eStatus = cKioskOrders.cKioskOrdersRec.cKioskOrderVoucherItem.eVoucherStatus.Failed
                                        objVoucherItem.m_szError = objVoucherResult.szText
                                        e.m_objKioskOrderResult.m_bError = True
                                        e.m_objKioskOrderResult.m_szError = objVoucherResult.szText
                                    End If
                                    e.VoucherLines.Add(objVoucherItem)
                                Case "STOCKNET"
                                    Dim objVoucherResult As cRedeemVoucherResult = RedeemWebVoucherStockLink(Nothing, Nothing, e.m_objKioskOrderResult.m_objTransaction, objVoucherItem.m_szVoucherCode, False, e.m_objKioskClerk, Nothing, Nothing, True, 0, Nothing, Nothing, Nothing, Nothing, objECR, bIsSuspended, cKeyboardWedge.ReaderTypes.NotSet)
                                    If objVoucherResult.iRetCode = eNumRetCode.ResultOK Then
                                        objVoucherItem.m_eStatus = cKioskOrders.cKioskOrdersRec.cKioskOrderVoucherItem.eVoucherStatus.Processed
                                        objVoucherItem.m_dValue = CDbl(objVoucherResult.TotalDisc)
                                        ' StockNet results go into the same list as EagleEye
                                        ' results; the reversal below chooses its method by
                                        ' m_eVoucherSystem.
                                        arrEagleEyeVouchersToReverse.Add(objVoucherResult)
                                    Else
                                        objVoucherItem.m_eStatus = cKioskOrders.cKioskOrdersRec.cKioskOrderVoucherItem.eVoucherStatus.Failed
                                        objVoucherItem.m_szError = objVoucherResult.szText
                                        e.m_objKioskOrderResult.m_bError = True
                                        e.m_objKioskOrderResult.m_szError = objVoucherResult.szText
                                    End If
                                    e.VoucherLines.Add(objVoucherItem)
                            End Select
                        End If
                    End If
                    ' Stops at the first failure, leaving later vouchers unprocessed. If m_bError
                    ' was already True on entry, the loop stops after its first item, and the
                    ' redemptions made so far are reversed.
                    If e.m_objKioskOrderResult.m_bError Then
                        Exit For
                    End If
                Next
                If e.m_objKioskOrderResult.m_bError Then
                    ' Every discount line of every voucher redeemed in this call is reversed
                    ' through its own voucher system.
                    For Each objEagleEyeVoucher As cRedeemVoucherResult In arrEagleEyeVouchersToReverse
                        Select Case objEagleEyeVoucher.m_eVoucherSystem
                            Case cRedeemWebVoucher.enumVoucherSystem.Stocknet
                                If Not objEagleEyeVoucher.m_arrDiscLines Is Nothing Then
                                    For Each objDiscLine As cTransItem In objEagleEyeVoucher.m_arrDiscLines
                                        ReverseStockNetVoucher(objDiscLine, objECR, True)
                                    Next
                                End If
                            Case cRedeemWebVoucher.enumVoucherSystem.EagleEye
                                If Not objEagleEyeVoucher.m_arrDiscLines Is Nothing Then
                                    For Each objDiscLine As cTransItem In objEagleEyeVoucher.m_arrDiscLines
                                        ReverseEagleEyeGift(objDiscLine, True, e.m_objKioskClerk)
                                    Next
                                End If
                        End Select
                    Next
                    ' Vouchers redeemed in this call have been reversed, so their lines go back to
                    ' Pending with no value.
                    For Each objVoucherLine As cKioskOrders.cKioskOrdersRec.cKioskOrderVoucherItem In e.VoucherLines
                        ' The failed line keeps its Failed status and its error text.
                        If objVoucherLine.m_eStatus = cKioskOrders.cKioskOrdersRec.cKioskOrderVoucherItem.eVoucherStatus.Processed Then
                            objVoucherLine.m_eStatus = cKioskOrders.cKioskOrdersRec.cKioskOrderVoucherItem.eVoucherStatus.Pending
                            objVoucherLine.m_dValue = 0
                        End If
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Always reports OK with empty reasons, plus the business date of this ECR. The data version
    ''' is set only while the kiosk object exists and is open; otherwise e keeps its value.
    ''' </summary>
    Private Sub m_objAcrelecKiosk_OnOrderStatus(sender As Object, ByRef e As cAcrelecKiosk.AcrelecStatusEventArgs) Handles m_objAcrelecKiosk.OnOrderStatus
        e.m_dtBusinessDay = gblOptions.cThisECR.BusinessDate
        e.m_szCustomerReason = String.Empty
        e.m_szTechnicalReason = String.Empty
        e.m_szStatus = "OK"

        If Not m_objAcrelecKiosk Is Nothing AndAlso m_objAcrelecKiosk.IsOpen Then
            e.m_dtDataVersion = m_objAcrelecKiosk.DataVersion
        End If
    End Sub

#End Region

End Class
