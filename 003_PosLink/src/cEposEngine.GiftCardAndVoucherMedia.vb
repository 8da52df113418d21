' Handles the gift card, voucher and loyalty tenders for the POS engine, each as a function
' returning a cMediaCardResult. Each handler starts the result as ResultOK and gets a card or
' voucher number from its argument, or from an entry dialog when attended; unattended without a
' number, it fails. It then calls the matching web service client, copies balances, amounts and
' references into the result, and sets ResultError with a message on any failure. The partner and
' Toggle gift card handlers skip the service in training mode and copy error text into journal
' text. Every service client is created for the one call and disposed before returning, and
' CheckNormalTransaction separately blocks actions by transaction mode.
Option Explicit On

Imports SoapApis.LoyaltyHeader
Imports SoapApis.EposDataImport

Imports EposDatabase
Imports EposDatabase.cInterfaces
Imports EposDatabase.cMagCardConfig
Imports SoapApis.GiftCardReference
Imports SoapApis.General

Imports EposDatabase.cTransItem
Imports SoapApis.EposDataImport.cAddMediaVoucherResult
Imports EposWebComms.cEposWebComms
Imports EposWebComms.cEposWebComms.ePrintTypes

Imports CustomControl
Imports PosLink.EngineEnums

Imports System.Threading


Partial Public Class cEposEngine
    Inherits cEngineBase


