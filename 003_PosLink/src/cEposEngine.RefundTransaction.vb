' Turns lines chosen from an earlier sale into lines of the current refund transaction.
' RefundTransactionProc maps the search type to a query and opens the refund dialog. It then marks
' the transaction as a refund of the chosen sale and calls AddRefundToTransaction, so the refund
' flags are already set when media lines read IsRefund to pick their sign. AddRefundToTransaction
' records the sale's medias on the refund flags and rebuilds each selected line by its line type.
' For PLU lines and condiments it calls AddRefundAdjustments, which gathers each adjustment's
' refunded share into one Hashtable keyed like the item's own adjustment table. Once all lines are
' in, one discount line is made per entry in that table, and medias are tendered only when asked
' for.
Imports System.Security.Cryptography
Imports CustomControl
Imports EposDatabase.FunctionFlags
Imports EposDatabase
Imports PosLink.Voucher
Imports Newtonsoft
Imports PosLink.BarcodeEngine
Imports PosLink.CompatibilityEngine
Imports EposWebComms
Imports EposDatabase.FunctionFlags.cRedeemWebVoucher
Imports PosLink.ExternalDisplay
Imports System.Drawing
Imports PosLink.DeliveryBroker
Imports EposComms
Imports PosLink.CBOW
Imports System.Net.WebSockets
Imports SoapApis.ClientCBOW

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Functional Methods"

    ''' <summary>
    ''' Rebuilds the chosen lines of an earlier sale in objTrans. objPepperUser is passed ByVal, so
    ''' a Pepper customer line added here stays local and only stops this call from adding it twice.
    ''' bAddTax copies each line's recorded taxes back as manual taxes. bAddMedias subtotals the
    ''' transaction and tenders it to the sale's medias; RefundTransactionProc passes True and False
    ''' for these. An item whose record is Nothing, or whose line type has no case below, adds
    ''' nothing.
    ''' </summary>
    Public Sub AddRefundToTransaction(ByVal objTrans As cTransaction, objSelectedTrans As frmRefundTransaction.cSelectedTrans, objPepperUser As cTransItem, ByVal objJournal As CustomJournal, _
                                                     szPepperUserName As String, _
                                                     ByVal objCurrentClerk As cClerkRec, _
                                                     ByVal objThisECR As cECRRec, _
                                                     ByVal objRearDisplay As cRearDisplay, _
                                                     ByVal objCCTVDevice As cCCTVDevice, _
                                                     ByVal objSalesBroadcast As cSalesBroadcast, _
                                                     ByVal bAddTax As Boolean, _
                                                     szAppPath As String, _
                                                     ByRef objRearForm As frmRearScreen, _
                                                     ByVal bAddMedias As Boolean, _
                                                     bUnattended As Boolean, _
                                                     ByRef objKeyEventArgs As PosLinkKeyEventArgs)

        ' Adjustment totals across all refunded PLU lines and condiments, keyed as in each item's
        ' own adjustment table. AddRefundAdjustments fills it, and the transaction-level block
        ' after the item loop turns each entry into one discount line.
        Dim arrAdjustments As New Hashtable

        Dim objRefundPLU As frmRefundTransaction.cRefundItemRec
        Dim objAdjustmentRefund As frmRefundTransaction.cAdjustmentItemRec
        ' cPlu and cMedia are used here only for their FindCache lookups by number.
        Dim objPLU As New cPlu
        Dim objPLURec As cPluRec
        Dim objMedia As New EposDatabase.cMedia
        Dim objMediaRec As cMediaRec = Nothing
        Dim objLineItem As cTransItem = Nothing
        ' The sale's medias are recorded on the refund flags whether or not bAddMedias is set,
        ' keeping their card hash, references, voucher data, media type and original line number
        ' with the refund.
        If Not IsNothing(objSelectedTrans.m_arrMedias) Then
            For Each objRefundPLU In objSelectedTrans.m_arrMedias
                objTrans.RefundFlags.AddMedia(objRefundPLU.m_lPluNo, objRefundPLU.m_szDescription, _
                                              objRefundPLU.m_iVoucherSystem, objRefundPLU.m_szVoucherCode, Convert.ToDouble(objRefundPLU.m_dTotalValue), _
                                              objRefundPLU.m_dMediaBaseValue, objRefundPLU.m_lLineNum, objRefundPLU.m_eLineType, objRefundPLU.m_szCardNoHash, _
                                              objRefundPLU.m_szReference, objRefundPLU.m_szLinkedReference, objRefundPLU.m_eMediaType)
            Next
        End If

        ' An entry, or its m_objItem, may be Nothing; such entries are skipped and add no line.
        For Each objSelectedItem In objSelectedTrans.m_arrItems

            If objSelectedItem IsNot Nothing Then
                If objSelectedItem.m_objItem IsNot Nothing Then
                    ' The Pepper customer is added on the first item that has a user ID. After
                    ' that, objPepperUser holds the returned line and later items skip the call;
                    ' if the call returns Nothing, the next item calls it again.
                    If objSelectedTrans.m_szPepperUserID.Length > 0 AndAlso IsNothing(objPepperUser) Then
                        objPepperUser = objTrans.AddPepperCustomer(objJournal, "", 0, objSelectedTrans.m_szPepperUserID, szPepperUserName, 0, 0, "", objThisECR, objCurrentClerk, _
                                                                   objRearForm, Nothing, Nothing, Nothing, 0, Nothing, objSelectedTrans.m_szPepperOrderID, , , , , , True)
                    End If
                    ' Cleared for each item so the shared tail after the Select only touches a
                    ' line made for this item, never one left from the previous item.
                    objLineItem = Nothing
                    Select Case objSelectedItem.m_objItem.m_eLineType


                        ' Gift card sales are re-added at their refund value, with the card number
                        ' and reason code used on the sale.
                        Case cTransItem.eLineTypes.GiftCardSale
                            objLineItem = objTrans.AddGiftCardSale(objJournal, CurrencySymbolFormatted, Convert.ToDouble(objSelectedItem.m_objItem.m_dRefundValue), _
                                                           objCurrentClerk, objThisECR, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, , objSelectedItem.m_objItem.m_szCardNoUsed, _
                                                           objSelectedItem.m_objItem.m_lReasonCode)
                            If Not IsNothing(objLineItem) Then objLineItem.OriginalLineNum = objSelectedItem.m_objItem.m_lLineNum

                        Case cTransItem.eLineTypes.PLU

                            ' A PLU missing from the cache can still be refunded: a bare record
                            ' carrying only the number and description is built, so the line keeps
                            ' the name shown on the sale.
                            objPLURec = objPLU.FindCache(objSelectedItem.m_objItem.m_lPluNo)
                            If objPLURec Is Nothing Then
                                objPLURec = New cPluRec
                                objPLURec.m_lPluNo = objSelectedItem.m_objItem.m_lPluNo
                                objPLURec.Description = objSelectedItem.m_objItem.m_szDescription
                            End If

                            ' Quantity and value come from the refund figures chosen in the dialog
                            ' (m_iRefundQty, m_dRefundValue), not the sale's own. Price level,
                            ' card number, weight, modifier, manager override, description,
                            ' location and seating area are copied from the sale's line.
                            objLineItem = AddPLUToTransaction(objTrans, objJournal, CurrencySymbol, objSelectedItem.m_objItem.m_iRefundQty, 0, objPLURec, _
                                                              Convert.ToDouble(objSelectedItem.m_objItem.m_dRefundValue), objCurrentClerk, objThisECR, , , , , True, , _
                                                              objSelectedItem.m_objItem.m_iPriceLevel, , , , , , , , , objSelectedItem.m_objItem.m_szCardNoUsed, , objSelectedItem.m_objItem.m_dWeight, _
                                                              objSelectedItem.m_objItem.m_iModifierNo, , , , , , , , , , , , , _
                                                              objSelectedItem.m_objItem.m_iManagerOveride, , objSelectedItem.m_objItem.m_szDescription, , objThisECR.EcrLocation, , , , , , , , , , , _
                                                              objSelectedItem.m_objItem.m_iSeatingArea, True)
                            If Not IsNothing(objLineItem) Then
                                ' OriginalLineNum ties the new line back to its line in the sale.
                                objLineItem.OriginalLineNum = objSelectedItem.m_objItem.m_lLineNum

                                'fetch the list of adjustments that this item is associated to and adjust accordingly
                                AddRefundAdjustments(objTrans, objLineItem, objSelectedItem.m_objItem, arrAdjustments)

                                ' Add on the "FiscalDocRef" if they are present
                                If Not objSelectedItem.m_objItem.m_objFiscalRec Is Nothing Then
                                    ' The fiscal document reference of the sale's line is copied
                                    ' field by field. The revision is held as a string on the
                                    ' record and converted with StringToLong, and the book date is
                                    ' held as ticks and turned back into a date.
                                    objLineItem.FiscalDocRef = New cDocumentReference
                                    objLineItem.FiscalDocRef.PositionNumber = objSelectedItem.m_objItem.m_objFiscalRec.m_lPositionNumber
                                    objLineItem.FiscalDocRef.StoreNumber = objSelectedItem.m_objItem.m_objFiscalRec.m_szStoreNumber
                                    objLineItem.FiscalDocRef.TerminalNumber = objSelectedItem.m_objItem.m_objFiscalRec.m_szTerminalNumber
                                    objLineItem.FiscalDocRef.DocumentType = objSelectedItem.m_objItem.m_objFiscalRec.m_iDocumentType
                                    objLineItem.FiscalDocRef.DocumentNumber = objSelectedItem.m_objItem.m_objFiscalRec.m_szDocumentNumber
                                    objLineItem.FiscalDocRef.FiscalDocumentRevision = cUtilities.StringToLong(objSelectedItem.m_objItem.m_objFiscalRec.m_szFiscalDocumentNumber)
                                    objLineItem.FiscalDocRef.DocumentGuid = objSelectedItem.m_objItem.m_objFiscalRec.m_szDocumentGuid
                                    objLineItem.FiscalDocRef.DocumentId = objSelectedItem.m_objItem.m_objFiscalRec.m_szDocumentId
                                    objLineItem.FiscalDocRef.DocumentBookDate = cUtilities.DateFromTicks(objSelectedItem.m_objItem.m_objFiscalRec.m_lDocumentBookDate)
                                End If


                                ' Each recorded tax is added back as a manual tax with its add-on
                                ' and non-add-on parts, on the new line's own seating area.
                                If bAddTax = True Then
                                    If objSelectedItem.m_objItem.m_arrTaxes IsNot Nothing Then
                                        ' m_arrTaxes is walked as a dictionary; only the entry
                                        ' values (cTaxItemRec) are used, and the keys are ignored.
                                        Dim objEnumerator As IDictionaryEnumerator = objSelectedItem.m_objItem.m_arrTaxes.GetEnumerator()

                                        While objEnumerator.MoveNext()

                                            Dim objTaxCode As DictionaryEntry = CType(objEnumerator.Current, DictionaryEntry)
                                            Dim objTaxItemRec As frmRefundTransaction.cTaxItemRec = CType(objTaxCode.Value, frmRefundTransaction.cTaxItemRec)

                                            objLineItem.AddManualTax(objTaxItemRec.m_iTaxNo, objTaxItemRec.AddOnValue, objTaxItemRec.NonAddOnValue, objLineItem.SeatingArea)

                                        End While
                                    End If

                                End If


                                'Condiments
                                If Not objSelectedItem.m_objItem.m_arrCondiments Is Nothing Then
                                    ' Condiments are refunded as child lines of the PLU just
                                    ' added: its Key and the line itself are passed so they attach
                                    ' to it. They are only reached when the parent line was
                                    ' created.
                                    For Each objCondiment As frmRefundTransaction.cRefundItemRec In objSelectedItem.m_objItem.m_arrCondiments
                                        ' Same cache fallback as the parent: an unknown condiment
                                        ' gets a bare record with its number and description.
                                        objPLURec = objPLU.FindCache(objCondiment.m_lPluNo)
                                        If objPLURec Is Nothing Then
                                            objPLURec = New cPluRec
                                            objPLURec.m_lPluNo = objCondiment.m_lPluNo
                                            objPLURec.Description = objCondiment.m_szDescription
                                        End If


                                        ' Same refund quantity and value rule as the parent.
                                        ' Condiments pass no card number or manager override, and
                                        ' take their price level, weight, modifier and description
                                        ' from the condiment record.
                                        Dim objCondimentLine As cTransItem = AddPLUToTransaction(objTrans, objJournal, CurrencySymbol, objCondiment.m_iRefundQty, 0, objPLURec, _
                                                                          Convert.ToDouble(objCondiment.m_dRefundValue), objCurrentClerk, objThisECR, objLineItem.Key, objLineItem, , , True, , _
                                                                          objCondiment.m_iPriceLevel, , , , , , , , , , , objCondiment.m_dWeight, _
                                                                          objCondiment.m_iModifierNo, , , , , , , , , , , , , , , _
                                                                          objCondiment.m_szDescription, , objThisECR.EcrLocation, , , , , , , , , , , , True)
                                        If Not IsNothing(objCondimentLine) Then
                                            objCondimentLine.OriginalLineNum = objCondiment.m_lLineNum
                                            ' Condiments get their Pepper line ID and order and
                                            ' user IDs here, because the shared tail after the
                                            ' Select only updates the parent line.
                                            objCondimentLine.PepperRefundLineID = objCondiment.m_lPepperLineID
                                            ' A condiment's adjustments are merged into the same
                                            ' table as its parent's, so both feed the same
                                            ' transaction-level discount lines.
                                            AddRefundAdjustments(objTrans, objCondimentLine, objCondiment, arrAdjustments)
                                            ' Add on the "FiscalDocRef" if they are present
                                            If Not objCondiment.m_objFiscalRec Is Nothing Then
                                                objCondimentLine.FiscalDocRef = New cDocumentReference
                                                objCondimentLine.FiscalDocRef.PositionNumber = objCondiment.m_objFiscalRec.m_lPositionNumber
                                                objCondimentLine.FiscalDocRef.StoreNumber = objCondiment.m_objFiscalRec.m_szStoreNumber
                                                objCondimentLine.FiscalDocRef.TerminalNumber = objCondiment.m_objFiscalRec.m_szTerminalNumber
                                                objCondimentLine.FiscalDocRef.DocumentType = objCondiment.m_objFiscalRec.m_iDocumentType
                                                objCondimentLine.FiscalDocRef.DocumentNumber = objCondiment.m_objFiscalRec.m_szDocumentNumber
                                                objCondimentLine.FiscalDocRef.FiscalDocumentRevision = cUtilities.StringToLong(objCondiment.m_objFiscalRec.m_szFiscalDocumentNumber)
                                                objCondimentLine.FiscalDocRef.DocumentGuid = objCondiment.m_objFiscalRec.m_szDocumentGuid
                                                objCondimentLine.FiscalDocRef.DocumentId = objCondiment.m_objFiscalRec.m_szDocumentId
                                                objCondimentLine.FiscalDocRef.DocumentBookDate = cUtilities.DateFromTicks(objCondiment.m_objFiscalRec.m_lDocumentBookDate)
                                            End If

                                            If objSelectedTrans.m_szPepperOrderID.Length > 0 Then objCondimentLine.OrderID = objSelectedTrans.m_szPepperOrderID
                                            If objSelectedTrans.m_szPepperUserID.Length > 0 Then objCondimentLine.UserID = objSelectedTrans.m_szPepperUserID

                                            If bAddTax = True Then
                                                If objCondiment.m_arrTaxes IsNot Nothing Then
                                                    Dim objEnumerator As IDictionaryEnumerator = objCondiment.m_arrTaxes.GetEnumerator()

                                                    While objEnumerator.MoveNext()

                                                        Dim objTaxCode As DictionaryEntry = CType(objEnumerator.Current, DictionaryEntry)
                                                        Dim objTaxItemRec As frmRefundTransaction.cTaxItemRec = CType(objTaxCode.Value, frmRefundTransaction.cTaxItemRec)

                                                        ' Unlike the parent, which uses the new line's
                                                        ' SeatingArea, condiment taxes use the seating area
                                                        ' recorded on the condiment.
                                                        objCondimentLine.AddManualTax(objTaxItemRec.m_iTaxNo, objTaxItemRec.AddOnValue, objTaxItemRec.NonAddOnValue, objCondiment.m_iSeatingArea)

                                                    End While
                                                End If

                                            End If
                                        End If

                                    Next
                                End If
                            End If
                        ' Tips, paid-ins, DRS lines, medias and change are re-added at the line's
                        ' full recorded total (m_dTotalValue), not at a refund value chosen in the
                        ' dialog.
                        Case cTransItem.eLineTypes.TipChargeOrGratuity
                            'Adjustment
                            objLineItem = objTrans.AddTip(objJournal, CurrencySymbol, Convert.ToDouble(objSelectedItem.m_objItem.m_dTotalValue), objCurrentClerk, objThisECR, Nothing, Nothing, Nothing, Nothing, , objSelectedItem.m_objItem.m_iManagerOveride, objThisECR.EcrLocation)
                            If Not IsNothing(objLineItem) Then
                                objLineItem.OriginalLineNum = objSelectedItem.m_objItem.m_lLineNum
                                objLineItem.PepperRefundLineID = objSelectedItem.m_objItem.m_lPepperLineID
                                If objSelectedTrans.m_szPepperOrderID.Length > 0 Then objLineItem.OrderID = objSelectedTrans.m_szPepperOrderID
                                If objSelectedTrans.m_szPepperUserID.Length > 0 Then objLineItem.UserID = objSelectedTrans.m_szPepperUserID
                            End If
                        Case cTransItem.eLineTypes.PaidIn
                            'Add a PaidIn
                            objLineItem = objTrans.AddPaidIn(objJournal, CurrencySymbol, Convert.ToDouble(objSelectedItem.m_objItem.m_dTotalValue), objSelectedItem.m_objItem.m_lReasonCode, "", objCurrentClerk, objThisECR, Nothing, Nothing, Nothing, Nothing, , objSelectedItem.m_objItem.m_iManagerOveride)
                            If Not IsNothing(objLineItem) Then
                                objLineItem.OriginalLineNum = objSelectedItem.m_objItem.m_lLineNum
                                objLineItem.PepperRefundLineID = objSelectedItem.m_objItem.m_lPepperLineID
                                If objSelectedTrans.m_szPepperOrderID.Length > 0 Then objLineItem.OrderID = objSelectedTrans.m_szPepperOrderID
                                If objSelectedTrans.m_szPepperUserID.Length > 0 Then objLineItem.UserID = objSelectedTrans.m_szPepperUserID
                            End If

                        Case cTransItem.eLineTypes.DRSPaidOut
                            ' The sale's quantity (m_iQty) is passed, not a refund quantity.
                            objLineItem = objTrans.AddDRSPaidOut(objJournal, CurrencySymbol, Convert.ToDouble(objSelectedItem.m_objItem.m_dTotalValue), objCurrentClerk, objThisECR, Nothing, Nothing, Nothing, Nothing, objSelectedItem.m_objItem.m_iManagerOveride, , objSelectedItem.m_objItem.m_iQty)
                            If Not IsNothing(objLineItem) Then
                                objLineItem.OriginalLineNum = objSelectedItem.m_objItem.m_lLineNum
                                objLineItem.PepperRefundLineID = objSelectedItem.m_objItem.m_lPepperLineID
                                If objSelectedTrans.m_szPepperOrderID.Length > 0 Then objLineItem.OrderID = objSelectedTrans.m_szPepperOrderID
                                If objSelectedTrans.m_szPepperUserID.Length > 0 Then objLineItem.UserID = objSelectedTrans.m_szPepperUserID
                            End If

                        Case cTransItem.eLineTypes.DRSItem
                            ' DRS items are passed as a cTotals whose lOffset carries the number
                            ' stored in m_lPluNo and whose dValue carries the line's total.
                            Dim objTotals As New cTotals()
                            objTotals.lOffset = objSelectedItem.m_objItem.m_lPluNo
                            objTotals.dValue = Convert.ToDouble(objSelectedItem.m_objItem.m_dTotalValue)
                            objLineItem = objTrans.AddDRSItem(objJournal, CurrencySymbol, objCurrentClerk, objThisECR, Nothing, Nothing, Nothing, Nothing, objTotals)
                            If Not IsNothing(objLineItem) Then
                                objLineItem.OriginalLineNum = objSelectedItem.m_objItem.m_lLineNum
                                objLineItem.PepperRefundLineID = objSelectedItem.m_objItem.m_lPepperLineID
                                If objSelectedTrans.m_szPepperOrderID.Length > 0 Then objLineItem.OrderID = objSelectedTrans.m_szPepperOrderID
                                If objSelectedTrans.m_szPepperUserID.Length > 0 Then objLineItem.UserID = objSelectedTrans.m_szPepperUserID
                            End If

                        Case cTransItem.eLineTypes.Media
                            ' The media record may be Nothing. It is then passed on to AddMedia as
                            ' it is, and no card number is set.
                            objMediaRec = objMedia.FindCache(objSelectedItem.m_objItem.m_lPluNo)
                            Dim szCardNumber As String = String.Empty
                            If Not IsNothing(objMediaRec) Then
                                ' For this media type the card number is held in the line's
                                ' description, so the description is passed on as the card number.
                                If objMediaRec.MediaType = cMediaRec.eNumMediaTypes.BateBuck Then
                                    szCardNumber = objSelectedItem.m_objItem.m_szDescription
                                End If
                            End If
                            Dim dMediaValue As Decimal = 0
                            ' When the transaction is flagged as a refund, and
                            ' RefundTransactionProc sets those flags before calling, the value is
                            ' negated: a tender of 10.00 in the sale becomes a media line of
                            ' -10.00.
                            If objTrans.RefundFlags.IsRefund = True Then
                                dMediaValue = objSelectedItem.m_objItem.m_dTotalValue * -1
                            Else
                                dMediaValue = objSelectedItem.m_objItem.m_dTotalValue
                            End If

                            objLineItem = objTrans.AddMedia(objJournal, CurrencySymbol, objMediaRec, Convert.ToDouble(dMediaValue), objCurrentClerk, objThisECR, Nothing, Nothing, Nothing, _
                                                            , , , Nothing, , szCardNumber, _
                                                            , , , , , , , , , , , , , , , , , objSelectedItem.m_objItem.m_szCardNoHash, _
                                                            , , , , BaseCurrency, objSelectedItem.m_objItem.m_iVoucherSystem, objSelectedItem.m_objItem.m_szVoucherCode, objSelectedItem.m_objItem.m_szLinkedReference)
                            If Not IsNothing(objLineItem) Then
                                ' An empty description keeps whatever description AddMedia gave
                                ' the line.
                                If objSelectedItem.m_objItem.m_szDescription.Length > 0 Then
                                    objLineItem.Description = objSelectedItem.m_objItem.m_szDescription
                                End If

                                ' The base-currency value follows the same sign as the media
                                ' value, and PluWeight is given that same base value.
                                If objTrans.RefundFlags.IsRefund = True Then
                                    objLineItem.MediaBaseValue = objSelectedItem.m_objItem.m_dMediaBaseValue * -1
                                    objLineItem.PluWeight = objSelectedItem.m_objItem.m_dMediaBaseValue * -1
                                Else
                                    objLineItem.MediaBaseValue = objSelectedItem.m_objItem.m_dMediaBaseValue
                                    objLineItem.PluWeight = objSelectedItem.m_objItem.m_dMediaBaseValue
                                End If

                                objLineItem.OriginalLineNum = objSelectedItem.m_objItem.m_lLineNum
                                objLineItem.PepperRefundLineID = objSelectedItem.m_objItem.m_lPepperLineID
                                If objSelectedTrans.m_szPepperOrderID.Length > 0 Then objLineItem.OrderID = objSelectedTrans.m_szPepperOrderID
                                If objSelectedTrans.m_szPepperUserID.Length > 0 Then objLineItem.UserID = objSelectedTrans.m_szPepperUserID
                            End If

                        Case cTransItem.eLineTypes.Change
                            ' Change lines keep the sale's sign and base value whatever the refund
                            ' flags say, unlike media lines.
                            objMediaRec = objMedia.FindCache(objSelectedItem.m_objItem.m_lPluNo)
                            objLineItem = objTrans.AddChangeLine(objJournal, CurrencySymbol, objMediaRec, objCurrentClerk, objThisECR, Convert.ToDouble(objSelectedItem.m_objItem.m_dTotalValue), Nothing, Nothing, Nothing, Nothing, 0, 0, BaseCurrency)
                            If Not IsNothing(objLineItem) Then
                                If objSelectedItem.m_objItem.m_szDescription.Length > 0 Then objLineItem.Description = objSelectedItem.m_objItem.m_szDescription
                                objLineItem.MediaBaseValue = objSelectedItem.m_objItem.m_dMediaBaseValue
                                objLineItem.PluWeight = objSelectedItem.m_objItem.m_dMediaBaseValue
                                objLineItem.OriginalLineNum = objSelectedItem.m_objItem.m_lLineNum
                                objLineItem.PepperRefundLineID = objSelectedItem.m_objItem.m_lPepperLineID
                                If objSelectedTrans.m_szPepperOrderID.Length > 0 Then objLineItem.OrderID = objSelectedTrans.m_szPepperOrderID
                                If objSelectedTrans.m_szPepperUserID.Length > 0 Then objLineItem.UserID = objSelectedTrans.m_szPepperUserID
                            End If

                    End Select

                    ' Shared tail for every line made in the Select. It is the only place gift
                    ' card and PLU lines get their Pepper line ID and order and user IDs.
                    If Not IsNothing(objLineItem) Then
                        objLineItem.PepperRefundLineID = objSelectedItem.m_objItem.m_lPepperLineID
                        If objSelectedTrans.m_szPepperOrderID.Length > 0 Then objLineItem.OrderID = objSelectedTrans.m_szPepperOrderID
                        If objSelectedTrans.m_szPepperUserID.Length > 0 Then objLineItem.UserID = objSelectedTrans.m_szPepperUserID
                    End If

                End If
            End If
        Next

        'Deal with the transaction level adjustments
        'their values are normalised to whatever the transaction level allocation is, irrespective of the way it was applied
        If arrAdjustments.Count > 0 Then
            ' Hashtable enumeration does not follow insertion order, so the discount lines are
            ' added in no fixed order relative to the items they came from.
            Dim objEnumerator As IDictionaryEnumerator = arrAdjustments.GetEnumerator()

            While objEnumerator.MoveNext()

                Dim objAdjustmentItem As DictionaryEntry = CType(objEnumerator.Current, DictionaryEntry)
                objAdjustmentRefund = CType(objAdjustmentItem.Value, frmRefundTransaction.cAdjustmentItemRec)

                ' When the sale gave no description, it is taken from the adjustment's cached
                ' record. If that record is missing too, the discount is added with an empty
                ' description.
                If objAdjustmentRefund.Description.Length = 0 Then
                    Dim objAdjustmentRec As cAdjustmentsItem = (New cAdjustments).FindCache(objAdjustmentRefund.m_lAdjustmentNo)
                    If Not objAdjustmentRec Is Nothing Then
                        objAdjustmentRefund.Description = objAdjustmentRec.Description(False)
                    End If
                End If
                ' TotalDiscount is rounded to two places before the discount is added: 2.3456
                ' becomes 2.35.
                Dim iAdjValue As Decimal = CDec(Math.Round(objAdjustmentRefund.TotalDiscount, 2))

                ' One discount line per gathered adjustment. It passes ApplyItems from the
                ' gathered record, together with the sale's voucher system, voucher code and
                ' service charge flag.
                Dim objDiscountLine As cTransItem = objTrans.AddDiscount2(objJournal, objCurrentClerk, objAdjustmentRefund.m_lAdjustmentNo, objAdjustmentRefund.Description, iAdjValue, objThisECR, _
                    objRearForm, objRearDisplay, objCCTVDevice, objSalesBroadcast, _
                    objAdjustmentRefund.ApplyItems, objThisECR.EcrLocation, , CurrencySymbol, , objAdjustmentRefund.m_iVoucherSystem, objAdjustmentRefund.m_szVoucherCode, , _
                    objAdjustmentRefund.m_bIsServiceCharge, szAppPath)
                If Not IsNothing(objDiscountLine) Then
                    ' The discount line is tied to the original line number and Pepper line ID of
                    ' the first item that carried this adjustment.
                    objDiscountLine.OriginalLineNum = objAdjustmentRefund.m_lLineNum
                    objDiscountLine.PepperRefundLineID = objAdjustmentRefund.m_lPepperLineID
                End If

            End While

        End If

        ' Medias are tendered only when asked for and when the sale had any. RefundTransactionProc
        ' passes False, so on that path they are only recorded on the refund flags.
        If bAddMedias = True AndAlso Not objSelectedTrans.m_arrMedias Is Nothing AndAlso objSelectedTrans.m_arrMedias.Length > 0 Then

            Dim objRefundMedia As New EposDatabase.cMedia
            ' The transaction is subtotalled before any media line is added. This call uses
            ' gblOptions.szAppPath, not the szAppPath argument.
            PrepareSubTotal(objJournal, _
                            gblOptions.szAppPath, _
                            False, _
                            objTrans, _
                            objCurrentClerk, _
                            objSalesBroadcast, _
                            objRearForm, _
                            objRearDisplay, _
                            objCCTVDevice, _
                            objThisECR, _
                            objKeyEventArgs, _
                            bUnattended)

            For Each objAddingMedia In objSelectedTrans.m_arrMedias

                ' A media missing from the cache is skipped and adds no tender line.
                objMediaRec = objRefundMedia.FindCache(objAddingMedia.m_lPluNo)

                If Not objMediaRec Is Nothing Then

                    ' Each media is tendered at its refund value with the sale's card number,
                    ' reference, customer number, card hash, voucher data and description. The
                    ' currency symbol is passed empty, and the returned line is not used further.
                    Dim objMediaLine As cTransItem = objTrans.AddMedia(objJournal, _
                                                       "", _
                                                       objMediaRec, _
                                                       Convert.ToDouble(objAddingMedia.m_dRefundValue), _
                                                       objCurrentClerk, _
                                                       objThisECR, _
                                                       Nothing, _
                                                       Nothing, _
                                                       Nothing, _
                                                       -1, _
                                                       objAddingMedia.m_szCardNoUsed, _
                                                       , Nothing, _
                                                       , , , , , , , , , , , , , objThisECR.EcrLocation, _
                                                       , , objAddingMedia.m_szReference, _
                                                       , objAddingMedia.m_lCustomerNo, _
                                                       objAddingMedia.m_szCardNoHash, _
                                                       , , , , , objAddingMedia.m_iVoucherSystem, _
                                                       objAddingMedia.m_szVoucherCode, _
                                                       objAddingMedia.m_szLinkedReference, _
                                                       objAddingMedia.m_szDescription)
                End If

            Next
        End If
    End Sub
