' Posts a processed payment onto a transaction as one or more media lines and returns the lines it
' created, in the order they were added. When the card result carries extra medias, each one is
' added with its own media record, value and description, and a main line for dValue follows only
' if dValue is non-zero. Otherwise exactly one main line is added for dValue. The main line uses
' objSwapMedia in place of objMediaRec whenever a swap record is given. The last line added then
' receives the reward type, the portioning over the items it applies to, the original line number
' and the Pepper fields, and the transaction's media sequence number is reset if one was read.
Option Explicit On
Option Strict On

Imports EposDatabase
Imports CustomControl

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Every path calls objTrans.AddMedia and reads objCardRes and
    ''' objKeyEventArgs.SecurityClerkOverride, so callers must pass all three even though they
    ''' default to Nothing. On return, objRetValue.objMediaItem refers to the last line added, which
    ''' is also the last entry in the returned list. All AddMedia calls share the card-result
    ''' details, the clerk override, the quantity and the source flags, and differ only in media
    ''' record, value and description.
    ''' </summary>
    Private Function ApplyMediaToTrans(ByRef objRetValue As cProcessMediaResult, ByRef dValue As Decimal, ByRef objJournal As CustomJournal, ByRef objMediaRec As cMediaRec, Optional ByRef objSwapMedia As cMediaRec = Nothing, Optional ByRef objCurrentClerk As cClerkRec = Nothing, Optional ByRef objThisEcr As cECRRec = Nothing, Optional ByRef objRearForm As frmRearScreen = Nothing, Optional ByRef objRearDisplay As cRearDisplay = Nothing, Optional ByRef objSalesBroadcast As cSalesBroadcast = Nothing, Optional ByRef objCCTVDevice As cCCTVDevice = Nothing, Optional ByRef objTrans As cTransaction = Nothing, Optional ByRef objCardRes As cMediaCardResult = Nothing, Optional ByRef objKeyEventArgs As PosLinkKeyEventArgs = Nothing, Optional ByVal lCIDTotal As Long = -1, Optional ByVal iMediaQty As Integer = 1, Optional ByVal bPaymentFromWebOrder As Boolean = False, Optional ByVal lEcrlocation As Long = 0, Optional ByVal eFromSource As cTransItem.eAddSource = cTransItem.eAddSource.Unknown, Optional ByVal eVoucherSystem As FunctionFlags.cRedeemWebVoucher.enumVoucherSystem = FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eNone, Optional ByVal szVoucherCode As String = "", Optional ByVal bCalcOnly As Boolean = False) As ArrayList
        ' Stays 0 in calculation-only mode. Zero is passed to every AddMedia call and also stops
        ' the sequence reset at the end of the method.
        Dim lMediaSeqNo As Long = 0
        Dim arrMediaItems As New ArrayList

        ' The sequence number is read once, before any line is added, so every line created in
        ' this call carries the same value.
        If bCalcOnly = False Then
            lMediaSeqNo = objTrans.MediaSeqNo
        End If

        ' Split-tender path. The card result has already broken the payment into separate medias,
        ' for example several portions of one card redemption.
        If objCardRes.m_arrEXMedias IsNot Nothing Then

            ' Each extra media supplies its own record, value and description (m_szDesc). The main
            ' lines further down pass an empty description instead.
            For Each objMedia In objCardRes.m_arrEXMedias

                'Give it the items as we added it
                objRetValue.objMediaItem = objTrans.AddMedia(objJournal, CurrencySymbolFormatted, objMedia.m_objMediaRec, Convert.ToDouble(objMedia.m_dVal), objCurrentClerk, objThisEcr, _
                                                             objRearForm, objRearDisplay, objSalesBroadcast, lCIDTotal, objCardRes.m_szCardRedeemedOn, objCardRes.m_dCardBalance, _
                                                             objCCTVDevice, objCardRes.m_dtExpireDate, objCardRes.m_szGuestName, lMediaSeqNo, objCardRes.m_szCardToken, objCardRes.m_szGivexReplyData, objCardRes.m_szStringData1, _
                                                             objCardRes.m_iPointsUsed, objCardRes.m_dCashUsed, objCardRes.m_lTransID, objKeyEventArgs.SecurityClerkOverride, objCardRes.m_szTransRef, iMediaQty, bPaymentFromWebOrder, lEcrlocation, objCardRes.m_iRoomExtraPrinter, eFromSource, objCardRes.m_szReference, objCardRes.m_szEmailAddress, objCardRes.m_lCustomerNo, objCardRes.m_szCardNumberHash, objCardRes.m_iEmployeePoints, objCardRes.m_lSchemeNoUsed, objCardRes.m_eReaderType _
                                                             , objCardRes.m_szAuthCode, BaseCurrency, eVoucherSystem, szVoucherCode, objCardRes.m_szLinkedReference, objMedia.m_szDesc, objCardRes.m_dtAuthDateTime, objCardRes.m_szEFTCurrencyCode,
                                                             objCardRes.m_szCardIssueCode, objCardRes.m_szCardIssueCodeDesc, objCardRes.m_lRoomsSiteIdOffset, objCardRes.m_szPepperLocationId)
                arrMediaItems.Add(objRetValue.objMediaItem)
            Next

            ' The main line is added only for a non-zero value. For example, two extra medias with
            ' dValue = 2 give three lines, while the same two medias with dValue = 0 give two
            ' lines.
            If Not dValue = 0 Then
                ' A swap media record replaces the tendered media record on the main line only.
                ' The extra medias above always keep their own records.
                If objSwapMedia Is Nothing Then
                    objRetValue.objMediaItem = objTrans.AddMedia(objJournal, CurrencySymbolFormatted, objMediaRec, Convert.ToDouble(dValue), objCurrentClerk, objThisEcr, _
                                                                 objRearForm, objRearDisplay, objSalesBroadcast, lCIDTotal, objCardRes.m_szCardRedeemedOn, objCardRes.m_dCardBalance, _
                                                                 objCCTVDevice, objCardRes.m_dtExpireDate, objCardRes.m_szGuestName, lMediaSeqNo, objCardRes.m_szCardToken, objCardRes.m_szGivexReplyData, objCardRes.m_szStringData1, _
                objCardRes.m_iPointsUsed, objCardRes.m_dCashUsed, objCardRes.m_lTransID, objKeyEventArgs.SecurityClerkOverride, objCardRes.m_szTransRef, iMediaQty, bPaymentFromWebOrder, lEcrlocation, objCardRes.m_iRoomExtraPrinter, eFromSource, objCardRes.m_szReference, objCardRes.m_szEmailAddress, objCardRes.m_lCustomerNo, objCardRes.m_szCardNumberHash, objCardRes.m_iEmployeePoints, objCardRes.m_lSchemeNoUsed, objCardRes.m_eReaderType _
                                                             , objCardRes.m_szAuthCode, BaseCurrency, eVoucherSystem, szVoucherCode, objCardRes.m_szLinkedReference, "", objCardRes.m_dtAuthDateTime, objCardRes.m_szEFTCurrencyCode,
                                                             objCardRes.m_szCardIssueCode, objCardRes.m_szCardIssueCodeDesc, objCardRes.m_lRoomsSiteIdOffset, objCardRes.m_szPepperLocationId)
                    arrMediaItems.Add(objRetValue.objMediaItem)
                Else
                    objRetValue.objMediaItem = objTrans.AddMedia(objJournal, CurrencySymbolFormatted, objSwapMedia, Convert.ToDouble(dValue), objCurrentClerk, objThisEcr, _
                                                                 objRearForm, objRearDisplay, objSalesBroadcast, lCIDTotal, objCardRes.m_szCardRedeemedOn, objCardRes.m_dCardBalance, _
                                                                 objCCTVDevice, objCardRes.m_dtExpireDate, objCardRes.m_szGuestName, lMediaSeqNo, objCardRes.m_szCardToken, objCardRes.m_szGivexReplyData, objCardRes.m_szStringData1, _
                    objCardRes.m_iPointsUsed, objCardRes.m_dCashUsed, objCardRes.m_lTransID, objKeyEventArgs.SecurityClerkOverride, objCardRes.m_szTransRef, iMediaQty, bPaymentFromWebOrder, lEcrlocation, objCardRes.m_iRoomExtraPrinter, eFromSource, objCardRes.m_szReference, objCardRes.m_szEmailAddress, objCardRes.m_lCustomerNo, objCardRes.m_szCardNumberHash, objCardRes.m_iEmployeePoints, objCardRes.m_lSchemeNoUsed, objCardRes.m_eReaderType _
                                                             , objCardRes.m_szAuthCode, BaseCurrency, eVoucherSystem, szVoucherCode, objCardRes.m_szLinkedReference, "", objCardRes.m_dtAuthDateTime, objCardRes.m_szEFTCurrencyCode,
                                                             objCardRes.m_szCardIssueCode, objCardRes.m_szCardIssueCodeDesc, objCardRes.m_lRoomsSiteIdOffset, objCardRes.m_szPepperLocationId)
                    arrMediaItems.Add(objRetValue.objMediaItem)
                End If
            End If
        Else
            ' Single-line path. There is no zero check here, so a line is added even when dValue
            ' is 0.
            If objSwapMedia Is Nothing Then
                objRetValue.objMediaItem = objTrans.AddMedia(objJournal, CurrencySymbolFormatted, objMediaRec, Convert.ToDouble(dValue), objCurrentClerk, objThisEcr, _
                                                             objRearForm, objRearDisplay, objSalesBroadcast, lCIDTotal, objCardRes.m_szCardRedeemedOn, objCardRes.m_dCardBalance, _
                                                             objCCTVDevice, objCardRes.m_dtExpireDate, objCardRes.m_szGuestName, lMediaSeqNo, objCardRes.m_szCardToken, objCardRes.m_szGivexReplyData, objCardRes.m_szStringData1, _
                    objCardRes.m_iPointsUsed, objCardRes.m_dCashUsed, objCardRes.m_lTransID, objKeyEventArgs.SecurityClerkOverride, objCardRes.m_szTransRef, iMediaQty, bPaymentFromWebOrder, lEcrlocation, objCardRes.m_iRoomExtraPrinter, eFromSource, objCardRes.m_szReference, objCardRes.m_szEmailAddress, objCardRes.m_lCustomerNo, objCardRes.m_szCardNumberHash, objCardRes.m_iEmployeePoints, objCardRes.m_lSchemeNoUsed, objCardRes.m_eReaderType _
                                                             , objCardRes.m_szAuthCode, BaseCurrency, eVoucherSystem, szVoucherCode, objCardRes.m_szLinkedReference, String.Empty, objCardRes.m_dtAuthDateTime, objCardRes.m_szEFTCurrencyCode,
                                                             objCardRes.m_szCardIssueCode, objCardRes.m_szCardIssueCodeDesc, objCardRes.m_lRoomsSiteIdOffset, objCardRes.m_szPepperLocationId)
                arrMediaItems.Add(objRetValue.objMediaItem)
            Else
                objRetValue.objMediaItem = objTrans.AddMedia(objJournal, CurrencySymbolFormatted, objSwapMedia, Convert.ToDouble(dValue), objCurrentClerk, objThisEcr, _
                                                             objRearForm, objRearDisplay, objSalesBroadcast, lCIDTotal, objCardRes.m_szCardRedeemedOn, objCardRes.m_dCardBalance, _
                                                             objCCTVDevice, objCardRes.m_dtExpireDate, objCardRes.m_szGuestName, lMediaSeqNo, objCardRes.m_szCardToken, objCardRes.m_szGivexReplyData, objCardRes.m_szStringData1, _
                objCardRes.m_iPointsUsed, objCardRes.m_dCashUsed, objCardRes.m_lTransID, objKeyEventArgs.SecurityClerkOverride, objCardRes.m_szTransRef, iMediaQty, bPaymentFromWebOrder, lEcrlocation, objCardRes.m_iRoomExtraPrinter, eFromSource, objCardRes.m_szReference, objCardRes.m_szEmailAddress, objCardRes.m_lCustomerNo, objCardRes.m_szCardNumberHash, objCardRes.m_iEmployeePoints, objCardRes.m_lSchemeNoUsed, objCardRes.m_eReaderType _
                                                             , objCardRes.m_szAuthCode, BaseCurrency, eVoucherSystem, szVoucherCode, objCardRes.m_szLinkedReference, String.Empty, objCardRes.m_dtAuthDateTime, objCardRes.m_szEFTCurrencyCode,
                                                             objCardRes.m_szCardIssueCode, objCardRes.m_szCardIssueCodeDesc, objCardRes.m_lRoomsSiteIdOffset, objCardRes.m_szPepperLocationId)
                arrMediaItems.Add(objRetValue.objMediaItem)
            End If
        End If

        ' Applies only to the last line added. On the split path that is either the main line or,
        ' when dValue is 0, the last extra media.
        If objCardRes.m_eAdjustmentRewardType <> 0 Then
            objRetValue.objMediaItem.AdjustmentRewardType = objCardRes.m_eAdjustmentRewardType
        End If

        ' Skipped when the card result names no items to apply against, whether the list is
        ' Nothing or empty.
        If (objCardRes.m_arrApplyItems IsNot Nothing AndAlso objCardRes.m_arrApplyItems.Count > 0) Then
            ' PortionDiscount receives the full TotalValue of the last line and the items it
            ' applies to. It returns one adjustment total per portioned item, pairing each
            ' transaction item with its share of that value.
            Dim arrAdjustmentTotals = objTrans.PortionDiscount(CDec(objRetValue.objMediaItem.TotalValue), objCardRes.m_arrApplyItems)

            'link details and value for each of the portioned items
            For Each cDiscountItem As cTransItem.cAddAdjustmentTotal In arrAdjustmentTotals
                ' Each transaction item keeps a link to the media line together with its own
                ' share. This lets the payment value be traced back to individual items.
                cDiscountItem.m_objTransItem.AddMedia(objRetValue.objMediaItem, cDiscountItem.m_dValue)
            Next

        End If

        ' Assigned unconditionally, so the card result's value, including a default zero, always
        ' replaces whatever the line already held.
        objRetValue.objMediaItem.OriginalLineNum = objCardRes.m_iOriginalLineNum

        ' Set only when the key is non-empty. An empty or Nothing value leaves the line's existing
        ' PepperLineKey untouched.
        If objCardRes.m_szPepperLineKey IsNot Nothing AndAlso objCardRes.m_szPepperLineKey.Length > 0 Then objRetValue.objMediaItem.PepperLineKey = objCardRes.m_szPepperLineKey

        ' Follows the same rule as the line key: only a non-empty reference is copied onto the
        ' line.
        If objCardRes.m_szPepperReference IsNot Nothing AndAlso objCardRes.m_szPepperReference.Length > 0 Then objRetValue.objMediaItem.PepperReference = objCardRes.m_szPepperReference

        'There can be a case where multiple media items added with the same MediaSeqNo (IOU details for different customers)
        If lMediaSeqNo > 0 Then
            ' The reset runs only after every line has been added, so all lines from this call
            ' share one sequence number. When the number was 0, including in calculation-only
            ' mode, the transaction's counter is left unchanged.
            objTrans.ResetMediaSeqNo()
        End If

        ' The list holds every line created, in the order they were added. This differs from
        ' objRetValue, which exposes only the last line.
        Return arrMediaItems
    End Function


End Class