#Region "MEDIAS"


    'HANDLE PARTNER GIFTCARDS
    Private Sub HandlePartnerTransactionProc(ByVal objThisEcr As cECRRec,
                                          ByVal eType As eGiftLineType,
                                          ByVal szSwipeNo As String,
                                          ByRef objRetValue As cMediaCardResult,
                                          ByRef objCurrentClerk As cClerkRec,
                                          ByVal szCurrency As String,
                                          ByVal bUnattended As Boolean)

        ' Runs one partner gift card charge for objRetValue.m_dValue and writes the outcome back
        ' into objRetValue, which is passed by reference and which the caller has already set to
        ' ResultOK. This sub only ever sets ResultError and never resets it to OK. The client is
        ' built from global options and this ECR's number.
        Dim objGiftCard As cGiftCardRequests = New cGiftCardRequests(gblOptions.szAppPath,
                                                                     cGlobalOptions.GetOption.CompanyCode,
                                                                     cGlobalOptions.GetOption.LocationCode,
                                                                     cGlobalOptions.GetOption.WebServiceUserName,
                                                                     cGlobalOptions.GetOption.WebServicePassword,
                                                                     objThisEcr.EcrNo,
                                                                     cGlobalOptions.GetOption.LoyaltyWebServiceURL,
                                                                     cGlobalOptions.GetOption.LoyaltyWebServiceTimeout,
                                                                     gblOptions.objProxyDetails)

        ' Here bAllOK means "keep trying": the request repeats until some branch clears it. Two
        ' branches leave it set and so retry: insufficient funds after the clerk accepts the card
        ' balance, and the PIN request after a PIN is entered.
        Dim bAllOK As Boolean = True
        ' Starts empty and is filled only after the service asks for a PIN, then sent on every
        ' later attempt.
        Dim szPin As String = String.Empty

        While bAllOK
            ' The amount is read from objRetValue.m_dValue on each pass, so lowering it in the
            ' insufficient-funds branch changes what the retry charges.
            Dim objresult As cPartnerTransactionResult = objGiftCard.PartnerTransaction(szSwipeNo, szPin, eNumPartnerType.Prosyst, eType, _
                                                                                        objRetValue.m_dValue, objCurrentClerk.ClerkID, szCurrency, String.Empty)

            ' A Nothing result means the call itself failed, so the client's LastException text
            ' becomes the error message.
            If Not objresult Is Nothing Then
                ' On success the new balance, card number and service message are copied, and the
                ' loop ends.
                If Not objresult.m_bError Then
                    'SUCCESS
                    objRetValue.m_dCardBalance = objresult.m_dNewCashBal
                    objRetValue.m_szCardRedeemedOn = szSwipeNo
                    objRetValue.m_szStringData1 = objresult.m_szMessage

                    ' Joins the transaction ref and client transaction ID with a colon. For
                    ' example, "T100" and "C7" give "T100:C7", while m_szReference below keeps
                    ' only "T100".
                    objRetValue.m_szTransRef = objresult.m_szTransRef & ":" & objresult.m_szClientTransID
                    objRetValue.m_szReference = objresult.m_szTransRef
                    bAllOK = False
                Else
                    'HANDLE ERRORS
                    Select Case objresult.m_lErrorCode
                        ' For error code 1013 the card's balance is fetched and, if attended and
                        ' positive, the clerk may spend that balance instead. Example: a request
                        ' for 50.00 on a card holding 30.00, where the clerk presses "Use 30.00",
                        ' sets m_dValue to 30.00 and loops to send a new transaction for 30.00.
                        Case 1013
                            'INSUFFICIENT GIFT CARD, PROMPT TO USE IT ALL
                            Dim objbalance As cPartnerCheckBalanceResult = objGiftCard.PartnetGetGiftCardDetails(szSwipeNo,
                                                                                          String.Empty,
                                                                                          eNumPartnerType.Prosyst,
                                                                                          objCurrentClerk.ClerkID)

                            ' If the balance lookup itself fails, the error text comes from the
                            ' original transaction result, not from the balance query.
                            If Not objbalance.m_bError Then
                                ' A zero or negative balance ends with an error that quotes the
                                ' balance.
                                If objbalance.m_dCashBal > 0 Then
                                    If Not bUnattended Then
                                        ' Button 1 is Cancel and is passed as the default. Only
                                        ' eButton2, the "Use <balance>" button, leads to a retry.
                                        Dim eResult As frmPopupBase.eButtonSelected = SafeShowMsgBox(cGlobalOptions.GetOption.GiftCardDescription _
                                             & " " & cUsrTxt.Txt("Error"), cUsrTxt.Txt("Insufficient Funds") _
                                             & vbNewLine & cUsrTxt.Txt("Current Balance") & ": " _
                                             & FormatVal(objbalance.m_dCashBal), 30, cUsrTxt.Txt("Cancel"), _
                                             cUsrTxt.Txt("Use") & " " & FormatVal(objbalance.m_dCashBal), _
                                             String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)

                                        If eResult = frmPopupBase.eButtonSelected.eButton2 Then
                                            objRetValue.m_dValue = objbalance.m_dCashBal
                                        Else
                                            objRetValue.m_iRetCode = eNumRetCode.ResultError
                                            objRetValue.m_szText = String.Empty
                                            bAllOK = False
                                        End If
                                    Else
                                        ' Unattended there is nobody to ask, so a short balance is
                                        ' a plain "Insufficient Funds" error.
                                        objRetValue.m_iRetCode = eNumRetCode.ResultError
                                        objRetValue.m_szText = cUsrTxt.Txt("Insufficient Funds")
                                        bAllOK = False
                                    End If
                                Else
                                    objRetValue.m_iRetCode = eNumRetCode.ResultError
                                    objRetValue.m_szText = "Error Balance  = " & FormatVal(objbalance.m_dCashBal)
                                    bAllOK = False
                                End If
                            Else
                                objRetValue.m_iRetCode = eNumRetCode.ResultError
                                objRetValue.m_szText = objresult.m_szError
                                bAllOK = False
                            End If
                        ' For error code 99999 the clerk is asked for a PIN, and the loop resends
                        ' the same request with it. If the service answers 99999 again, the PIN
                        ' prompt is shown again.
                        Case 99999
                            'LOOK UP PIN
                            Dim fEntry As New frmEntry("Pin Required", eNumCardTypes.eMagstripe, 10, False, False, String.Empty)
                            fEntry.ShowDialog(m_ObjBaseForm)
                            If fEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                                szPin = fEntry.ReturnString
                            Else
                                szPin = String.Empty
                            End If
                            fEntry.Dispose()
                            fEntry = Nothing

                            ' A cancelled dialog or an empty entry stops the loop with ResultError
                            ' and no text.
                            If szPin.Length = 0 Then
                                objRetValue.m_iRetCode = eNumRetCode.ResultError
                                objRetValue.m_szText = String.Empty
                                bAllOK = False
                            End If
                        ' Any other error code ends the loop with the service's own error text.
                        Case Else
                            objRetValue.m_iRetCode = eNumRetCode.ResultError
                            objRetValue.m_szText = objresult.m_szError
                            bAllOK = False
                    End Select
                End If
            Else
                objRetValue.m_iRetCode = eNumRetCode.ResultError
                objRetValue.m_szText = objGiftCard.LastException
                bAllOK = False
            End If
        End While
        ' Every exit from the loop works by clearing bAllOK rather than leaving the sub, so the
        ' client is disposed on all paths.
        objGiftCard.Dispose()
        objGiftCard = Nothing
    End Sub
    'PRS GIFTCARDS
    Private Function HandleDidixGiftCardMedia(ByVal objThisEcr As cECRRec,
                                              ByRef objTrans As cTransaction,
                                              ByVal szSwipeNo As String,
                                              ByVal dValue As Double,
                                              ByRef objCurrentClerk As cClerkRec,
                                              ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                              ByVal objMediaRec As cMediaRec, ByVal bUnattended As Boolean) As cMediaCardResult

        ' Builds the result for a partner gift card tender. It starts as ResultOK carrying the
        ' requested value, so a success path only adds card details and a failure only flips the
        ' code and text.
        Dim objRetValue As cMediaCardResult = New cMediaCardResult
        objRetValue.m_szText = String.Empty
        objRetValue.m_szJournalText = String.Empty
        objRetValue.m_iRetCode = eNumRetCode.ResultOK
        objRetValue.m_szCardRedeemedOn = String.Empty
        objRetValue.m_dValue = dValue
        objRetValue.m_szGuestName = String.Empty
        objRetValue.m_szTransRef = String.Empty
        objRetValue.m_szReference = String.Empty

        ' With no card number passed, an attended till prompts for one and an unattended one fails
        ' with "No Card Number". A cancelled dialog leaves szSwipeNo empty, which the length check
        ' below turns into an error.
        If szSwipeNo = String.Empty Then
            If Not bUnattended Then
                Dim fEntry As New frmEntry(cUsrTxt.Txt("Enter") _
                                               & " " & cGlobalOptions.GetOption.GiftCardDescription _
                                               & " " & cUsrTxt.Txt("Number"), eNumCardTypes.eNoMagstripe, 0, False, False, String.Empty)
                fEntry.InitWithBkSpace()
                ' When the GiftCardDoNotMaskCard flag is set, the keypad's hidden text becomes a
                ' "Swipe <gift card description>" prompt.
                If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.GiftCardDoNotMaskCard) Then
                    fEntry.KeyPadHiddenText = cUsrTxt.Txt("Swipe") & " " & cGlobalOptions.GetOption.GiftCardDescription
                End If
                fEntry.ShowDialog(m_ObjBaseForm)
                If fEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                    szSwipeNo = fEntry.ReturnString
                End If
                fEntry.Dispose()
                fEntry = Nothing
            Else
                objRetValue.m_szText = cUsrTxt.Txt("No Card Number")
                objRetValue.m_iRetCode = eNumRetCode.ResultError
            End If
        End If

        Dim szCurrency As String = String.Empty

        ' Uses the media's own currency type when the media is flagged as other currency.
        ' Otherwise, or when that type is blank, the engine's base currency is used.
        If objMediaRec.OtherCurrency Then
            'WE HAVE A CURRENCY OVERRIDE
            szCurrency = objMediaRec.OtherCurrencyType
        End If

        If szCurrency.Length = 0 Then
            szCurrency = Me.BaseCurrency
        End If

        ' An empty card number at this point is an error. Its text is "No Card Number" when
        ' unattended and empty when the clerk cancelled the entry.
        If szSwipeNo.Length > 0 Then
            ' In training mode no partner call is made, and the result stays ResultOK with the
            ' requested value and no card reference.
            If objTrans.TrainingTrack Then
                Dim objResult As cPartnerTransactionResult = New cPartnerTransactionResult
                objResult.m_lErrorCode = 0
                objResult.m_szError = String.Empty
            Else
                'NO SUCH THING AS SPLIT LINE TYPES, BECAUSE GIFT CARD VALUE IS ALWAYS THE GIFT CARD AMOUNT.

                Dim eType As eGiftLineType
                ' A refund transaction issues an ItemIssueRefund line and a sale issues an
                ' ItemIssueSale line.
                If objTrans.RefundFlags.IsRefund Then
                    eType = eGiftLineType.ItemIssueRefund
                Else
                    eType = eGiftLineType.ItemIssueSale
                End If

                ' objRetValue goes by reference, so the partner sub fills in the card details and
                ' may lower m_dValue to the card balance.
                HandlePartnerTransactionProc(objThisEcr, eType, szSwipeNo, objRetValue, objCurrentClerk, szCurrency, bUnattended)
            End If
        Else
            objRetValue.m_iRetCode = eNumRetCode.ResultError
        End If


        ' On any error the journal text mirrors the display text, even when that text is empty.
        If objRetValue.m_iRetCode <> eNumRetCode.ResultOK Then
            objRetValue.m_szJournalText = objRetValue.m_szText
        End If

        Return objRetValue
    End Function