#End Region


    ''' <summary>
    ''' Carries a refunded line's share of its sale's adjustments into the refund: each adjustment
    ''' the item had is merged by its key into arrAdjustments (the transaction-level list the
    ''' discount lines are made from afterwards), and the new line is added to it with the share
    ''' that is refunded, the remaining value scaled by the item's refund factor.
    ''' </summary>
    Private Sub AddRefundAdjustments(ByRef objTrans As cTransaction, ByVal objLineItem As cTransItem, ByVal objItem As frmRefundTransaction.cRefundItemRec, ByRef arrAdjustments As Hashtable)
        ' Nothing to merge when the line was not created or the item had no adjustments.
        If objLineItem Is Nothing OrElse objItem Is Nothing OrElse objItem.m_arrAdjustments Is Nothing Then Exit Sub
        ' arrAdjustments is ByRef, so a table created here is seen by the caller.
        If arrAdjustments Is Nothing Then arrAdjustments = New Hashtable
        For Each objEntry As DictionaryEntry In objItem.m_arrAdjustments
            Dim objAdjustment As frmRefundTransaction.cAdjustmentItemRec = CType(objEntry.Value, frmRefundTransaction.cAdjustmentItemRec)
            ' Entries whose value is Nothing are skipped.
            If objAdjustment Is Nothing Then Continue For
            Dim objTotal As frmRefundTransaction.cAdjustmentItemRec
            ' The first item to carry an adjustment key creates its total and fixes its identity:
            ' number, line number, Pepper line ID, description, service charge flag and voucher
            ' data all come from that item. Later items only add to the amounts.
            If arrAdjustments.ContainsKey(objEntry.Key) Then
                objTotal = CType(arrAdjustments(objEntry.Key), frmRefundTransaction.cAdjustmentItemRec)
            Else
                objTotal = New frmRefundTransaction.cAdjustmentItemRec
                objTotal.m_lAdjustmentNo = objAdjustment.m_lAdjustmentNo
                objTotal.m_lPepperLineID = objAdjustment.m_lPepperLineID
                objTotal.m_lLineNum = objAdjustment.m_lLineNum
                objTotal.m_bIsServiceCharge = objAdjustment.m_bIsServiceCharge
                objTotal.Description = objAdjustment.Description
                objTotal.m_szVoucherCode = objAdjustment.m_szVoucherCode
                objTotal.m_iVoucherSystem = objAdjustment.m_iVoucherSystem
                arrAdjustments.Add(objEntry.Key, objTotal)
            End If
            ' The share is the adjustment's value scaled by the item's refund factor: -3.00 at a
            ' factor of 0.5 gives -1.50. With a second item on the same key at -2.00 and a factor
            ' of 1, m_dValue totals -3.50.
            Dim dShare As Double = objAdjustment.m_dValue * objItem.m_dRefundFactor
            ' Quantity, original value and refund value are summed unscaled; only m_dValue takes
            ' the refund factor.
            objTotal.m_iQty += objAdjustment.m_iQty
            objTotal.m_dOriginalValue += objAdjustment.m_dOriginalValue
            objTotal.m_dRefundValue += objAdjustment.m_dRefundValue
            objTotal.m_dValue += dShare
            ' The same share is also passed to the total's AddPLU together with the new line.
            objTotal.AddPLU(dShare, objLineItem)
        Next
    End Sub

    ''' <summary>
    ''' Refunds from an earlier sale: the refund dialog looks the sale up by the search method's
    ''' query (a Pepper order ID, a receipt's transaction number, or the list) and the reference,
    ''' and the lines picked there are added through AddRefundToTransaction with their taxes, as
    ''' a refund of that sale (by transaction, its GUID and ID kept); the tender is then taken as
    ''' usual, to the sale's media. A cancelled dialog, or none unattended, returns an error
    ''' without text.
    ''' </summary>
    Private Function RefundTransactionProc(ByVal objThisECR As cECRRec, ByRef objJournal As CustomJournal, ByRef objCurrentClerk As cClerkRec, ByRef objTrans As cTransaction,
                                           ByVal eSearchMethod As FunctionFlags.cRefundTransaction.eTransSearchType, ByVal szOriginalRef As String, ByVal szPepperName As String,
                                           ByVal bLookupRefTran As Boolean, ByVal bOutOfDateLimit As Boolean, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen,
                                           ByVal bUnattended As Boolean, ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast,
                                           ByVal bRefundAll As Boolean) As KEYRETURN_STRUCT
        ' Starts as OK with empty texts; only a missing selection turns it into an error.
        Dim objReturn As New KEYRETURN_STRUCT
        objReturn.iRetCode = eNumRetCode.ResultOK
        objReturn.szText = String.Empty
        objReturn.szJournalText = String.Empty
        ' Nothing references become empty strings before they reach the dialog and
        ' AddRefundToTransaction.
        If szOriginalRef Is Nothing Then szOriginalRef = String.Empty
        If szPepperName Is Nothing Then szPepperName = String.Empty

        Dim eQuery As SoapApis.EposDataImport.eTransactionQuery
        ' Both Pepper search types query by Pepper order ID, and the receipt search queries by
        ' transaction number. Every other search type falls to eTransNo.
        Select Case eSearchMethod
            Case FunctionFlags.cRefundTransaction.eTransSearchType.ePepperOrderNumberSearch, FunctionFlags.cRefundTransaction.eTransSearchType.ePepperPresentSearch
                eQuery = SoapApis.EposDataImport.eTransactionQuery.PepperOrderID
            Case FunctionFlags.cRefundTransaction.eTransSearchType.eReceiptRefSearch
                eQuery = SoapApis.EposDataImport.eTransactionQuery.TransactionNumber
            Case Else
                eQuery = SoapApis.EposDataImport.eTransactionQuery.eTransNo
        End Select

        ' The query type, the reference and bRefundAll are handed to the dialog, which does the
        ' lookup.
        Dim objForm As New frmRefundTransaction(eQuery, szOriginalRef, True, bRefundAll)
        objForm.LoadForm(m_ObjBaseForm, bUnattended)
        Dim objSelected As frmRefundTransaction.cSelectedTrans = Nothing
        ' When unattended, the selection is never read, so an unattended call always ends in the
        ' error return below.
        If bUnattended = False AndAlso objForm.DialogResult = DialogResult.OK Then objSelected = objForm.SelectedItem
        ' SelectedItem is read before the dialog is disposed; from here on only objSelected holds
        ' the selection.
        objForm.Dispose()
        objForm = Nothing

        ' The error leaves szText empty, does not reset the function bar page and leaves objTrans
        ' untouched.
        If objSelected Is Nothing OrElse objSelected.m_arrItems Is Nothing Then
            objReturn.iRetCode = eNumRetCode.ResultError
            objReturn.bResetFunctionBarPage = False
            Return objReturn
        End If

        ' A refund of that sale: the type the Refund key chose is kept, else a full automatic refund.
        If Not objTrans.RefundFlags.IsRefund Then objTrans.RefundFlags.SetRefundType(cTransItem.eRefundType.eFullAutomaticRefund)
        ' The refund flags, original GUID and ID are set before any line is added, because
        ' AddRefundToTransaction reads IsRefund to sign media values. The flags' JournalText
        ' becomes the journal's mode text.
        objTrans.RefundFlags.m_bRefundnByTransaction = True
        objTrans.RefundFlags.OriginalTransGuid = objSelected.m_objTransaction.m_szTransactionGUID
        objTrans.OriginalTransID = objSelected.m_objTransaction.m_lTransID
        objJournal.ModeText = objTrans.RefundFlags.JournalText
        ' No Pepper customer is passed, taxes are copied and medias are not tendered.
        ' objKeyEventArgs is passed on but only used when medias are tendered.
        AddRefundToTransaction(objTrans, objSelected, Nothing, objJournal, szPepperName, objCurrentClerk, objThisECR, objRearDisplay, objCCTVDevice, objSalesBroadcast, True,
                               gblOptions.szAppPath, objRearForm, False, bUnattended, objKeyEventArgs)
        ' Returns OK even when the selection yields no line.
        Return objReturn
    End Function
End Class
