' Handles four kinds of tender media for the engine: Viva money vouchers, employee cash, API
' orders and employee points. Each handler builds a cMediaCardResult that starts as ResultOK and
' is switched to ResultError, with text for the user, at the first failed check, so the caller
' only has to read that one object. The employee cash and employee points handlers both depend on
' the transaction's employee card line item, which supplies the card number, scheme, balances and
' packed flag bits. Remote calls go through request objects that are created for each call and
' disposed before the handler returns. Employee cash is split into a check step (budget, prompts,
' override) and a commit step that posts to the loyalty service, and the commit runs only after
' the check succeeds.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports EposDatabase.cFR3
Imports EposDatabase
Imports System.Linq
Imports EposDatabase.cJSON.cJsonRequests
Imports WebSocketSharp

Partial Public Class cEposEngine
    Inherits PosLink.cEngineBase

    ''' <summary>
    ''' Redeems or credits a Viva money voucher for dValue and returns the outcome. An empty
    ''' szSwipeNo means the number is typed at a prompt when a user is present. Sales check the
    ''' balance and then call UseVoucher. Refunds check the balance and then call CreditVoucher. The
    ''' result's value and reader type can change along the way, so callers should read them from
    ''' the result rather than from their own arguments.
    ''' </summary>
    Private Function HandleVivaMedia(ByVal objThisEcr As EposDatabase.cECRRec, ByRef objTrans As EposDatabase.cTransaction, ByVal dValue As Double, ByVal szSwipeNo As String, ByVal eReaderType As EposDatabase.cKeyboardWedge.ReaderTypes, ByVal bUnattended As Boolean) As cMediaCardResult
        Dim objRetValue As New cMediaCardResult

        ' These defaults describe a successful result at the requested value, and each later
        ' branch overwrites only the fields it needs.
        objRetValue.m_szText = String.Empty
        objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultOK
        objRetValue.m_szCardRedeemedOn = String.Empty
        objRetValue.m_szCardNumberHash = String.Empty
        objRetValue.m_dValue = dValue
        objRetValue.m_szJournalText = String.Empty
        objRetValue.m_eReaderType = eReaderType

        ' Refunds are rejected unless they are being done by transaction. This rejection sits
        ' outside the Else branch, so the journal-text copy at the end does not run and
        ' m_szJournalText stays empty here.
        If objTrans.RefundFlags.IsRefund AndAlso objTrans.RefundFlags.m_bRefundnByTransaction = False Then
            objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultError
            objRetValue.m_szText = cUsrTxt.Txt("Refund only allowed through Function 213 - Refund Transaction")
        Else
            ' The Viva interface settings supply the credentials, URL, timeout and workstation
            ' code that are used to build the request object below.
            Dim objInterface As EposDatabase.cInterfaces.cVivaInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eVivaInterface)
            ' A blank password or user name ends the handler with ResultError and empty text, so
            ' nothing is shown to the user.
            If objInterface.Password.Length > 0 Then
                If objInterface.UserName.Length > 0 Then
                    ' A card number passed in by a reader skips the prompt. The prompt appears
                    ' only when no number arrived with the call.
                    If szSwipeNo = String.Empty Then
                        If bUnattended = False Then
                            ' When the dialog returns OK, the typed or swiped number replaces
                            ' szSwipeNo. Cancelling leaves the result as an error with empty text.
                            Dim frm As New frmAlphaEntry("Enter Viva Money Card Media code", cMagCardConfig.eNumCardTypes.eVivamoney, 30, False, False, True, False)
                            frm.ShowDialog(m_ObjBaseForm)
                            If frm.DialogResult = Windows.Forms.DialogResult.OK Then
                                szSwipeNo = frm.ReturnString
                                ' The reader type on the result is replaced by however the number
                                ' was actually entered in the dialog, overriding the eReaderType
                                ' argument.
                                objRetValue.m_eReaderType = frm.EntryMethodUsed
                            Else
                                objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                szSwipeNo = String.Empty
                            End If
                            frm.Dispose()
                        Else
                            ' Unattended mode has no way to ask for a card number, so a missing
                            ' number is an immediate error.
                            objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                            objRetValue.m_szText = cUsrTxt.Txt("No Card Number")
                        End If
                    End If

                    ' Every earlier failure has already set ResultError, so from here on the code
                    ' only runs with credentials present and a card number obtained.
                    If objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                        ' An OK dialog that returned an empty string lands in the Else branch and
                        ' gives an error with no text.
                        If szSwipeNo.Length > 0 Then
                            ' The request object is built fresh for this call and disposed once
                            ' the branch below finishes.
                            Dim objVivaRequests As cVivaRequests = New cVivaRequests(objThisEcr, mainModule.gblOptions.szAppPath, objInterface.TimeOut, _
                                                                                     cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, _
                                                                                     objInterface.UserName, objInterface.Password, objInterface.URL, mainModule.gblOptions.szVersionString, _
                                                                                     objInterface.WorkstationCode)

                            Dim dAmount As Decimal
                            ' The refund value is negated into the Decimal dAmount, so a refund of
                            ' -5.00 is credited to the voucher as 5.00.
                            If objTrans.RefundFlags.IsRefund Then
                                dAmount = dValue * -1
                                Dim objViva As cVivaRequests.cCheckVouchersResult = objVivaRequests.CheckBalance(szSwipeNo)
                                Dim bOk As Boolean
                                If objViva.m_bError = False Then
                                    'Can you be credited this amount?
                                    If objViva.m_dIssuedValue <> 0 Then
                                        If dAmount <= objViva.ValueUsed Then
                                            bOk = True
                                        End If
                                    Else
                                        bOk = True
                                    End If
                                    If bOk Then
                                        ' On success the card number is recorded as the card
                                        ' redeemed on, and m_dValue keeps the original, unnegated
                                        ' refund value.
                                        Dim objVivaRes As cVivaRequests.cCreditVouchersResult = objVivaRequests.CreditVoucher(szSwipeNo, dAmount)
                                        If objVivaRes.m_bError = False Then
                                            objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultOK
                                            objRetValue.m_dValue = dValue
                                            objRetValue.m_szCardRedeemedOn = szSwipeNo
                                        Else
                                            objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                            objRetValue.m_szText = objVivaRes.m_szError
                                        End If
                                    Else
                                        objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                        objRetValue.m_szText = cUsrTxt.Txt("You Can Only Refund A Maximum Value Of") & " " & FormatVal(objViva.ValueUsed)
                                    End If
                                Else
                                    objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                    objRetValue.m_szText = objViva.m_szError
                                End If
                            Else
                                'Check Balance
                                Dim objViva As cVivaRequests.cCheckVouchersResult = objVivaRequests.CheckBalance(szSwipeNo)
                                ' The balance check must succeed before any spend is attempted. If
                                ' it fails, its error text is passed straight back to the caller.
                                If objViva.m_bError = False Then
                                    'Work Out How Much
                                    If objViva.m_dBalance < dValue Then
                                        ' A positive balance below the requested value can be
                                        ' offered as a partial redemption. For example, with 20.00
                                        ' requested and 12.50 on the card, choosing the second
                                        ' button redeems 12.50. A zero or negative balance is
                                        ' refused outright.
                                        If objViva.m_dBalance > 0 Then
                                            If Not bUnattended Then
                                                ' The first button, Cancel, is the default. Only the
                                                ' second button, labelled with the balance, accepts
                                                ' the partial amount and lowers dValue to that
                                                ' balance.
                                                If SafeShowMsgBox(cUsrTxt.Txt("Insufficient Balance To Redeem #1", {FormatVal(dValue)}), cUsrTxt.Txt("You Have #1 Available To Spend", {FormatVal(objViva.m_dBalance)}), 30, _
                                                         cUsrTxt.Txt("Cancel"), cUsrTxt.Txt("Redeem") & " " & FormatVal(objViva.m_dBalance), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1) = frmPopupBase.eButtonSelected.eButton2 Then
                                                    dValue = objViva.m_dBalance
                                                Else
                                                    objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                                    objRetValue.m_szText = String.Empty
                                                End If
                                            Else
                                                ' Unattended sales cannot ask for confirmation, so
                                                ' any shortfall fails with fixed text.
                                                objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                                objRetValue.m_szText = "Insufficient Balance"
                                            End If
                                        Else
                                            objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                            objRetValue.m_szText = cUsrTxt.Txt("Voucher Has Zero Balance")
                                        End If
                                    End If
                                    ' The amount sent here is dValue after any partial-balance
                                    ' adjustment, so the spend never goes above the balance that
                                    ' was just read.
                                    If objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                                        Dim objVivaRes As cVivaRequests.cUseVouchersResult = objVivaRequests.UseVoucher(szSwipeNo, dValue)
                                        If objVivaRes.m_bError = False Then
                                            ' The expiry date and voucher name come from the
                                            ' earlier balance check. The remaining balance and the
                                            ' reference come from the spend response, and that
                                            ' reference is stored in both TransRef and Reference.
                                            objRetValue.m_dtExpireDate = objViva.m_dtValidTo
                                            objRetValue.m_szGuestName = objViva.m_szVoucherName
                                            objRetValue.m_szCardRedeemedOn = szSwipeNo
                                            objRetValue.m_dCardBalance = objVivaRes.m_dBalance
                                            objRetValue.m_szTransRef = objVivaRes.m_szRef
                                            objRetValue.m_szReference = objVivaRes.m_szRef
                                            objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultOK
                                            objRetValue.m_dValue = dValue
                                        Else
                                            objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                            objRetValue.m_szText = objVivaRes.m_szError
                                        End If
                                    End If
                                Else
                                    objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                    objRetValue.m_szText = objViva.m_szError
                                End If
                            End If
                            ' The request object is disposed on both the refund and the sale
                            ' paths, whatever their outcome.
                            objVivaRequests.Dispose()
                        Else
                            objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                        End If
                    End If
                Else
                    objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                End If
            Else
                objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultError
            End If
            ' Inside this branch, any failure also copies its user text into the journal text, so
            ' the journal records the same reason the user was shown.
            If objRetValue.m_iRetCode <> EngineEnums.eNumRetCode.ResultOK Then
                objRetValue.m_szJournalText = objRetValue.m_szText
            End If
        End If
        Return objRetValue
    End Function

    ''' <summary>
    ''' Employee cash tender runs the validation and prompting step first. The loyalty service is
    ''' posted to only when that step returns ResultOK.
    ''' </summary>
    Private Function HandleEmployeeCashMedia(ByVal objThisEcr As EposDatabase.cECRRec, ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, ByVal dValue As Double, ByVal objMediaRec As EposDatabase.cMediaRec, ByVal bErrorOnInsuffienctBalance As Boolean, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen, ByVal bUnattended As Boolean) As cMediaCardResult

        Dim objRetValue As cMediaCardResult = HandleEmployeeCashMedia_Check(objThisEcr, objJournal, objTrans, dValue, objMediaRec, bErrorOnInsuffienctBalance, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended)
        ' The commit step can still turn an OK check into an error if the remote call fails. In
        ' that case the returned object carries the service's error instead.
        If objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultOK Then
            'Do It
            HandleEmployeeCashMedia_Commit(objRetValue, objThisEcr, objCurrentClerk)
        End If
        Return objRetValue
    End Function

    ''' <summary>
    ''' Posts the employee cash spend to the loyalty web service, using the card number, scheme and
    ''' value chosen by the check step, and updates objRetValue in place with the service reference
    ''' or an error.
    ''' </summary>
    Private Sub HandleEmployeeCashMedia_Commit(ByRef objRetValue As cMediaCardResult, ByVal objThisEcr As EposDatabase.cECRRec, ByVal objCurrentClerk As EposDatabase.cClerkRec)

        ' Connection details come from the global options. The request object is disposed at the
        ' end whatever the outcome.
        Dim objLoyaltyRequests As New cPosLinkLoyaltyRequests(objThisEcr, mainModule.gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, _
                                                              cGlobalOptions.GetOption.LocationCode, _
                                                              cGlobalOptions.GetOption.WebServiceUserName, _
                                                              cGlobalOptions.GetOption.WebServicePassword, mainModule.gblOptions.objLicenceInfo, _
                                                              mainModule.gblOptions.szVersionString, mainModule.gblOptions.objProxyDetails)

        ' The spend is posted as a sale of the credit-cash value type, for the clerk currently
        ' logged in, with the amount as it stands after the check step, which may have been
        ' reduced to the available amount.
        Dim objVivaRes As SoapApis.Loyalty.AddEmployeeTransactionResult = objLoyaltyRequests.AddEmployeeTransaction(String.Empty, _
                                                                                                                     objRetValue.m_szCardRedeemedOn, _
                                                                                                                     objCurrentClerk.ClerkID, _
                                                                                                                     objRetValue.m_lSchemeNoUsed, System.DateTime.Now, _
                                                                                                                     SoapApis.PosLinkLoyaltyWebService.eNumTransType.eSale, _
                                                                                                                     SoapApis.PosLinkLoyaltyWebService.eNumValueType.eCreditCash, objRetValue.m_dValue, 1, String.Empty)

        ' A Nothing response means the call itself failed, so the request object's LastException
        ' becomes the error text. A response flagged with an error supplies its own message.
        If objVivaRes IsNot Nothing Then
            If objVivaRes.m_bError = False Then
                objRetValue.m_szTransRef = objVivaRes.m_szGUID
            Else
                objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                objRetValue.m_szText = objVivaRes.m_szError
            End If
        Else
            objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultError
            objRetValue.m_szText = objLoyaltyRequests.LastException
        End If

        objLoyaltyRequests.Dispose()
        objLoyaltyRequests = Nothing

    End Sub

    ''' <summary>
    ''' Works out how much employee cash the linked employee can still spend on this transaction and
    ''' compares it with dValue. When the value is too high, it offers to reduce it or to override
    ''' through clerk security. It returns ResultOK only when the final value fits the available
    ''' amount or an override was granted.
    ''' </summary>
    Private Function HandleEmployeeCashMedia_Check(ByVal objThisEcr As EposDatabase.cECRRec, ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, ByVal dValue As Double, ByVal objMediaRec As EposDatabase.cMediaRec, ByVal bErrorOnInsuffienctBalance As Boolean, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen, ByVal bUnattended As Boolean) As cMediaCardResult

        Dim objRetValue As New cMediaCardResult

        objRetValue.m_szText = String.Empty
        objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultOK
        objRetValue.m_szCardRedeemedOn = String.Empty
        objRetValue.m_dValue = dValue
        objRetValue.m_szJournalText = String.Empty

        'Is This Employee Cash
        Dim objTransItem As EposDatabase.cTransItem = objTrans.GetLineItem(EposDatabase.cTransItem.eLineTypes.eEmployeeCard)
        ' Without an employee card line on the transaction there is no balance to check against,
        ' so the tender is refused.
        If objTransItem IsNot Nothing Then

            ' The card number and scheme are carried on the result so that the commit step can
            ' post against the same employee.
            objRetValue.m_szCardRedeemedOn = objTransItem.CardNoUsed
            objRetValue.m_lSchemeNoUsed = objTransItem.SchemeNoUsed

            Dim dCardBalance As Double = objTransItem.CardBalance
            Dim lOpeningBalance As Long = objTransItem.OpeningBalance
            Dim dTransactionValue As Double = objTransItem.TotalValue
            Dim lBonusPoints As Long = objTransItem.BonusPoints
            Dim szVariables() As String = objTransItem.StringData1.Split(","c)
            Dim lFlags As Long = objTransItem.ItemFlag1
            Dim bAllowedToUseAllBalance As Boolean
            Dim bFlag2 As Boolean
            Dim bFlag3 As Boolean
            Dim bFlag4 As Boolean
            Dim bFlag5 As Boolean
            Dim bFlag6 As Boolean
            Dim bFlag7 As Boolean
            Dim bFlag8 As Boolean
            Dim bFlag9 As Boolean
            Dim bFlag10 As Boolean
            Dim bFlag11 As Boolean
            Dim bFlag12 As Boolean
            Dim bFlag13 As Boolean
            Dim bFlag14 As Boolean
            Dim bFlag15 As Boolean
            Dim bFlag16 As Boolean


            ' The line item's flag word is unpacked into sixteen booleans. For employee cash, the
            ' first bit decides whether the budget is capped by the employee line's total value.
            EposDatabase.cRecordset.ConvertDecimalToFlag(lFlags, bAllowedToUseAllBalance, bFlag2, _
                                                         bFlag3, bFlag4, bFlag5, bFlag6, bFlag7, _
                                                         bFlag8, bFlag9, bFlag10, bFlag11, _
                                                         bFlag12, bFlag13, bFlag14, bFlag15, bFlag16)

            ' The employee cash already tendered on this transaction is subtracted from the
            ' budget, so that repeated tenders cannot together exceed it.
            Dim objTransTotal As cTotals = objTrans.getMediaTotal(cMediaRec.eNumMediaTypes.eEmployeeCash, True, True)
            Dim dAvailableBudget As Double = dCardBalance
            ' Worked example: card balance 50.00, flag set, line total 30.00. The budget becomes
            ' 30.00. With the flag clear it stays at 50.00. In both cases it can never exceed the
            ' card balance.
            If bAllowedToUseAllBalance Then
                dAvailableBudget = dTransactionValue
                If dAvailableBudget > dCardBalance Then
                    dAvailableBudget = dCardBalance
                End If
            End If
            ' Continuing the example, with 10.00 already tendered the available amount is 30.00 -
            ' 10.00 = 20.00, rounded to two decimals. A negative result is clamped to zero.
            Dim dAvailableToSpend As Double = Math.Round(dAvailableBudget - objTransTotal.dValue, 2)
            If dAvailableToSpend < 0 Then dAvailableToSpend = 0

            ' The same title, which shows the available amount, is used for the popup and for the
            ' final guard's error text.
            Dim szTitle As String = cUsrTxt.Txt("Insufficient Funds #1 Available To Spend", {FormatVal(dAvailableToSpend)})

            ' This marks the button that triggers an override. Its starting value matches no
            ' button a popup returns here, which matters for the unattended path.
            Dim eButtonToPushOn As frmPopupBase.eButtonSelected = frmPopupBase.eButtonSelected.eButton5


            ' Values within the available amount skip all prompting and fall through to the final
            ' guard, which they pass.
            If objRetValue.m_dValue > dAvailableToSpend Then

                Dim eResult As frmPopupBase.eButtonSelected
                If Not bUnattended Then

                    If objMediaRec IsNot Nothing Then
                        ' When partial tender is inhibited, only OK and Override are shown, and
                        ' Override sits on the second button.
                        If objMediaRec.m_bInhibitPartialTender Then
                            eButtonToPushOn = frmPopupBase.eButtonSelected.eButton2
                            eResult = SafeShowMsgBox(cUsrTxt.Txt("Insufficient Funds"), szTitle, 30, cUsrTxt.Txt("OK"), cUsrTxt.Txt("Override"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                        Else
                            ' With partial tender allowed, the second button tenders just the
                            ' available amount and the third button asks for an override.
                            eButtonToPushOn = frmPopupBase.eButtonSelected.eButton3
                            eResult = SafeShowMsgBox(cUsrTxt.Txt("Insufficient Funds"), szTitle, 30, cUsrTxt.Txt("OK"), "Use " & FormatVal(dAvailableToSpend), cUsrTxt.Txt("Override"), String.Empty, frmPopupBase.eButtonSelected.eButton1)
                        End If
                    Else
                        ' With no media record, the Use and Override buttons appear only when
                        ' something is available. Otherwise only OK is shown, which leads to the
                        ' error branch.
                        If dAvailableToSpend <> 0 Then
                            eButtonToPushOn = frmPopupBase.eButtonSelected.eButton3
                            eResult = SafeShowMsgBox(cUsrTxt.Txt("Insufficient Funds"), szTitle, 30, cUsrTxt.Txt("OK"), "Use " & FormatVal(dAvailableToSpend), cUsrTxt.Txt("Override"), String.Empty, frmPopupBase.eButtonSelected.eButton1)
                        Else
                            eButtonToPushOn = frmPopupBase.eButtonSelected.eButton3
                            eResult = SafeShowMsgBox(cUsrTxt.Txt("Insufficient Funds"), szTitle, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                        End If

                    End If

                Else
                    ' Unattended mode reports the shortfall and forces the result to the first
                    ' button, which matches neither the override button nor the Use branch, so the
                    ' error stands.
                    objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                    objRetValue.m_szText = cUsrTxt.Txt("Insufficient Funds")
                    eResult = frmPopupBase.eButtonSelected.eButton1
                End If


                ' The override test comes before the Use test, so when the override sits on the
                ' second button, pressing it always asks for an override rather than reducing the
                ' value.
                If eResult = eButtonToPushOn Then
                    Dim bAllowedToOverrride As Boolean = False
                    Dim objClerkSecurity As New cClerkSecurity
                    Dim objResult As cClerkSecurityOverrideResult = Nothing
                    ' The override prompt returns the clerk security that was used. Only a record
                    ' that allows overriding the employee balance permits the spend.
                    objResult = ClerkSecurityOverride(objCurrentClerk, cUsrTxt.Txt("Override Balance"), bUnattended, objTrans, False)
                    If objResult.m_objClerkSecurity IsNot Nothing Then
                        bAllowedToOverrride = objResult.m_objClerkSecurity.m_bOverrideEmployeeBalance
                        If bAllowedToOverrride Then
                            ' The overriding clerk is recorded on the key event args so that the
                            ' caller knows who authorised the overspend.
                            objKeyEventArgs.SecurityClerkOverride = objResult.m_lClerkUsed
                        End If
                    Else
                        bAllowedToOverrride = False
                    End If


                    If bAllowedToOverrride Then
                        ' Raising the available amount to the requested value lets the final guard
                        ' accept the full amount.
                        dAvailableToSpend = objRetValue.m_dValue
                        objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultOK
                    Else
                        objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                    End If

                ElseIf eResult = frmPopupBase.eButtonSelected.eButton2 Then
                    ' Choosing Use lowers the tender to the available amount. In the example
                    ' above, a request of 25.00 becomes 20.00.
                    objRetValue.m_dValue = dAvailableToSpend
                Else
                    ' OK or any unexpected button cancels the tender. The text stays as already
                    ' set, which is empty on the attended path.
                    objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                End If
            End If
            ' This final check keeps any OK result from carrying a value above the available
            ' amount after the branches above have run.
            If objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultOK AndAlso objRetValue.m_dValue > dAvailableToSpend Then
                objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                objRetValue.m_szText = szTitle
            End If
        Else
            ' The employee cash check cannot proceed unless an employee card line is present, so
            ' the tender fails here with an error message.
            objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultError
            objRetValue.m_szText = cUsrTxt.Txt("Employee Not Linked To Transaction")
        End If
        Return objRetValue

    End Function
    ''' <summary>
    ''' API order media needs no remote call for sales. For refunds, the original order is sent back
    ''' to the web service with DoAPIOrderRefund, and the refund value is accepted only if that call
    ''' succeeds.
    ''' </summary>
    Private Function HandleAPIOrderMedia(ByVal objThisEcr As EposDatabase.cECRRec, ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, ByVal dValue As Double, ByVal objMediaRec As EposDatabase.cMediaRec, ByVal bErrorOnInsuffienctBalance As Boolean, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen, ByVal bUnattended As Boolean) As cMediaCardResult
        Dim objRetValue As New cMediaCardResult

        objRetValue.m_szText = String.Empty
        objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultOK
        objRetValue.m_szCardRedeemedOn = String.Empty

        ' The value starts at zero and is set to dValue only on a successful path, so a failed
        ' refund reports no value.
        objRetValue.m_dValue = 0
        objRetValue.m_szJournalText = String.Empty

        ' Sales are accepted as given. Only refunds are checked with the web service.
        If objTrans.RefundFlags.IsRefund Then
            'This Transaction Is A Refund
            If objTrans.IntegratorId.Length > 0 Then
                ' The original transaction GUID is turned into the numeric source transaction id
                ' that CreateOrderJSON expects.
                Dim lSourceTransaction As Long = cUtilities.GuidToLong(objTrans.RefundFlags.OriginalTransGuid)
                Dim eSource As cStockNetConnection.enumOrderType = cStockNetConnection.enumOrderType.ePosTransaction
                ' Kiosk orders are labelled with the kiosk source type. All other orders go out as
                ' POS transactions.
                If objTrans.OrderType = cTransaction.eNumOrderType.eKioskOrder Then
                    eSource = cStockNetConnection.enumOrderType.eKiosk
                End If

                ' The basket JSON is built for the original transaction GUID and is sent along
                ' with the refund request.
                Dim szBasketData As String = objTrans.CreateOrderJSON(lSourceTransaction, "", _
                                                                      objTrans.TransactionPos, objTrans.RefundFlags.OriginalTransGuid, "", String.Empty, Nothing, True, False, _
                                                                      Nothing, eSource, objTrans.TrackType, objTrans.Offset, _
                                                                      String.Empty, Nothing, mainModule.gblOptions.szVersionString, "", Nothing)

                Dim objReqs As New cEPOSFileImportRequests(cGlobalOptions.GetOption.CompanyCode, _
                                               cGlobalOptions.GetOption.LocationCode, _
                                               cGlobalOptions.GetOption.WebServiceUserName, _
                                               cGlobalOptions.GetOption.WebServicePassword, _
                                               objThisEcr, mainModule.gblOptions.szAppPath, mainModule.gblOptions.szVersionString, mainModule.gblOptions.objProxyDetails)
                ' The refund call carries the value, the basket and the transaction's integrator
                ' id. Its isError flag decides the outcome.
                Dim objres As cEPOSFileImportRequests.DoAPIOrderRefundResult = objReqs.DoAPIOrderRefund(dValue, szBasketData, objTrans.IntegratorId)
                If objres.isError = False Then

                    objRetValue.m_dValue = dValue

                Else

                    objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                    objRetValue.m_szText = objres.errorMessage
                    ' The service's error message is passed through DecodeXMLError before it is
                    ' returned as the user text.
                    cUtilities.DecodeXMLError(objRetValue.m_szText)

                End If
                objReqs.Dispose()

            Else
                objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                objRetValue.m_szText = "No Integrator Id For Transaction"
            End If

        Else
            ' A sale with API order media is accepted at the requested value without any check.
            objRetValue.m_dValue = dValue
        End If
        Return objRetValue

    End Function


    ''' <summary>
    ''' Pays for employee-points items on the transaction by redeeming the linked employee's points.
    ''' One path uses the interactive redemption form. The other posts the required points to the
    ''' loyalty service and records the redemption on each item. The result's value is the money
    ''' value of the redeemed items, built up item by item.
    ''' </summary>
    Private Function HandleEmployeePointsMedia(ByVal objThisEcr As EposDatabase.cECRRec, ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, ByVal dValue As Double, ByVal objMediaRec As EposDatabase.cMediaRec, ByVal bErrorOnInsuffienctBalance As Boolean, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen, ByVal bUnattended As Boolean) As cMediaCardResult

        Dim objRetValue As New cMediaCardResult

        objRetValue.m_szText = String.Empty
        objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultOK
        objRetValue.m_szCardRedeemedOn = String.Empty

        ' The value starts at zero because it is accumulated from the redemptions rather than
        ' taken from dValue.
        objRetValue.m_dValue = 0
        objRetValue.m_szJournalText = String.Empty

        Dim objTransItem As EposDatabase.cTransItem = objTrans.GetLineItem(EposDatabase.cTransItem.eLineTypes.eEmployeeCard)
        If objTransItem IsNot Nothing Then

            objRetValue.m_szCardRedeemedOn = objTransItem.CardNoUsed
            objRetValue.m_lSchemeNoUsed = objTransItem.SchemeNoUsed

            Dim dCardBalance As Double = objTransItem.CardBalance
            Dim lOpeningBalance As Long = objTransItem.OpeningBalance
            Dim dTransactionValue As Double = objTransItem.TotalValue
            Dim lBonusPoints As Long = objTransItem.BonusPoints
            Dim szVariables() As String = objTransItem.StringData1.Split(","c)
            Dim lFlags As Long = objTransItem.ItemFlag1
            Dim bFlag1 As Boolean
            Dim bAllowedToUseAllBalance As Boolean
            Dim bFlag3 As Boolean = False
            Dim bFlag4 As Boolean = False
            Dim bFlag5 As Boolean = False
            Dim bFlag6 As Boolean = False
            Dim bFlag7 As Boolean = False
            Dim bFlag8 As Boolean = False
            Dim bFlag9 As Boolean = False
            Dim bFlag10 As Boolean = False
            Dim bFlag11 As Boolean = False
            Dim bFlag12 As Boolean = False
            Dim bFlag13 As Boolean = False
            Dim bFlag14 As Boolean = False
            Dim bFlag15 As Boolean = False
            Dim bFlag16 As Boolean = False


            ' Here the allow-all-balance setting is read from the second flag bit, not the first
            ' as in the employee cash check.
            EposDatabase.cRecordset.ConvertDecimalToFlag(lFlags, bFlag1, bAllowedToUseAllBalance, _
                                                         bFlag3, bFlag4, bFlag5, bFlag6, bFlag7, _
                                                         bFlag8, bFlag9, bFlag10, bFlag11, _
                                                         bFlag12, bFlag13, bFlag14, bFlag15, bFlag16)

            ' Points are counted in whole units: the opening balance is rounded to a Long, and the
            ' points already used on this transaction are subtracted from it.
            Dim dAvailableBudget As Long = CLng(Math.Round(lOpeningBalance))

            Dim lPointsUsed As Integer = objTrans.getEmployeePointsUsedTotal(True)

            Dim dAvailableTender As Long = dAvailableBudget - lPointsUsed

            ' Worked example: opening balance 500 with 120 used leaves 380. With the flag set, the
            ' available amount becomes the bonus points instead, capped at the opening balance, so
            ' 200 bonus points gives 200 whatever has already been used.
            If bAllowedToUseAllBalance Then
                dAvailableTender = lBonusPoints
                If dAvailableTender > dAvailableBudget Then
                    dAvailableTender = dAvailableBudget
                End If
            End If

            ' Only the transaction's employee-points items can be redeemed. If there are none, the
            ' tender fails.
            Dim objEmployeePoints As ArrayList = objTrans.GetEmployeePLUItems

            If objEmployeePoints.Count > 0 Then


                Dim objTotalRedemption As New EposDatabase.cTransItem.cEmployeeRedemption

                ' The global legacy flag selects the interactive redemption form. Otherwise the
                ' points are worked out and posted automatically.
                If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eLegacyRedeemPoints) Then
                    Dim frmRedeem As New frmRedeemEmployeePoints(objCurrentClerk, objEmployeePoints, objTransItem, dAvailableTender)
                    Dim objReturnedRedemptions As ArrayList = Nothing
                    'Redemption(s)
                    Dim szGUID As String = String.Empty
                    frmRedeem.ShowDialog(m_ObjBaseForm)
                    ' The form returns a redemption GUID and the items it redeemed. Cancelling
                    ' gives an error with empty text.
                    If frmRedeem.DialogResult = DialogResult.OK Then
                        szGUID = frmRedeem.RedemptionGUID
                        objReturnedRedemptions = frmRedeem.RedeptionItems
                    Else
                        objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                        objRetValue.m_szText = String.Empty
                    End If

                    frmRedeem.Dispose()
                    frmRedeem = Nothing

                    'Add The Totals Up
                    'We Have A TransGUID
                    If objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                        ' A missing or empty list of redeemed items counts as failure even after
                        ' an OK from the form.
                        If objReturnedRedemptions IsNot Nothing Then
                            If objReturnedRedemptions.Count > 0 Then
                                ' For each returned item, only the redemption tagged with this
                                ' GUID is counted, so earlier redemptions on the same item are
                                ' ignored.
                                For Each objReturnedItem As EposDatabase.cTransItem In objReturnedRedemptions
                                    Dim objredemp As cTransItem.cEmployeeRedemption = objReturnedItem.GetRedemptionItem(szGUID)
                                    If objredemp IsNot Nothing Then
                                        objTotalRedemption.m_szTransGUID = szGUID
                                        objTotalRedemption.m_szEmployeeID = objredemp.m_szEmployeeID
                                        objTotalRedemption.m_lSchemeID = objredemp.m_lSchemeID
                                        objTotalRedemption.m_iSinglePointsVal += objredemp.m_iSinglePointsVal
                                        objTotalRedemption.m_iPLUQtyUsed += objredemp.m_iPLUQtyUsed
                                        objTotalRedemption.m_dSingleItemVal += objredemp.m_dSingleItemVal
                                        objTotalRedemption.m_dPointsRedemptionValue += objredemp.m_dPointsRedemptionValue

                                        ' Worked example: 2 units at 4.50 each, worth 30 points
                                        ' per unit, add 9.00 to the value and 60 to the points
                                        ' used.
                                        objRetValue.m_dValue += CDbl((objredemp.m_iPLUQtyUsed * objredemp.m_dSingleItemVal))
                                        objRetValue.m_iPointsUsed += objredemp.m_iPLUQtyUsed * objredemp.m_iSinglePointsVal
                                    End If
                                Next
                                ' The GUID becomes the transaction reference, and the summed
                                ' totals are then recorded as one redemption on the employee card
                                ' line.
                                objRetValue.m_szTransRef = szGUID
                                'Publish Points
                                objTransItem.AddEmployeeRedemption(objTotalRedemption.m_szTransGUID, objTotalRedemption.m_iSinglePointsVal, objTotalRedemption.m_iPLUQtyUsed, _
                                                                       objTotalRedemption.m_dSingleItemVal, objTotalRedemption.m_dPointsRedemptionValue, _
                                                                       objTotalRedemption.m_szEmployeeID, objTotalRedemption.m_lSchemeID)
                            Else
                                objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                            End If
                        Else
                            objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                        End If
                    End If
                Else
                    '4.1.21.0
                    '*******************************************

                    Dim lPointsReqd As Long = 0
                    ' Points required are worked out from each item's unredeemed quantity
                    ' multiplied by the PLU's employee points. Items whose PLU is not cached, or
                    ' which carry no points, add nothing.
                    Dim objPLU As New cPlu
                    For Each objThisTransItem As EposDatabase.cTransItem In objEmployeePoints
                        Dim objPluRec As cPluRec = objPLU.FindCache(objThisTransItem.Offset)
                        If objPluRec IsNot Nothing Then
                            ' Example: quantity 3 with 1 already redeemed leaves 2. At 50 points
                            ' each, that adds 100 to the points required.
                            If objPluRec.EmployeePoints > 0 Then
                                'Work Out Qty Remaining
                                Dim lQty As Integer = objThisTransItem.Quantity - objThisTransItem.EmployeeRedemptionQty
                                If lQty > 0 Then
                                    lPointsReqd += (lQty * objPluRec.EmployeePoints)
                                End If
                            End If
                        End If

                    Next

                    ' Zero points required means there is nothing to redeem. Needing more than is
                    ' available shows both figures, for example "200 Available / 300 Required".
                    If lPointsReqd < 1 Then
                        objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                        objRetValue.m_szMsgBoxTitleText = "Employee Points Error"
                        objRetValue.m_szText = "No Points Required For Transaction"
                    ElseIf lPointsReqd > dAvailableTender Then
                        objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                        objRetValue.m_szMsgBoxTitleText = "Insufficient Employee Points"
                        objRetValue.m_szText = dAvailableTender & " Available / " & lPointsReqd & " Required"
                    Else

                        Dim objLoyaltyRequests As New cPosLinkLoyaltyRequests(objThisEcr, mainModule.gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, _
                                                                              cGlobalOptions.GetOption.LocationCode, _
                                                                              cGlobalOptions.GetOption.WebServiceUserName, _
                                                                              cGlobalOptions.GetOption.WebServicePassword, mainModule.gblOptions.objLicenceInfo, _
                                                                              mainModule.gblOptions.szVersionString, mainModule.gblOptions.objProxyDetails)

                        ' The whole required amount is posted in one call as a credit-points sale
                        ' for the current clerk, before anything is recorded on the items.
                        Dim objVivaRes As SoapApis.Loyalty.AddEmployeeTransactionResult = objLoyaltyRequests.AddEmployeeTransaction(String.Empty, _
                                                                                                                                     objTransItem.CardNoUsed, _
                                                                                                                                     objCurrentClerk.ClerkID, _
                                                                                                                                     objTransItem.SchemeNoUsed, System.DateTime.Now, _
                                                                                                                                     SoapApis.PosLinkLoyaltyWebService.eNumTransType.eSale, _
                                                                                                                                     SoapApis.PosLinkLoyaltyWebService.eNumValueType.eCreditPoints, lPointsReqd, 1, String.Empty)

                        ' A Nothing response uses the request object's LastException. A response
                        ' flagged with an error uses its own message. Both are titled as service
                        ' errors.
                        If objVivaRes IsNot Nothing Then
                            If objVivaRes.m_bError Then
                                objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                                objRetValue.m_szMsgBoxTitleText = "Service Error"
                                objRetValue.m_szText = objVivaRes.m_szError
                            Else
                                'Debit the Points
                                objRetValue.m_szTransRef = objVivaRes.m_szGUID
                                ' The second pass over the items uses the same PLU and quantity
                                ' rules as the first, so the points recorded on the items add up
                                ' to what was posted.
                                For Each objThisTransItem As EposDatabase.cTransItem In objEmployeePoints
                                    Dim objPluRec As cPluRec = objPLU.FindCache(objThisTransItem.Offset)
                                    If objPluRec IsNot Nothing AndAlso objPluRec.EmployeePoints > 0 Then
                                        'Work Out Qty Remaining
                                        Dim lQty As Integer = objThisTransItem.Quantity - objThisTransItem.EmployeeRedemptionQty
                                        If lQty > 0 Then
                                            Dim dSingleVal As Decimal = 0
                                            ' The unit value is the item's total divided by its
                                            ' quantity. It stays zero when the quantity is zero.
                                            If objThisTransItem.Quantity Then
                                                dSingleVal = objThisTransItem.TotalValue / objThisTransItem.Quantity
                                            End If
                                            ' Each item's redemption carries the service GUID, the
                                            ' points per unit, the quantity, the unit value and
                                            ' the line value, so that later passes can skip the
                                            ' quantities already redeemed.
                                            Dim objRedemption As EposDatabase.cTransItem.cEmployeeRedemption = objThisTransItem.AddEmployeeRedemption(objVivaRes.m_szGUID, objPluRec.EmployeePoints, _
                                                                                                                                                     lQty, dSingleVal, lQty * (dSingleVal), _
                                                                                                                                                     objTransItem.CardNoUsed, objTransItem.SchemeNoUsed)

                                            objTotalRedemption.m_szTransGUID = objRetValue.m_szTransRef
                                            objTotalRedemption.m_szEmployeeID = objRedemption.m_szEmployeeID
                                            objTotalRedemption.m_lSchemeID = objRedemption.m_lSchemeID
                                            objTotalRedemption.m_iSinglePointsVal += objRedemption.m_iSinglePointsVal
                                            objTotalRedemption.m_iPLUQtyUsed += objRedemption.m_iPLUQtyUsed
                                            objTotalRedemption.m_dSingleItemVal += objRedemption.m_dSingleItemVal
                                            objTotalRedemption.m_dPointsRedemptionValue += objRedemption.m_dPointsRedemptionValue

                                            objRetValue.m_dValue += CDbl((objRedemption.m_iPLUQtyUsed * objRedemption.m_dSingleItemVal))
                                        End If
                                    End If
                                Next
                                ' The totals summed over all items are then recorded once on the
                                ' employee card line under the same GUID.
                                objTransItem.AddEmployeeRedemption(objTotalRedemption.m_szTransGUID, objTotalRedemption.m_iSinglePointsVal, objTotalRedemption.m_iPLUQtyUsed, _
                                                                       objTotalRedemption.m_dSingleItemVal, objTotalRedemption.m_dPointsRedemptionValue, _
                                                                       objTotalRedemption.m_szEmployeeID, objTotalRedemption.m_lSchemeID)
                            End If
                        Else
                            ' This branch runs when the loyalty call returns Nothing, so no points
                            ' were posted and no item redemptions are recorded.
                            objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                            objRetValue.m_szMsgBoxTitleText = "Service Error"
                            objRetValue.m_szText = objLoyaltyRequests.LastException
                        End If
                        objLoyaltyRequests.Dispose()
                        objLoyaltyRequests = Nothing

                    End If
                    '*******************************************
                End If
                '**************************************************
                '****************************** 4.1.21.0

            Else
                ' An employee card line with no employee-points items has nothing to redeem
                ' against, so the tender fails with a message.
                objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                objRetValue.m_szText = cUsrTxt.Txt("No Items To Redeem Against")
            End If

        Else
            objRetValue.m_iRetCode = EngineEnums.eNumRetCode.ResultError
            objRetValue.m_szText = cUsrTxt.Txt("Employee Not Linked To Transaction")
        End If
        Return objRetValue

    End Function

End Class