#End Region

    Private Function HandleToggleGiftCardMedia(ByVal objThisEcr As cECRRec,
                                               ByRef objTrans As cTransaction,
                                               ByVal szSwipeNo As String,
                                               ByVal dValue As Double,
                                               ByRef objCurrentClerk As cClerkRec,
                                               ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                               ByVal bUnattended As Boolean) As cMediaCardResult
        ' Builds the result for a Toggle gift card tender. m_dValue is not initialised here; it is
        ' set only in training mode or from the service's value after a successful debit.
        Dim objRetValue As cMediaCardResult = New cMediaCardResult
        objRetValue.m_szText = String.Empty
        objRetValue.m_szJournalText = String.Empty
        objRetValue.m_iRetCode = eNumRetCode.ResultOK
        objRetValue.m_szCardRedeemedOn = String.Empty
        objRetValue.m_szGuestName = String.Empty
        objRetValue.m_szTransRef = String.Empty
        objRetValue.m_szJournalText = String.Empty

        ' A zero amount is rejected before any prompt. This early return skips the journal copy at
        ' the end, so m_szJournalText stays empty.
        If dValue = 0 Then
            objRetValue.m_szText = cUsrTxt.Txt("No Amount Specified")
            objRetValue.m_iRetCode = eNumRetCode.ResultError
            Return objRetValue
        End If

        ' The card number is entered as in the partner handler, but with the eToggle card type.
        If szSwipeNo = String.Empty Then
            If Not bUnattended Then
                Dim fEntry As New frmEntry(cUsrTxt.Txt("Enter") _
                                               & " " & cGlobalOptions.GetOption.GiftCardDescription _
                                               & " " & cUsrTxt.Txt("Number"), eNumCardTypes.eToggle, 0, False, False, String.Empty)
                fEntry.InitWithBkSpace()
                If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.GiftCardDoNotMaskCard) Then
                    fEntry.KeyPadHiddenText = cUsrTxt.Txt("Swipe") & " " & cGlobalOptions.GetOption.GiftCardDescription
                End If
                fEntry.ShowDialog(m_ObjBaseForm)
                If fEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                    szSwipeNo = fEntry.ReturnString
                End If
                fEntry.Dispose()
                fEntry = Nothing
            Else
                objRetValue.m_szText = cUsrTxt.Txt("No Card Number")
                objRetValue.m_iRetCode = eNumRetCode.ResultError
            End If
        End If

        ' An empty card number at this point is an error, with text only when it came from the
        ' unattended branch.
        If szSwipeNo.Length > 0 Then
            Dim objResult As cToggleRequests.cGiftCardCreditDebitResult
            ' In training mode there is no service call; the requested value is echoed back and
            ' the result stays OK.
            If objTrans.TrainingTrack Then
                objResult = New cToggleRequests.cGiftCardCreditDebitResult
                objResult.m_iErrorCode = 0
                objRetValue.m_dValue = dValue
                objResult.m_szError = String.Empty
            Else
                ' Reads the Toggle interface settings. A Nothing result means no Toggle interface
                ' is set up, and the tender fails with "No Interface Configured".
                Dim objInterface As cToggleInterface = _
                         New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.Toggle)

                If Not objInterface Is Nothing Then

                    Dim objGiftCard As cToggleRequests

                    objGiftCard = New cToggleRequests(objThisEcr,
                                                       gblOptions.szAppPath,
                                                       objInterface.URL,
                                                       objInterface.UserName,
                                                       objInterface.Password,
                                                       objInterface.MerchantRef,
                                                       objInterface.TimeOut,
                                                       cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, objInterface.UnitID, gblOptions.szVersionString)

                    Dim ieTransType As cToggleRequests.eTransactionType

                    ' A refund becomes a credit and a sale becomes a debit. The type is used for
                    ' both the request and the sign handling below.
                    If objTrans.RefundFlags.IsRefund Then
                        ieTransType = cToggleRequests.eTransactionType.eCredit
                    Else
                        ieTransType = cToggleRequests.eTransactionType.eDebit
                    End If

                    Dim dVal As System.Decimal

                    ' Credits send a negated amount. For example, a 12.50 refund sends -12.50 as
                    ' eCredit, and a 12.50 sale sends +12.50 as eDebit, both converted to Decimal.
                    If ieTransType = cToggleRequests.eTransactionType.eCredit Then
                        dVal = CDec(dValue * -1)
                    Else
                        dVal = CDec(dValue)
                    End If

                    objResult = objGiftCard.DebitGiftCard(szSwipeNo, dVal, ieTransType)

                    ' On success the tender value is taken from the service's last transaction
                    ' value, negated for credits, so the result records what the service applied
                    ' rather than what was asked. Both reference fields get the originator
                    ' transaction ref.
                    If objResult.m_iErrorCode = 0 Then
                        objRetValue.m_dCardBalance = objResult.m_dBalance
                        objRetValue.m_szCardRedeemedOn = szSwipeNo
                        objRetValue.m_szStringData1 = objResult.m_szMessage
                        If ieTransType = cToggleRequests.eTransactionType.eCredit Then
                            objRetValue.m_dValue = objResult.m_dLast_Transaction_Value * -1
                        Else
                            objRetValue.m_dValue = objResult.m_dLast_Transaction_Value
                        End If
                        objRetValue.m_szTransRef = objResult.m_szLastOriginator_txn_ref
                        objRetValue.m_szReference = objResult.m_szLastOriginator_txn_ref

                    Else
                        ' Error code 35 gets a balance lookup and an offer to spend the whole
                        ' balance, with a single retry using the same transaction type. Example: a
                        ' 40.00 request on a card holding 25.00, where the clerk accepts, debits
                        ' again with dVal = 25.00. Unlike the partner path there is no loop, so a
                        ' failed retry just returns its error.
                        If objResult.m_iErrorCode = 35 Then
                            'GET BALANCE AND USE ALL
                            Dim objDetails As cToggleRequests.cGetGiftCardDetailsResult = objGiftCard.GetGiftCardDetails(szSwipeNo)
                            ' If the detail lookup fails, the error text is taken from the
                            ' original debit result.
                            If objDetails.m_iErrorCode = 0 Then
                                If objDetails.m_dBalance > 0 Then
                                    If Not bUnattended Then
                                        Dim eResult As frmPopupBase.eButtonSelected = SafeShowMsgBox(cGlobalOptions.GetOption.GiftCardDescription _
                                      & " " & cUsrTxt.Txt("Error"), cUsrTxt.Txt("Insufficient Funds") _
                                      & vbNewLine & cUsrTxt.Txt("Current Balance") & ": " _
                                      & FormatVal(objDetails.m_dBalance), 30, cUsrTxt.Txt("Cancel"), _
                                      cUsrTxt.Txt("Use") & " " & FormatVal(objDetails.m_dBalance), _
                                      String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)

                                        ' Only the "Use <balance>" button retries. Cancel, or any
                                        ' other answer, returns ResultError with empty text.
                                        If eResult = frmPopupBase.eButtonSelected.eButton2 Then
                                            dVal = CDec(objDetails.m_dBalance)

                                            objResult = objGiftCard.DebitGiftCard(szSwipeNo, dVal, ieTransType)

                                            If objResult.m_iErrorCode = 0 Then
                                                objRetValue.m_dCardBalance = objResult.m_dBalance
                                                objRetValue.m_szCardRedeemedOn = szSwipeNo
                                                objRetValue.m_szStringData1 = objResult.m_szMessage
                                                If ieTransType = cToggleRequests.eTransactionType.eCredit Then
                                                    objRetValue.m_dValue = objResult.m_dLast_Transaction_Value * -1
                                                Else
                                                    objRetValue.m_dValue = objResult.m_dLast_Transaction_Value
                                                End If
                                                objRetValue.m_szTransRef = objResult.m_szLastOriginator_txn_ref
                                                objRetValue.m_szReference = objResult.m_szLastOriginator_txn_ref
                                            Else
                                                'SOME KIND OF ERROR
                                                objRetValue.m_iRetCode = eNumRetCode.ResultError
                                                objRetValue.m_szText = objResult.m_szError
                                            End If
                                        Else
                                            objRetValue.m_iRetCode = eNumRetCode.ResultError
                                            objRetValue.m_szText = String.Empty
                                        End If
                                    Else
                                        ' Unattended, a short balance is reported as "Insufficient
                                        ' Funds" without a retry.
                                        objRetValue.m_iRetCode = eNumRetCode.ResultError
                                        objRetValue.m_szText = cUsrTxt.Txt("Insufficient Funds")
                                    End If
                                Else
                                    ' A zero or negative balance is an error that quotes the
                                    ' balance.
                                    objRetValue.m_iRetCode = eNumRetCode.ResultError
                                    objRetValue.m_szText = "Error Balance  = " & FormatVal(objDetails.m_dBalance)
                                End If
                            Else
                                'SOME KIND OF ERROR
                                objRetValue.m_iRetCode = eNumRetCode.ResultError
                                objRetValue.m_szText = objResult.m_szError
                            End If
                        Else
                            'SOME KIND OF ERROR
                            objRetValue.m_iRetCode = eNumRetCode.ResultError
                            objRetValue.m_szText = objResult.m_szError
                        End If
                    End If

                    ' The client exists only in this branch, so it is disposed here after all the
                    ' debit and retry paths.
                    objGiftCard.Dispose()
                    objGiftCard = Nothing
                Else
                    objRetValue.m_iRetCode = eNumRetCode.ResultError
                    objRetValue.m_szText = cUsrTxt.Txt("No Interface Configured")
                End If
            End If
        Else
            objRetValue.m_iRetCode = eNumRetCode.ResultError
        End If

        ' Copies any error text into the journal text, as the partner handler does.
        If objRetValue.m_iRetCode <> eNumRetCode.ResultOK Then
            objRetValue.m_szJournalText = objRetValue.m_szText
        End If
        Return objRetValue
    End Function

