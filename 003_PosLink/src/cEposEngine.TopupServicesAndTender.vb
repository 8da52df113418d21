' Validates and posts the customer-account side of a sale: top-up pre-checks for credit-type
' lines, gift card top-ups, ledger settlements and deposits taken at tender time.
' CheckTopupServices runs before or after a credit line is sold and only probes the backing store
' or delegates to a helper. At tender, the settlement and deposit paths first look in the supplied
' lines for a serialized ledger deposit record. They then clamp the tendered amount against the
' transaction totals and route the work. When a StockLink database path is set in the global
' options, the StockLink path runs; otherwise a found record is committed directly, and without
' one the StockNet path is used. The StockLink settlement path drives modal dialogs owned by
' m_ObjBaseForm, writes linked Ledger and Balances rows, and then marks the matching transaction
' lines as applied.
Imports System.Runtime.InteropServices
Imports System.Threading

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Member Variables"

#End Region

#Region "Topup Functions"
    ''' <summary>
    ''' Returns ResultOK with empty text unless a check for this credit type fails. bPreSellingPLU
    ''' selects the phase. Deposit, settlement, loyalty and gift card checks run only when it is
    ''' False, while credit note and complaint run InitGiveEx only when it is True.
    ''' </summary>
    Private Function CheckTopupServices(ByVal objThisECr As EposDatabase.cECRRec, _
                                        ByVal szAppPath As String, _
                                        ByVal eTopupType As EposDatabase.cTransItem.eCreditType, _
                                        ByVal bPreSellingPLU As Boolean, _
                                        ByRef dPluPrice As Double, _
                                        ByRef lSchemeNoUsed As Long, _
                                        ByVal objTrans As EposDatabase.cTransaction) As KEYRETURN_STRUCT

        ' The default result is OK, so any credit type without a case, or with an empty case,
        ' passes with no check.
        Dim keyReturn As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        keyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK
        keyReturn.szText = String.Empty


        Select Case eTopupType
            Case EposDatabase.cTransItem.eCreditType.eCreditType_DepositReceived     '3
                If Not bPreSellingPLU Then
                    ' The remote-drive check runs first. On failure the error is set here, and the
                    ' StockLink probe below is skipped because it tests iRetCode.
                    If Not CheckRemoteDrive(objThisECr, EposDatabase.cGlobalOptions.GetOption.StockLinkDataBasePath) Then
                        keyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        keyReturn.szText = EposDatabase.cUsrTxt.Txt("Cannot Access Remote Drive For Deposit Database")
                    End If
                    If keyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                        ' An empty StockLink path skips the probe entirely, and the result stays
                        ' OK.
                        If EposDatabase.cGlobalOptions.GetOption.StockLinkDataBasePath.Length > 0 Then
                            Dim MarketLnk2RecSet As New EposDatabase.cStockLinkRecordSet(EposDatabase.cGlobalOptions.GetOption.StockLinkDataBasePath, EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBasePass, EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)
                            ' Opening a query on Location serves only as a connectivity probe. No
                            ' rows are read, and the record set is closed right after, whether or
                            ' not it opened.
                            Dim bTest As Boolean = MarketLnk2RecSet.Open("Select * From Location Where ID > -1")
                            If Not bTest Then
                                keyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                keyReturn.szText = MarketLnk2RecSet.GetLastError()
                                ' The driver may report no error text, so a generic connection
                                ' message is used instead.
                                If keyReturn.szText.Length = 0 Then
                                    keyReturn.szText = EposDatabase.cUsrTxt.Txt("Cannot Connect To StockLink")
                                End If
                                ' The operation name is prefixed on its own line, so the user sees
                                ' what failed followed by the cause, e.g. "Cannot Add Deposit
                                ' Received" then "Cannot Connect To StockLink".
                                keyReturn.szText = EposDatabase.cUsrTxt.Txt("Cannot Add Deposit Received") + vbCrLf + keyReturn.szText
                            End If
                            MarketLnk2RecSet.Close()
                        End If
                    End If
                End If
            ' Follows the same steps as the deposit case above; only the prefix added on a failed
            ' probe differs.
            Case EposDatabase.cTransItem.eCreditType.eCreditType_SettlementReceived  '5
                If Not bPreSellingPLU Then
                    If Not CheckRemoteDrive(objThisECr, EposDatabase.cGlobalOptions.GetOption.StockLinkDataBasePath) Then
                        keyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        keyReturn.szText = EposDatabase.cUsrTxt.Txt("Cannot Access Remote Drive For Deposit Database")
                    End If
                    If keyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                        If EposDatabase.cGlobalOptions.GetOption.StockLinkDataBasePath.Length > 0 Then
                            Dim MarketLnk2RecSet As New EposDatabase.cStockLinkRecordSet(EposDatabase.cGlobalOptions.GetOption.StockLinkDataBasePath, EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBasePass, EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)
                            Dim bTest As Boolean = MarketLnk2RecSet.Open("Select * From Location Where ID > -1")
                            If Not bTest Then
                                keyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                keyReturn.szText = MarketLnk2RecSet.GetLastError()
                                If keyReturn.szText.Length = 0 Then
                                    keyReturn.szText = EposDatabase.cUsrTxt.Txt("Cannot Connect To StockLink")
                                End If
                                keyReturn.szText = EposDatabase.cUsrTxt.Txt("Cannot Add Settlement Received") + vbCrLf + keyReturn.szText
                            End If
                            MarketLnk2RecSet.Close()
                        End If
                    End If
                End If
            ' Loyalty checks are delegated wholly to CheckStockLinkLoyaltyTopUp, whose result
            ' replaces the default.
            Case EposDatabase.cTransItem.eCreditType.eCreditType_LoyaltyPts
                If Not bPreSellingPLU Then
                    keyReturn = CheckStockLinkLoyaltyTopUp(objThisECr)
                End If
            ' Credit notes and complaints both call InitGiveEx, and only in the pre-selling phase.
            Case EposDatabase.cTransItem.eCreditType.eCreditType_CreditNote '9
                If bPreSellingPLU Then
                    keyReturn = InitGiveEx()
                End If
            Case EposDatabase.cTransItem.eCreditType.eCreditType_Complaint '8
                If bPreSellingPLU Then
                    keyReturn = InitGiveEx()
                End If
            Case EposDatabase.cTransItem.eCreditType.eCreditType_GiftCard
                If Not bPreSellingPLU Then
                    ' The prefix is passed untranslated; the helper receives it along with the
                    ' application path.
                    keyReturn = CheckStockLinkGiftCardTopUp(objThisECr, szAppPath, "Cannot Add GiftCard")
                End If
            ' These types are listed with empty bodies, so they return the default OK result
            ' unchanged.
            Case EposDatabase.cTransItem.eCreditType.eCreditType_None
            Case EposDatabase.cTransItem.eCreditType.eCreditType_GiveEx  '10
            Case EposDatabase.cTransItem.eCreditType.eCreditType_Voucher '11
            Case EposDatabase.cTransItem.eCreditType.eCreditType_Coupon  '12
            Case EposDatabase.cTransItem.eCreditType.eCreditType_AutoCoupon '13
        End Select

        Return keyReturn

    End Function

#End Region

#Region "Tender functions"

    ''' <summary>
    ''' A non-null media record flagged OtherCurrency yields its OtherCurrencyType. Otherwise,
    ''' including for a null record, BaseCurrency is used. For example, a null record with an empty
    ''' BaseCurrency returns "GBP".
    ''' </summary>
    Private Function GetCurrencyCode(ByVal objMediaRec As EposDatabase.cMediaRec) As String

        Dim ret As String = ""

        If Not objMediaRec Is Nothing Then
            If objMediaRec.OtherCurrency Then
                ret = objMediaRec.OtherCurrencyType

            Else
                ret = BaseCurrency
            End If

        Else
            ret = BaseCurrency
        End If

        ' The fallback also applies when a foreign-currency media record has a blank currency
        ' type.
        If ret.Length = 0 Then
            ret = "GBP" 'Default to GBP
        End If

        Return ret

    End Function

    ''' <summary>
    ''' Tries each qualifying gift card top-up line in list order and returns on the first failure,
    ''' so later lines are not attempted. An empty list, or one with no qualifying line, returns OK
    ''' with dRetValue 0.
    ''' </summary>
    Private Function AddNewGiftCardSale(ByVal objThisEcr As EposDatabase.cECRRec, _
                                        ByRef objTrans As EposDatabase.cTransaction, _
                                        ByRef arrGiftCardSaleLines As ArrayList, _
                                        ByVal objMediaRec As EposDatabase.cMediaRec, _
                                        ByVal dTenderedVal As Decimal, _
                                        ByRef objMediaItem As EposDatabase.cTransItem, _
                                        ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                        ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT

        Dim keyReturn As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        keyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK
        keyReturn.szText = String.Empty
        keyReturn.dRetValue = 0

        For Each objGiftCardSaleItem As EposDatabase.cTransItem In arrGiftCardSaleLines

            ' A line whose total matches its last topped-up value, to 2 decimal places, has
            ' already been applied. For example, 20.00 against 20.00 is skipped, while 25.00
            ' against 20.00 is handled. Rounding also ignores sub-penny drift such as 0.004.
            If System.Math.Round(objGiftCardSaleItem.TotalValue - objGiftCardSaleItem.LastTopUpValue, 2) = 0 Then Continue For

            ' Without a card number there is nothing to top up.
            If objGiftCardSaleItem.CardNoUsed.Length = 0 Then Continue For

            ' Only gift card top-up lines are handled here, even though the list may contain other
            ' line types.
            If objGiftCardSaleItem.LineType <> EposDatabase.cTransItem.eLineTypes.eLineType_GiftCardUp Then Continue For

            ' Each call overwrites keyReturn, so a successful run returns the result of the last
            ' line handled.
            keyReturn = HandleNewGiftCard(objThisEcr, objTrans, objGiftCardSaleItem)

            If keyReturn.iRetCode <> EngineEnums.eNumRetCode.ResultOK Then Exit For

        Next

        Return keyReturn

    End Function

    ''' <summary>
    ''' Finds the first settlement line carrying a serialized ledger record and clamps the tendered
    ''' value to what the transaction can absorb. It then posts through StockLink, commits against
    ''' the found record, or falls back to StockNet, in that order of preference.
    ''' </summary>
    Private Function AddNewLedgerSettlements(ByVal objThisEcr As EposDatabase.cECRRec, _
                                             ByRef objTrans As EposDatabase.cTransaction, _
                                             ByRef arrLedgerSettlementLines As ArrayList, _
                                             ByVal objMediaRec As EposDatabase.cMediaRec, _
                                             ByVal dTenderedVal As Decimal, _
                                             ByRef objMediaItem As EposDatabase.cTransItem, _
                                             ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                             ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                             ByVal bShowPrompt As Boolean, _
                                             ByVal bUnattended As Boolean) As KEYRETURN_STRUCT

        Dim keyReturn As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        keyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK
        keyReturn.szText = String.Empty
        keyReturn.dRetValue = 0

        ' This stays Nothing unless some line carries record data, and that decides between the
        ' commit and StockNet routes below.
        Dim objLedgerDepositRec As SoapApis.LedgerReference.cLedgerDepositListRec = Nothing

        ' Totals are read once here and used for the cap below.
        Dim objTotalsResult As EposDatabase.cGetTotalsResult = objTrans.GetTotals(False)

        'Get the first settlement line
        For Each objLedgerSettlementItem As EposDatabase.cTransItem In arrLedgerSettlementLines
            ' A line qualifies if it has data and is either a BusDateCheck line or has a
            ' SettlementReceived credit type. Only the first match in list order is deserialized;
            ' later matches are ignored.
            If objLedgerSettlementItem.StringData1.Length <> 0 Then
                If objLedgerSettlementItem.LineType = EposDatabase.cTransItem.eLineTypes.eLineType_BusDateCheck Then
                    If objLedgerDepositRec Is Nothing Then
                        objLedgerDepositRec = LedgerDepositListRec_ToObject(objLedgerSettlementItem.StringData1)
                    End If
                End If
                If objLedgerSettlementItem.CreditType = EposDatabase.cTransItem.eCreditType.eCreditType_SettlementReceived Then
                    If objLedgerDepositRec Is Nothing Then
                        objLedgerDepositRec = LedgerDepositListRec_ToObject(objLedgerSettlementItem.StringData1)
                    End If
                End If
            End If
        Next

        'Get amount owed
        'If amount owed is less than tendered value then max it at amount owed
        Dim dTenderValueRemaining As Decimal = dTenderedVal
        ' The cap is the total to pay plus the tendered value, minus cashback. For example, total
        ' to pay 0, tendered 30 and cashback 5 give a cap of 25, so 25 is posted rather than 30.
        Dim dMaxLedgerSettlmentsOutstanding As Decimal = objTotalsResult.m_dTotalToPay + dTenderedVal - objTotalsResult.m_dTotalCashBack

        If objTrans.RefundFlags.IsRefund Then
            ' For refunds the value is raised to the cap rather than lowered, which limits the
            ' size of negative amounts. For example, tendered -40 against a cap of -30 becomes
            ' -30.
            If dTenderValueRemaining < dMaxLedgerSettlmentsOutstanding Then
                dTenderValueRemaining = dMaxLedgerSettlmentsOutstanding
            End If
        Else
            If dTenderValueRemaining > dMaxLedgerSettlmentsOutstanding Then
                dTenderValueRemaining = dMaxLedgerSettlmentsOutstanding
            End If
        End If


        ' The refund flag is passed on to CommitLedgerSettlement.
        Dim bIsRefund As Boolean = False

        If Not objTrans Is Nothing Then
            bIsRefund = objTrans.RefundFlags.IsRefund
        End If


        ' When StockLink is configured the found ledger record is not used; the StockLink helper
        ' prompts for its own customer data.
        If EposDatabase.cGlobalOptions.GetOption.StockLinkDataBasePath.Length > 0 Then
            keyReturn = AddNewLedgerSettlement_StockLink(objTrans, objMediaItem, objMediaRec, dTenderValueRemaining, objCurrentClerk, objKeyEventArgs)
        Else
            If Not objLedgerDepositRec Is Nothing Then
                ' The capped value is placed in dRetValue before keyReturn is handed to
                ' CommitLedgerSettlement.
                keyReturn.dRetValue = dTenderValueRemaining
                CommitLedgerSettlement(objThisEcr, keyReturn, objMediaItem, objMediaRec, objLedgerDepositRec, objCurrentClerk, bIsRefund, bShowPrompt, bUnattended)
            Else
                ' No line carried a ledger record, so the StockNet route receives the capped value
                ' and the whole transaction.
                keyReturn = AddNewLedgerSettlement_StockNet(objThisEcr, objMediaItem, objMediaRec, dTenderValueRemaining, objTrans, objCurrentClerk, objKeyEventArgs, bShowPrompt, bUnattended)
            End If
        End If

        Return keyReturn

    End Function


    ''' <summary>
    ''' Follows the settlement flow but matches deposit-taken lines and remembers the matching line.
    ''' It also applies a second cap, the deposit received less the deposit already posted, so the
    ''' amount posted never exceeds the unposted deposit.
    ''' </summary>
    Private Function AddNewDepositsTaken(ByVal objThisEcr As EposDatabase.cECRRec, _
                                             ByRef objTrans As EposDatabase.cTransaction, _
                                             ByRef arrDepositTakenLines As ArrayList, _
                                             ByVal objMediaRec As EposDatabase.cMediaRec, _
                                             ByVal dTenderedVal As Decimal, _
                                             ByRef objMediaItem As EposDatabase.cTransItem, _
                                             ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                             ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                             ByVal bShowPrompt As Boolean, _
                                             ByVal bUnattended As Boolean) As KEYRETURN_STRUCT

        Dim keyReturn As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        keyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK
        keyReturn.szText = String.Empty
        keyReturn.dRetValue = 0

        Dim objLedgerDepositRec As SoapApis.LedgerReference.cLedgerDepositListRec = Nothing


        Dim objTotalsResult As EposDatabase.cGetTotalsResult = objTrans.GetTotals(False)


        Dim objDepositTakenLine As EposDatabase.cTransItem = Nothing

        'Get the Deposit received line for the Location.
        For Each objDepositTakenItem As EposDatabase.cTransItem In arrDepositTakenLines
            If objDepositTakenItem.StringData1.Length <> 0 Then
                ' A line qualifies if it has data and is either a BusDateTakenCheck line or has a
                ' DepositReceived credit type. Only the first match sets both the record and the
                ' line.
                If objDepositTakenItem.LineType = EposDatabase.cTransItem.eLineTypes.eLineType_BusDateTakenCheck Then
                    If objLedgerDepositRec Is Nothing Then
                        objLedgerDepositRec = LedgerDepositListRec_ToObject(objDepositTakenItem.StringData1)
                        ' The source line is kept with its record so CommitDepositRecieved can
                        ' work against that exact line.
                        objDepositTakenLine = objDepositTakenItem
                    End If
                End If
                If objDepositTakenItem.CreditType = EposDatabase.cTransItem.eCreditType.eCreditType_DepositReceived Then
                    If objLedgerDepositRec Is Nothing Then
                        objLedgerDepositRec = LedgerDepositListRec_ToObject(objDepositTakenItem.StringData1)
                        objDepositTakenLine = objDepositTakenItem
                    End If
                End If
            End If
        Next


        'Get amount owed
        'If amount owed is less than tendered value then max it at amount owed
        Dim dTenderValueRemaining As Decimal = dTenderedVal
        Dim dMaxLedgerSettlmentsOutstanding As Decimal = objTotalsResult.m_dTotalToPay + dTenderedVal - objTotalsResult.m_dTotalCashBack

        Dim dDepositRecieved As Decimal = objTotalsResult.m_dDepositPostedValue
        ' For example, a received value of 100 with 40 already posted leaves at most 60 to take.
        Dim dMaxDepositsTaken As Decimal = objTotalsResult.m_dDepositRecievedValue - dDepositRecieved

        If dMaxDepositsTaken <> dTenderValueRemaining Then
            System.Threading.Thread.Sleep(0)
        End If

        ' Both caps are applied in turn. For sales the result is the smallest of the tender and
        ' the two caps; for refunds it is the largest. For example, tendered 80 with a totals cap
        ' of 90 and a deposit cap of 60 posts 60.
        If objTrans.RefundFlags.IsRefund Then
            If dTenderValueRemaining < dMaxLedgerSettlmentsOutstanding Then
                dTenderValueRemaining = dMaxLedgerSettlmentsOutstanding
            End If

            If dTenderValueRemaining < dMaxDepositsTaken Then
                dTenderValueRemaining = dMaxDepositsTaken
            End If
        Else
            If dTenderValueRemaining > dMaxLedgerSettlmentsOutstanding Then
                dTenderValueRemaining = dMaxLedgerSettlmentsOutstanding
            End If

            If dTenderValueRemaining > dMaxDepositsTaken Then
                dTenderValueRemaining = dMaxDepositsTaken
            End If
        End If

        Dim bIsRefund As Boolean = False

        If Not objTrans Is Nothing Then
            bIsRefund = objTrans.RefundFlags.IsRefund
        End If

        ' Routing is the same as for settlements, with deposit-specific helpers.
        If EposDatabase.cGlobalOptions.GetOption.StockLinkDataBasePath.Length > 0 Then
            keyReturn = AddNewDepositsTaken_StockLink(objTrans, objMediaItem, objMediaRec, dTenderValueRemaining, objCurrentClerk, objKeyEventArgs)
        Else
            If Not objLedgerDepositRec Is Nothing Then
                keyReturn.dRetValue = dTenderValueRemaining
                ' Unlike the settlement commit, this also passes the matched deposit line.
                CommitDepositRecieved(objThisEcr, keyReturn, objMediaItem, objMediaRec, objLedgerDepositRec, objCurrentClerk, bIsRefund, bShowPrompt, objDepositTakenLine, bUnattended)
            Else
                keyReturn = AddNewDepositsTaken_StockNet(objThisEcr, objMediaItem, objMediaRec, dTenderValueRemaining, objTrans, objCurrentClerk, objKeyEventArgs, bShowPrompt, bUnattended)
            End If
        End If

        Return keyReturn

    End Function

    ''' <summary>
    ''' dRetValue is preset to the value to post and is what gets written. A refund uses the
    ''' refund-deposit dialog. A sale goes through customer search and deposit details, writes a
    ''' Ledger row and a matching Balances row, and then marks the deposit-received lines as
    ''' applied. If the takings check fails, the preset OK result is returned with nothing shown or
    ''' posted.
    ''' </summary>
    Private Function AddNewLedgerSettlement_StockLink(ByRef objTrans As EposDatabase.cTransaction, _
                                                      ByVal objMediaItem As EposDatabase.cTransItem, _
                                                      ByVal objMediaRec As EposDatabase.cMediaRec, _
                                                      ByVal dValToPost As Decimal, _
                                                      ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                                      ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim keyReturn As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        keyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK
        keyReturn.szText = String.Empty
        keyReturn.dRetValue = dValToPost

        Dim objTotals As EposDatabase.cGetTotalsResult = objTrans.GetTotals(False)
        ' Dialogs and posting happen only when Fabs of the total takings is at least Fabs of the
        ' value to post.
        If Fabs(objTotals.m_dTotalTakings) >= Fabs(keyReturn.dRetValue) Then
            If objTrans.RefundFlags.IsRefund Then
                ' The dialog is built with the StockLink location code, the amount and the current
                ' session, and is shown modally over m_ObjBaseForm.
                Dim objRefundDeposit As frmRefundDeposit = New frmRefundDeposit(EposDatabase.cGlobalOptions.GetOption.StockLinkLocationCode, keyReturn.dRetValue, GetCurrentSession)
                objRefundDeposit.ShowDialog(m_ObjBaseForm)
                If objRefundDeposit.DialogResult = Windows.Forms.DialogResult.OK Then
                    ' useDeposit is called only after OK, and each failure result is mapped to
                    ' user text.
                    Select Case objRefundDeposit.useDeposit(keyReturn.dRetValue).eResult
                        Case frmRefundDeposit.eUsedResult.eDataBaseUpdateError
                            keyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                            keyReturn.szText = EposDatabase.cUsrTxt.Txt("Database Update Error")
                        Case frmRefundDeposit.eUsedResult.eInsufficentFunds
                            keyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                            keyReturn.szText = EposDatabase.cUsrTxt.Txt("Insufficient Funds")
                        Case frmRefundDeposit.eUsedResult.eNoSelectedCustomer
                            keyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                            keyReturn.szText = EposDatabase.cUsrTxt.Txt("No Customer Selected")
                        Case frmRefundDeposit.eUsedResult.eNOError
                            keyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK
                    End Select
                Else
                    ' Closing or cancelling the dialog is reported as an error, so the tender does
                    ' not go through.
                    keyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                    keyReturn.szText = EposDatabase.cUsrTxt.Txt("Deposit Refund Cancelled")
                End If
                ' The form is disposed only after its result and useDeposit have been read.
                objRefundDeposit.Dispose()
                objRefundDeposit = Nothing
            Else
                'Accounts payable at customer level
                Dim MarketLnk2RecSet As New EposDatabase.cStockLinkRecordSet(EposDatabase.cGlobalOptions.GetOption.StockLinkDataBasePath, EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBasePass, EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)
                ' This is a connection test before any dialog is shown; its error text is passed
                ' straight to the user.
                If Not MarketLnk2RecSet.OpenConnection(2) Then
                    keyReturn.szText = MarketLnk2RecSet.GetLastError()
                    keyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                End If
                ' The shared connection is closed whether or not it opened, so no connection is
                ' held while the user works through the dialogs.
                EposDatabase.cStockLinkRecordSet.CloseConnection()
                If keyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                    Dim objFormPayee As frmCustomerSearch = New frmCustomerSearch(EposDatabase.cGlobalOptions.GetOption.StockLinkLocationCode)
                    objFormPayee.ShowDialog(m_ObjBaseForm)

                    If objFormPayee.DialogResult = Windows.Forms.DialogResult.OK Then
                        Dim objSelectedCustomer As EposDatabase.cCustomerInfo = objFormPayee.SelectedCustomer
                        If Not objSelectedCustomer Is Nothing Then
                            Dim objCustomerDeposit As frmEnterDepositDetails = New frmEnterDepositDetails(objSelectedCustomer)
                            Dim DeposittoFormResult As Windows.Forms.DialogResult
                            ' The details form is shown only if the customer has an open business
                            ' week. Otherwise an error naming the global location code is set, and
                            ' the Cancel result skips posting.
                            If objCustomerDeposit.HasOpenBusWeek() Then
                                objCustomerDeposit.ShowDialog(m_ObjBaseForm)
                                DeposittoFormResult = objCustomerDeposit.DialogResult
                            Else
                                DeposittoFormResult = Windows.Forms.DialogResult.Cancel
                                keyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                keyReturn.szText = EposDatabase.cUsrTxt.Txt("No Open Business Week For Location #1", New String() {EposDatabase.cGlobalOptions.GetOption.LocationCode})
                            End If

                            ' In the no-open-week case the error is already set, so the ElseIf
                            ' below does not overwrite it with "Customer Required".
                            If DeposittoFormResult = DialogResult.OK Then
                                'put data into a newly created accounts payable record
                                Dim objCustomerDepositDetails As frmEnterDepositDetails.cDepositDetails = objCustomerDeposit.ReturnData
                                Dim oMLN2RS As EposDatabase.cStockLinkRecordSet = New EposDatabase.cStockLinkRecordSet(EposDatabase.cGlobalOptions.GetOption.StockLinkDataBasePath, _
                                                                                                                         EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, _
                                                                                                                         EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBasePass, _
                                                                                                                         EposDatabase.cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, _
                                                                                                                         True)
                                ' The invoice number stays 0 unless the Ledger row is added, and
                                ' the Balances step is skipped in that case through bTest.
                                Dim iInvoiceNo As Int64 = 0
                                ' The id = -1 filter opens an empty record set that serves only as
                                ' a target for AddNew.
                                Dim bTest As Boolean = oMLN2RS.Open("Select * From Ledger where id = -1")
                                If bTest Then
                                    oMLN2RS.AddNew()
                                    oMLN2RS.SetFields("Location", objSelectedCustomer.m_szLocation)
                                    oMLN2RS.SetFields("EntryDate", objCustomerDepositDetails.DateTaken)
                                    oMLN2RS.SetFields("Type", "L")
                                    oMLN2RS.SetFields("CreatedBy", objCurrentClerk.Description)
                                    ' The booking date is formatted with "/" separators, and the
                                    ' time is zero-padded to hours and minutes. For example, 9:05
                                    ' is written as "09:05".
                                    oMLN2RS.SetFields("BookingDate", EposDatabase.cUtilities.FormatDateString(objCustomerDepositDetails.m_dtPartyDate, False, "/"))
                                    oMLN2RS.SetFields("BookingTime", objCustomerDepositDetails.m_dtPartyTime.Hour.ToString.PadLeft(2, "0"c) & ":" & _
                                                      objCustomerDepositDetails.m_dtPartyTime.Minute.ToString.PadLeft(2, "0"c))
                                    oMLN2RS.SetFields("Complete", 0)
                                    oMLN2RS.SetFields("Editable", 1)
                                    oMLN2RS.SetFields("CustomerCode", objSelectedCustomer.m_lCustomerNo)
                                    oMLN2RS.SetFields("ContactName", objCustomerDepositDetails.m_szContactName)
                                    oMLN2RS.SetFields("ContactNum", objCustomerDepositDetails.m_szContactPhone)
                                    oMLN2RS.SetFields("ContactEMail", objCustomerDepositDetails.m_szContactEmail)
                                    oMLN2RS.SetFields("ContactFax", objCustomerDepositDetails.m_szContactFax)
                                    oMLN2RS.SetFields("CreditCardNum", objCustomerDepositDetails.m_szCreditCardNo)
                                    oMLN2RS.SetFields("ExpiryDate", objCustomerDepositDetails.m_szExpireDate)
                                    oMLN2RS.SetFields("ValidFromDate", objCustomerDepositDetails.m_szStartDate)
                                    oMLN2RS.SetFields("NumberInParty", objCustomerDepositDetails.m_iNoInParty)
                                    oMLN2RS.SetFields("issueNum", objCustomerDepositDetails.m_iIssueNo)
                                    ' The whole posted value is billed, and nothing is left
                                    ' outstanding.
                                    oMLN2RS.SetFields("BillTotal", keyReturn.dRetValue)
                                    oMLN2RS.SetFields("BillOutStanding", 0)
                                    ' The next account control reference becomes BillRef and is
                                    ' reused as Invoice in Balances, which links the two rows.
                                    iInvoiceNo = oMLN2RS.NextControlRef(EposDatabase.cStockLinkRecordSet.enumControlType.ControlAccountRef)
                                    oMLN2RS.SetFields("BillRef", iInvoiceNo)
                                    oMLN2RS.SetFields("PayMethod", objMediaRec.m_lMediaNo)
                                    oMLN2RS.SetFields("WCDate", objCustomerDepositDetails.WCDate)
                                    oMLN2RS.Update()
                                Else
                                    keyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                    keyReturn.szText = oMLN2RS.GetLastError()
                                    If keyReturn.szText.Length = 0 Then
                                        keyReturn.szText = EposDatabase.cUsrTxt.Txt("Cannot Add Deposit Received")
                                    End If
                                End If
                                oMLN2RS.Close()
                                ' AndAlso ensures Balances is opened only if the Ledger record set
                                ' opened.
                                bTest = bTest AndAlso oMLN2RS.Open("Select * From Balances where id = -1")
                                If bTest Then
                                    oMLN2RS.AddNew()
                                    oMLN2RS.SetFields("Location", objSelectedCustomer.m_szLocation)                'Location
                                    oMLN2RS.SetFields("Invoice", iInvoiceNo)
                                    oMLN2RS.SetFields("CustCode", objSelectedCustomer.m_lCustomerNo)
                                    oMLN2RS.SetFields("Amount", keyReturn.dRetValue)                'Amount
                                    oMLN2RS.SetFields("BalDate", objCustomerDepositDetails.DateTaken)
                                    oMLN2RS.SetFields("LedgerType", "L")
                                    oMLN2RS.SetFields("BalanceType", "-")   'Negative balanctype
                                    oMLN2RS.SetFields("PaymentType", 1)

                                    oMLN2RS.Update()
                                End If
                                oMLN2RS.Close()

                                'Veriy settlement lines correctaly
                                For Each objTransLine As EposDatabase.cTransItem In objTrans.TransItems.Items()
                                    ' A line is marked only while the result is OK, and only if it
                                    ' is an uncorrected money-received deposit line whose value is
                                    ' not yet applied. Setting LastTopUpValue to TotalValue marks
                                    ' the line as applied, and CardNoUsed records the customer
                                    ' number.
                                    If keyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK AndAlso _
                                        objTransLine.LineType = EposDatabase.cTransItem.eLineTypes.eLineType_MoneyRecieved AndAlso _
                                            objTransLine.ErrorCorrected = False AndAlso _
                                                objTransLine.CreditType = EposDatabase.cTransItem.eCreditType.eCreditType_DepositReceived AndAlso _
                                                    objTransLine.LastTopUpValue <> objTransLine.TotalValue Then

                                        objTransLine.LastTopUpValue = objTransLine.TotalValue
                                        objTransLine.CardNoUsed = CStr(objSelectedCustomer.m_lCustomerNo)

                                    End If
                                Next

                            ElseIf keyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                                ' The details form was cancelled with no earlier error, which is
                                ' reported as a missing customer.
                                keyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                keyReturn.szText = EposDatabase.cUsrTxt.Txt("Customer Required")
                            End If
                            objCustomerDeposit.Dispose()
                            objCustomerDeposit = Nothing
                        Else
                            ' The search returned OK but no customer was selected.
                            keyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                            keyReturn.szText = EposDatabase.cUsrTxt.Txt("Customer Required")
                        End If
                    Else
                        ' Cancelling the customer search fails the deposit.
                        keyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        keyReturn.szText = EposDatabase.cUsrTxt.Txt("Failed To Receive Deposit")
                    End If
                    ' The search form is disposed only after its selected customer and the deposit
                    ' steps have been used.
                    objFormPayee.Dispose()
                    objFormPayee = Nothing
                End If
            End If
        End If

        ' On success dRetValue still holds the posted value.
        Return keyReturn

    End Function

#End Region


End Class