#Region "EPOS VOUCHER MEDIA"

    Private Function HandleVoucherMedia(ByVal objThisEcr As cECRRec,
                                        ByRef objJournal As CustomJournal,
                                        ByRef objTrans As cTransaction,
                                        ByVal dValue As Double,
                                        ByVal objMediaRec As cMediaRec,
                                        ByRef objCurrentClerk As cClerkRec,
                                        ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                        ByRef objRearForm As frmRearScreen,
                                        ByVal bUnattended As Boolean,
                                        ByVal szSwipeNo As String) As cMediaCardResult

        ' Redeems a voucher code through the EPOS data import service. The result starts OK with
        ' the requested value, and m_szCardRedeemedOn holds the voucher code from entry through to
        ' the service call.
        Dim objRetValue As cMediaCardResult = New cMediaCardResult
        objRetValue.m_szText = String.Empty
        objRetValue.m_iRetCode = eNumRetCode.ResultOK
        objRetValue.m_szCardRedeemedOn = String.Empty
        objRetValue.m_dValue = dValue
        objRetValue.m_szJournalText = String.Empty

        ' Set True only for ePemtLoyalty media and passed unchanged as a flag argument to
        ' UseVoucher.
        Dim bAllOK As Boolean = False
        If objMediaRec.MediaType = cMediaRec.eNumMediaTypes.ePemtLoyalty Then bAllOK = True

        ' Defaults to Cancel, so the unattended no-code path falls through to the final error
        ' branch.
        Dim eResult As System.Windows.Forms.DialogResult = Windows.Forms.DialogResult.Cancel

        ' With no code supplied, an attended till asks for it in an alphanumeric entry dialog. The
        ' dialog result and the typed text are kept separately, so an OK with an empty code is
        ' caught below.
        If szSwipeNo.Length = 0 Then
            If Not bUnattended Then
                Dim fEntry As New frmAlphaEntry(cUsrTxt.Txt("Enter Voucher Code"), eNumCardTypes.eLoyalty, 40, False, False, True, False)
                fEntry.ShowDialog(m_ObjBaseForm)
                eResult = fEntry.DialogResult
                objRetValue.m_szCardRedeemedOn = fEntry.ReturnString
                fEntry.Dispose()
                fEntry = Nothing
            Else
                ' Because eResult is still Cancel here, the final branch keeps this message, since
                ' it clears the text only when attended.
                objRetValue.m_szCardRedeemedOn = ""
                objRetValue.m_iRetCode = eNumRetCode.ResultError
                objRetValue.m_szText = "No Card Nunber Specified"
            End If
        Else
            'WE HAVE A LOYALTY NUMBER ALREADY
            objRetValue.m_szCardRedeemedOn = szSwipeNo
            ' A supplied number is treated the same as an OK from the dialog.
            eResult = Windows.Forms.DialogResult.OK
        End If

        If eResult = Windows.Forms.DialogResult.OK Then
            ' Pressing OK with nothing typed gives ResultError with empty text and no service
            ' call.
            If objRetValue.m_szCardRedeemedOn.Length > 0 Then
                Dim objDataImport As cEPOSDataImportRequests = New cEPOSDataImportRequests(cGlobalOptions.GetOption.CompanyCode,
                                                                                           cGlobalOptions.GetOption.LocationCode,
                                                                                           objThisEcr,
                                                                                           gblOptions.szAppPath,
                                                                                           cGlobalOptions.GetOption.WebServiceUserName,
                                                                                           cGlobalOptions.GetOption.WebServicePassword,
                                                                                           gblOptions.objLicenceInfo,
                                                                                           gblOptions.szVersionString,
                                                                                           gblOptions.objProxyDetails)

                ' The voucher is redeemed against this ECR's business date and media number, for
                ' the requested value.
                Dim objRes As SoapApis.EposDataImport.cAddMediaVoucherResult = objDataImport.UseVoucher(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, _
                                                                            objThisEcr.EcrNo, cGlobalOptions.GetOption.WebServiceUserName, _
                                                                            cGlobalOptions.GetOption.WebServicePassword, objRetValue.m_szCardRedeemedOn, _
                                                                             objThisEcr.BusinessDate, bAllOK, objMediaRec.m_lMediaNo, dValue)
                If Not objRes Is Nothing Then
                    If Not objRes.m_bError Then
                        ' On success the transaction ref is the voucher result's ID and the
                        ' reference is the voucher code. The value stays the requested amount,
                        ' because this branch does not change it.
                        objRetValue.m_szTransRef = objRes.m_lID
                        objRetValue.m_szReference = objRetValue.m_szCardRedeemedOn
                    Else
                        objRetValue.m_iRetCode = eNumRetCode.ResultError
                        objRetValue.m_szText = objRes.m_szError
                    End If
                Else
                    ' A Nothing result is reported as "Error: " followed by the client's last
                    ' exception text.
                    objRetValue.m_iRetCode = eNumRetCode.ResultError
                    objRetValue.m_szText = "Error: " & objDataImport.LastException
                End If
                objDataImport.Dispose()
                objDataImport = Nothing
            Else
                objRetValue.m_iRetCode = eNumRetCode.ResultError
                objRetValue.m_szText = String.Empty
            End If
        Else
            ' This is the cancelled or unattended case: attended, the text is cleared; unattended,
            ' the "No Card Nunber Specified" message set above is kept.
            objRetValue.m_iRetCode = eNumRetCode.ResultError
            If Not bUnattended Then objRetValue.m_szText = String.Empty

        End If

        ' Unlike the two gift card handlers, this one does not copy error text into
        ' m_szJournalText, which stays empty.
        Return objRetValue

    End Function


#End Region

    Private Function CheckNormalTransaction(ByRef objTrans As cTransaction, ByVal bCheckWastage As Boolean) As KEYRETURN_STRUCT
        ' Checks the transaction in a fixed order and the first failure wins: no transaction, then
        ' engineer mode, then training, then wastage. Example: a training transaction that is also
        ' wastage reports training mode.
        Dim KeyReturn As KEYRETURN_STRUCT = New KEYRETURN_STRUCT
        KeyReturn.iRetCode = eNumRetCode.ResultOK
        KeyReturn.szText = String.Empty

        If Not objTrans Is Nothing Then
            If objTrans.EngineerTrack Then
                KeyReturn.iRetCode = eNumRetCode.ResultError
                KeyReturn.szText = cUsrTxt.Txt("Not Allowed In Engineer Mode")
            Else
                If objTrans.TrainingTrack Then
                    KeyReturn.iRetCode = eNumRetCode.ResultError
                    KeyReturn.szText = cUsrTxt.Txt("Not Allowed In Training Mode")
                Else
                    ' Wastage is refused only when bCheckWastage is True, so callers passing False
                    ' let wastage transactions through.
                    If objTrans.WastageFlags.IsWastage Then
                        If bCheckWastage Then
                            KeyReturn.iRetCode = eNumRetCode.ResultError
                            KeyReturn.szText = cUsrTxt.Txt("Not Allowed In Wastage Mode")
                        End If
                    End If
                End If
            End If
        Else
            KeyReturn.iRetCode = eNumRetCode.ResultError
            KeyReturn.szText = cUsrTxt.NoTransaction
        End If
        Return KeyReturn
    End Function

    Private Function HandleFiveLoyaltyMedia(ByVal objThisECR As cECRRec, _
                                            ByRef objJournal As CustomJournal, _
                                            ByRef objTrans As cTransaction, _
                                            ByVal dValue As Double, _
                                            ByVal objMediaRec As EposDatabase.cMediaRec, _
                                            ByVal bErrorOnInsuffienctBalance As Boolean, _
                                            ByRef objCurrentClerk As cClerkRec, _
                                            ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                            ByRef objRearForm As frmRearScreen,
                                            ByVal bUnattended As Boolean,
                                            ByVal szReceiptID As String,
                                            ByRef objRearDisplay As cRearDisplay,
                                            ByRef objCCTVDevice As cCCTVDevice,
                                            ByRef objSalesBroadcast As cSalesBroadcast,
                                            ByVal szSwipeCardNo As String,
                                            ByVal bValueWasAutoCalc As Boolean) As cMediaCardResult
        ' The result starts OK, but m_dValue is not taken from dValue. It is set only from the
        ' service's authorised or redeemed amount, so the service decides the tender value.
        Dim objRetValue As cMediaCardResult = New cMediaCardResult
        objRetValue.m_szText = String.Empty
        objRetValue.m_iRetCode = eNumRetCode.ResultOK
        objRetValue.m_szCardRedeemedOn = String.Empty
        objRetValue.m_szJournalText = String.Empty

        'GET THE CLUB 5 INTERFACE
        Dim objInterface As c5LoyaltyInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.FiveLoyalty, gblOptions.szAppPath)

        ' Both the URL and the user name must be non-empty. Either one missing gives the same
        ' "5Loyalty Not Configured" text.
        If objInterface.URL.Length > 0 Then
            If objInterface.UserName.Length > 0 Then
                'GOT ALL OF THE BITS THAT WE NEED
                Dim szYrCard As String = String.Empty
                Dim objCustomerDetails As cEnterLoyaltyDetailsResult = New cEnterLoyaltyDetailsResult
                'GET THE LOYALTY TRANS ITEM, ALL OF THESE SHOULD HAVE BEEN DONE BEFORE THEY COME IN HERE
                'GET ALL OF THE LOYALTY TRANS ITEMS THAT HAVE THE NECESSARY INFO
                Dim arrItemList As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.Loyalty)
                Dim objCustInfoItem As cTransItem = Nothing

                If arrItemList.Count > 0 Then
                    For Each objItemLoop As cTransItem In arrItemList
                        If objItemLoop.UserID.Length > 0 Then
                            objCustInfoItem = objItemLoop
                            Exit For
                        End If
                    Next
                End If
                'IF THE CUSTOMER ITEM IS NOTHING, WE NEED TO GET THE DETAILS
                If objCustInfoItem Is Nothing Then
                    ' With no linked customer, the MustLookup flag makes that an error; otherwise
                    ' the customer is looked up here.
                    If objInterface.Flag1(c5LoyaltyInterface.eNumFlags1.MustLookup) Then
                        objCustomerDetails.m_bError = True
                        objCustomerDetails.m_szText = cUsrTxt.Txt("5Loyalty Customer Not Linked To Transaction")
                    Else
                        'RUNNING IN UNATTENDED OR NORMAL MODE?
                        If bUnattended Then
                            'UNATTENDED, WE NEED SWIPE NO
                            If szSwipeCardNo.Length > 0 Then
                                'WE HAVE A SWIPE CARD NO
                                szYrCard = szSwipeCardNo
                                ' Unattended, a lookup happens only with a swipe card number
                                ' passed in. There is no prompt to fall back on, so an empty
                                ' number is an error.
                                objCustomerDetails = Get5LoyaltyDetails(szYrCard,
                                                                        objJournal,
                                                                        objCurrentClerk,
                                                                        objTrans,
                                                                        objRearForm,
                                                                        objKeyEventArgs,
                                                                        bUnattended,
                                                                        False, objRearDisplay, objCCTVDevice, objSalesBroadcast, objThisECR)
                                'DID WE HAVE A CUSTOMER ITEM? OR unattended only with swipe card
                                If Not objCustomerDetails.m_bError Then
                                    objCustInfoItem = objCustomerDetails.m_objCustomer
                                End If
                            Else
                                objCustomerDetails.m_bError = True
                                objCustomerDetails.m_szText = cUsrTxt.Txt("5Loyalty No Card Number")
                            End If
                        Else
                            ' Attended, the lookup is called with an empty card number, since
                            ' szYrCard is never filled in this branch.
                            objCustomerDetails = Get5LoyaltyDetails(szYrCard,
                                                                    objJournal,
                                                                    objCurrentClerk,
                                                                    objTrans,
                                                                    objRearForm,
                                                                    objKeyEventArgs,
                                                                    bUnattended,
                                                                    False, objRearDisplay, objCCTVDevice, objSalesBroadcast, objThisECR)
                            'DID WE HAVE A CUSTOMER ITEM?
                            If Not objCustomerDetails.m_bError Then
                                objCustInfoItem = objCustomerDetails.m_objCustomer
                            End If
                        End If
                    End If
                End If

                'DID WE FIND A CUSTOMER? IF NOT OBVIOUSLY ERROR OUT
                If Not objCustomerDetails.m_bError Then
                    If Not objCustInfoItem Is Nothing Then
                        'GOT THE CUSTOMER ITEM AT LAST
                        'SO WEE NEED TO LOOK AT THE MEDIA TYPE THAT WE HAVE AND EITHER
                        '       REDEEM THE POINTS 
                        '           GET THE MINIMUM REDEMPTION VALUE
                        '           GET HOW MANY POINTS ARE NEEDED FOR THE REDEEM VALUE
                        '       OR BUY SOMETHING USING THE POINTS
                        Dim objLoyaltyRequests As c5LoyaltyRequests = New c5LoyaltyRequests(objThisECR.EcrNo,
                                                                                            gblOptions.szAppPath,
                                                                                            objInterface.URL,
                                                                                            objInterface.UserName,
                                                                                            objInterface.Password,
                                                                                            objInterface.TimeOut,
                                                                                            cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)

                        ' The payment and points media types each call the loyalty service. Any
                        ' other media type matches neither case and returns OK with the result as
                        ' initialised.
                        Select Case objMediaRec.MediaType
                            Case cMediaRec.eNumMediaTypes.eNumber5LoyaltyPayment
                                'WE ARE PAYING FOR SOMETHING, SO LETS DO THAT
                                'CARE WITH PERCENTAGE TENDERS

                                Dim objPaymentResult As c5LoyaltyRequests.cMakePaymentResult = Nothing

                                ' A refund payment needs a receipt reference. Attended, the clerk
                                ' is prompted and a cancel gives ResultError with no text;
                                ' unattended, the refund is refused.
                                If objTrans.RefundFlags.IsRefund Then
                                    'CHECK ON A RECEIPT NUMBER
                                    If szReceiptID.Length = 0 Then
                                        If Not bUnattended Then
                                            Dim fEntry As frmEntry = New frmEntry("Enter Receipt Reference", _
                                                                                  eNumCardTypes.eLoyalty, 30, False, False, String.Empty)
                                            fEntry.ShowDialog(m_ObjBaseForm)
                                            If fEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                                                szReceiptID = fEntry.ReturnString
                                            Else
                                                objRetValue.m_iRetCode = eNumRetCode.ResultError
                                            End If
                                            fEntry.Dispose()
                                            fEntry = Nothing
                                        Else
                                            objRetValue.m_iRetCode = eNumRetCode.ResultError
                                            objRetValue.m_szText = cUsrTxt.Txt("5Loyalty Not Allowed Unattended")
                                        End If
                                    End If

                                    ' The payment is sent only while the result is still OK. If it
                                    ' is not sent, objPaymentResult stays Nothing and the check
                                    ' below keeps the error.
                                    If objRetValue.m_iRetCode = eNumRetCode.ResultOK Then
                                        objPaymentResult = objLoyaltyRequests.MakePayment(objCustInfoItem.UserID, _
                                                                                          CDec(dValue), _
                                                                                  True, szReceiptID)

                                    End If

                                Else
                                    ' A sale payment passes the receipt ID as given, which may be
                                    ' empty.
                                    objPaymentResult = objLoyaltyRequests.MakePayment(objCustInfoItem.UserID, _
                                                                                          CDec(dValue), _
                                                                                  False, szReceiptID)
                                End If

                                ' A Nothing payment result gives ResultError with no new text,
                                ' keeping any text already set.
                                If Not objPaymentResult Is Nothing Then
                                    If objPaymentResult.m_bError Then
                                        'ERROR WITH PAYMENT !
                                        objRetValue.m_iRetCode = eNumRetCode.ResultError
                                        objRetValue.m_szText = objPaymentResult.m_szError
                                    Else
                                        ' On success the value is the service's authorised amount,
                                        ' the reference is its receipt ID, and the card-redeemed
                                        ' field holds the user token.
                                        objRetValue.m_dValue = objPaymentResult.m_dAuthAmount
                                        objRetValue.m_szReference = objPaymentResult.m_szReceiptID
                                        objRetValue.m_szCardRedeemedOn = objPaymentResult.m_szUserToken
                                    End If
                                Else
                                    objRetValue.m_iRetCode = eNumRetCode.ResultError
                                End If
                                'CARE WITH PERCENTAGE TENDERS
                            Case cMediaRec.eNumMediaTypes.e5LoyaltyPoints
                                'WE ARE TAKING POINTS FROM THE PERSON
                                Dim objRedeemResult As c5LoyaltyRequests.cRedeemPointsResult = objLoyaltyRequests.RedeemPoints(objCustInfoItem.UserID, _
                                                                                                                               dValue, _
                                                                                                                               objTrans.RefundFlags.IsRefund, _
                                                                                                                               objCustInfoItem.LoyaltyPointValue, _
                                                                                                                               objCustInfoItem.LoyaltyMinRedemption)

                                'WE HAVE THE REDEEM VALUE
                                If objRedeemResult.m_bError Then
                                    'ERROR WITH REDEMPTION
                                    objRetValue.m_iRetCode = eNumRetCode.ResultError
                                    objRetValue.m_szText = objRedeemResult.m_szError
                                Else
                                    ' Points are redeemed using the customer line's point value
                                    ' and minimum redemption, with the refund flag passed through.
                                    ' The redeemed value returned replaces the tender value, and
                                    ' the transaction ID and user token fill the reference fields.
                                    objRetValue.m_dValue = objRedeemResult.m_dRedeemValue
                                    objRetValue.m_szReference = objRedeemResult.m_szTransID
                                    objRetValue.m_szCardRedeemedOn = objRedeemResult.m_szUserToken

                                End If
                        End Select
                        ' The loyalty client is disposed after either media case, before the
                        ' result is returned.
                        objLoyaltyRequests.Dispose()
                        objLoyaltyRequests = Nothing
                    Else
                        objRetValue.m_iRetCode = eNumRetCode.ResultError
                        objRetValue.m_szText = "No Customer"
                    End If
                Else
                    'WE HAVE AN ERROR WITH THE CUSTOMER, OBVIOUSLY
                    objRetValue.m_iRetCode = eNumRetCode.ResultError
                    objRetValue.m_szText = objCustomerDetails.m_szText
                End If
            Else
                'ERROR, NOT CONFIGURED CORRECTLY
                objRetValue.m_iRetCode = eNumRetCode.ResultError
                objRetValue.m_szText = "5Loyalty Not Configured"
            End If
        Else
            'ERROR NOT CONFIGURED
            objRetValue.m_iRetCode = eNumRetCode.ResultError
            objRetValue.m_szText = "5Loyalty Not Configured"
        End If
        Return objRetValue
    End Function

End Class
