' Tenders a payment against one of four external gift-card or voucher services: Gamma gift cards,
' guest vouchers, Eagle Eye codes and Soda vouchers. Each handler starts a cMediaCardResult that
' assumes success. It reads the matching interface configuration and, if no card number was swiped
' and the till is attended, asks for one in a dialog owned by m_ObjBaseForm. It then asks the
' service for the balance or status before redeeming or crediting anything. Any failure only
' switches the return code to ResultError, and the error text is copied into the journal text at
' the end. Each request object is disposed once its calls are finished.
Imports EposDatabase.cDBClass
Imports EposDatabase.cInterfaces.cMercuryInterface
Imports PosTestSysLib2.PosXMLEs
Imports System.Threading
Imports EposComms.cComms
Imports EposDatabase.cPMSWebServices
Imports EposDatabase
Imports EposDatabase.cInterfaces.cEcrInterface
Imports CustomControl
Imports System.Web
Imports System.Math
Imports System.Xml.XPath
Imports System.Data.Odbc
Imports PosLink.ApiData
Imports EposComms.cSchedule
Imports PosLink.EngineEnums
Imports SoapApis
Imports Newtonsoft.Json.Linq
Imports PosLink.cGammaRequests
Imports System.Object
Imports PosLink.cEagleEyeRequests
Imports System.Runtime.InteropServices
Imports EposDatabase.cTransaction
Imports NWML
Imports System.ComponentModel
Imports PosLink.cSodaRequests
Imports EposDatabase.cInterfaces
Imports EposLinkLib

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Refuses refunds outright, and refuses a value above the transaction's total to pay. It needs
    ''' Gamma credentials and a customer ID above zero. It then checks the card allowance before
    ''' redeeming, so a card the service rejects is never charged. When bCalcOnly is True it only
    ''' checks: the result reports the card and its full allowance, and no redemption is sent.
    ''' </summary>
    Private Function HandleGammaGiftMedia(ByVal objThisEcr As cECRRec, ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal dValue As Double, ByVal objMediaRec As cMediaRec, ByVal bErrorOnInsuffienctBalance As Boolean, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByVal bUnattended As Boolean, ByVal szSwipeNo As String, ByVal eReaderType As EposDatabase.cKeyboardWedge.ReaderTypes, ByVal bCalcOnly As Boolean) As cMediaCardResult
        ' These defaults mean later steps only need to set a code and text on failure. The value
        ' starts as the requested amount and may be lowered by the balance handling.
        Dim objRet As New cMediaCardResult
        objRet.m_szText = String.Empty
        objRet.m_iRetCode = eNumRetCode.ResultOK
        objRet.m_szCardRedeemedOn = String.Empty
        objRet.m_szCardNumberHash = String.Empty
        objRet.m_dValue = dValue
        objRet.m_szJournalText = String.Empty
        objRet.m_eReaderType = eReaderType
        objRet.m_dCardBalance = 0


        ' With no transaction there is no total to test the value against, so the handler stops
        ' with the no-transaction text.
        If objTrans IsNot Nothing Then
            If objTrans.RefundFlags.IsRefund Then
                objRet.m_szText = EposDatabase.cUsrTxt.Txt("Unable to refund back to a Gamma Gift Card via the PoS, Please use Gamma system")
                objRet.m_iRetCode = eNumRetCode.ResultError
                Return objRet

            End If

            Dim objTotals As cGetTotalsResult = objTrans.GetTotals(False)

            ' The limit is the total still to pay. For example, with 20.00 due a value of 25.00 is
            ' refused, while exactly 20.00 passes.
            If objRet.m_dValue > CDbl(objTotals.m_dTotalToPay) Then
                objRet.m_szText = EposDatabase.cUsrTxt.Txt("Overtender Not Allowed")
                objRet.m_iRetCode = eNumRetCode.ResultError
            Else
                Dim objGammaInterface As EposDatabase.cInterfaces.cGammaInterface = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.GammaV2)

                ' Each check here gives its own error text, so the operator can tell missing
                ' credentials from a customer ID of zero or less.
                If objGammaInterface.HasCredentials Then
                    If objGammaInterface.CustomerID > 0 Then

                        ' A card number passed in from a swipe skips the dialog. An unattended
                        ' till with no number cannot ask for one, so it fails with "No Card
                        ' Number".
                        If szSwipeNo = String.Empty Then
                            If bUnattended = False Then
                                Dim szPopupText As String = "Enter / Swipe Gamma Gift Card"
                                Dim objEntry As New frmAlphaEntry(szPopupText, cMagCardConfig.eNumCardTypes.BarCode, 30, False, False, True, False)
                                objEntry.ShowDialog(m_ObjBaseForm)
                                ' Cancelling sets an error but leaves the text empty, so no
                                ' message and an empty journal text come back.
                                If objEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                                    szSwipeNo = objEntry.ReturnString
                                    objRet.m_eReaderType = objEntry.EntryMethodUsed
                                Else
                                    objRet.m_iRetCode = eNumRetCode.ResultError
                                    szSwipeNo = String.Empty
                                End If
                                objEntry.Dispose()
                                objEntry = Nothing
                            Else
                                objRet.m_szText = EposDatabase.cUsrTxt.Txt("No Card Number")
                                objRet.m_iRetCode = eNumRetCode.ResultError
                            End If
                        End If

                        If objRet.m_iRetCode = eNumRetCode.ResultOK Then
                            ' The dialog can return OK with an empty string. That also fails, with
                            ' no text.
                            If szSwipeNo.Length > 0 Then
                                ' The cache and proxy switches come from global flags, not from
                                ' the interface record. The same object serves both the check and
                                ' the redeem calls and is disposed afterwards.
                                Dim objGammaApi As New cGammaRequests(objThisEcr, gblOptions.szAppPath, objGammaInterface.URL, objGammaInterface.TimeOut, EposDatabase.cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.gf_Gamma_Use_Cache), EposDatabase.cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.gf_Gamma_Use_Proxy), objGammaInterface.UserName, objGammaInterface.Password)


                                Dim objCheck As cGammaRequests.cCheckGiftCardResult = objGammaApi.CheckGiftCard(szSwipeNo)

                                If objCheck.m_bError = False Then
                                    ' The allowance and the requested value go to
                                    ' HandleGiftCardBalanceResult with objRet. The code below
                                    ' reads only objRet's return code afterwards to decide whether
                                    ' to go on.
                                    HandleGiftCardBalanceResult(objCheck.m_dCardAllowance, objRet.m_dValue, bUnattended, objRet)

                                    If objRet.m_iRetCode = eNumRetCode.ResultOK Then
                                        If bCalcOnly = False Then
                                            ' The redeem sends objRet.m_dValue, which may differ
                                            ' from the original dValue after the balance step. The
                                            ' customer ID from the interface goes with it.
                                            Dim objRedeem As cGammaRequests.cRedeemGiftCardResult = objGammaApi.RedeemGiftCard(szSwipeNo, objGammaInterface.CustomerID, objRet.m_dValue)

                                            If objRedeem.m_bError = True Then
                                                objRet.m_iRetCode = eNumRetCode.ResultError
                                                objRet.m_szText = objRedeem.m_szError
                                            Else
                                                objRet.m_szTransRef = objRedeem.m_lBookingRef.ToString
                                                objRet.m_szCardRedeemedOn = szSwipeNo
                                                objRet.m_iRetCode = eNumRetCode.ResultOK
                                                ' The value is replaced by the amount the service
                                                ' reports as redeemed, and the remaining balance is
                                                ' based on that amount. For example, an allowance of
                                                ' 50.00 with 12.50 redeemed gives a balance of
                                                ' 37.50.
                                                objRet.m_dValue = objRedeem.m_dRedemptionValue
                                                objRet.m_dCardBalance = Math.Round(objCheck.m_dCardAllowance - objRedeem.m_dRedemptionValue, 2)
                                            End If
                                        Else
                                            ' Calculation only: nothing is redeemed, and the
                                            ' balance shown is the whole allowance rounded to two
                                            ' places.
                                            objRet.m_szCardRedeemedOn = szSwipeNo
                                            objRet.m_iRetCode = eNumRetCode.ResultOK
                                            objRet.m_dCardBalance = Math.Round(objCheck.m_dCardAllowance, 2)
                                        End If
                                    End If
                                Else
                                    objRet.m_iRetCode = eNumRetCode.ResultError
                                    objRet.m_szText = objCheck.m_szError
                                End If

                                objGammaApi.Dispose()
                                objGammaApi = Nothing
                            Else
                                objRet.m_iRetCode = eNumRetCode.ResultError
                            End If
                        End If
                    Else
                        objRet.m_iRetCode = eNumRetCode.ResultError
                        objRet.m_szText = "No Customer ID Configured In Interface"
                    End If
                Else
                    objRet.m_iRetCode = eNumRetCode.ResultError
                    objRet.m_szText = "No Credentials Configured In Interface"
                End If
            End If
        Else
            objRet.m_szText = EposDatabase.cUsrTxt.NoTransaction
            objRet.m_iRetCode = eNumRetCode.ResultError
        End If
        ' Journal text is filled only on failure, so a successful tender carries an empty journal
        ' text.
        If objRet.m_iRetCode <> eNumRetCode.ResultOK Then
            objRet.m_szJournalText = objRet.m_szText
        End If

        Return objRet
    End Function

    ''' <summary>
    ''' Looks up a gift card or voucher with the guest voucher service and redeems monetary
    ''' vouchers. It does not check the transaction, refunds or overtender.
    ''' HandleGuestVoucherBalanceResult decides whether the voucher type and balance allow the
    ''' value, and may lower it. With bCalcOnly True it reports the voucher's balance without
    ''' redeeming.
    ''' </summary>
    Private Function HandleGuestVoucherMedia(ByVal objThisEcr As cECRRec, ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal dValue As Double, ByVal objMediaRec As cMediaRec, ByVal bErrorOnInsuffienctBalance As Boolean, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByVal bUnattended As Boolean, ByVal szSwipeNo As String, ByVal eReaderType As EposDatabase.cKeyboardWedge.ReaderTypes, ByVal bCalcOnly As Boolean) As cMediaCardResult
        Dim objRet As New cMediaCardResult
        objRet.m_szText = String.Empty
        objRet.m_iRetCode = eNumRetCode.ResultOK
        objRet.m_szCardRedeemedOn = String.Empty
        objRet.m_szCardNumberHash = String.Empty
        objRet.m_dValue = dValue
        objRet.m_szJournalText = String.Empty
        objRet.m_eReaderType = eReaderType
        objRet.m_dCardBalance = 0


        ' The interface is read before any prompt, because its settings are needed only once a
        ' number exists.
        Dim objGuestVoucherInterface As Global.EposDatabase.cInterfaces.cGuestVoucherInterface = New EposDatabase.cInterfaces().GetInterFace(cInterfaces.eInterfaceType.GuestVoucher)

        If szSwipeNo = String.Empty Then
            If bUnattended = False Then
                Dim szPopupText As String = "Enter / Swipe Gift Card/Voucher"
                ' Unlike the other handlers, this entry dialog gets True as its last argument and
                ' also shows an exit button. Any result other than OK is treated as a cancel.
                Dim objEntry As New frmAlphaEntry(szPopupText, cMagCardConfig.eNumCardTypes.BarCode, 30, False, False, True, True)
                objEntry.WantExitButton = True
                objEntry.ShowDialog(m_ObjBaseForm)
                If objEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                    szSwipeNo = objEntry.ReturnString
                    objRet.m_eReaderType = objEntry.EntryMethodUsed
                Else
                    objRet.m_iRetCode = eNumRetCode.ResultError
                    szSwipeNo = String.Empty
                End If
                objEntry.Dispose()
                objEntry = Nothing
            Else
                objRet.m_szText = EposDatabase.cUsrTxt.Txt("No Card Number")
                objRet.m_iRetCode = eNumRetCode.ResultError
            End If
        End If

        If objRet.m_iRetCode = eNumRetCode.ResultOK Then
            If szSwipeNo.Length > 0 Then

                ' The request object is built from the interface's URL, timeout, API key and site
                ' ID, plus the global company code and application version.
                Dim objLoyalty As New cGuestVoucherRequests(objThisEcr, gblOptions.szAppPath, objGuestVoucherInterface.URL, objGuestVoucherInterface.TimeOut, objGuestVoucherInterface.ApiKey, objGuestVoucherInterface.SiteID, cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)
                Dim objCheck As cGuestVoucherRequests.CheckVoucherResult = objLoyalty.CheckVoucher(szSwipeNo)

                If objCheck.m_bError = False Then
                    ' objRet is passed ByRef. The helper may set an error, or lower m_dValue to
                    ' the voucher balance after the operator agrees. The Double value goes into
                    ' its Decimal parameter.
                    HandleGuestVoucherBalanceResult(objCheck, objRet.m_dValue, bUnattended, objRet)

                    If objRet.m_iRetCode = eNumRetCode.ResultOK Then
                        If bCalcOnly = False Then
                            ' The voucher type and experience list from the check go back with the
                            ' redeem, so the redeem describes the same voucher that was checked.
                            Dim objRedeem As cGuestVoucherRequests.RedeemMonetaryResult = objLoyalty.RedeemVoucher(szSwipeNo, objRet.m_dValue, objCheck.m_szType, objCheck.m_arrExperences)

                            If objRedeem.m_bError = True Then
                                objRet.m_iRetCode = eNumRetCode.ResultError
                                objRet.m_szText = objRedeem.m_szError
                            Else
                                objRet.m_szTransRef = objRedeem.m_szRequestId
                                objRet.m_szCardRedeemedOn = szSwipeNo
                                objRet.m_iRetCode = eNumRetCode.ResultOK
                                ' The voucher type is returned in m_szStringData1 for the caller.
                                ' The remaining balance uses the value sent, not a value from the
                                ' redeem reply. For example, 30.00 less 12.50 gives 17.50.
                                objRet.m_szStringData1 = objCheck.m_szType
                                objRet.m_dCardBalance = Math.Round(objCheck.m_dBalance - objRet.m_dValue, 2)
                            End If
                        Else
                            ' Calculation only: the card and its full balance are reported, and no
                            ' redeem call is made.
                            objRet.m_szCardRedeemedOn = szSwipeNo
                            objRet.m_iRetCode = eNumRetCode.ResultOK
                            objRet.m_dCardBalance = Math.Round(objCheck.m_dBalance, 2)
                        End If
                    End If
                Else
                    objRet.m_iRetCode = eNumRetCode.ResultError
                    objRet.m_szText = objCheck.m_szError
                End If

                objLoyalty.Dispose()
                objLoyalty = Nothing
            Else
                objRet.m_iRetCode = eNumRetCode.ResultError
            End If
        End If

        ' As in the other handlers, the journal gets the error text only when the result is not
        ' OK.
        If objRet.m_iRetCode <> eNumRetCode.ResultOK Then
            objRet.m_szJournalText = objRet.m_szText
        End If

        Return objRet
    End Function

    ''' <summary>
    ''' Checks a guest voucher lookup against the amount to use and records the outcome in
    ''' objRetValue. The type is compared in lower case, so "Monetary" and "MONETARY" both match.
    ''' Only monetary vouchers can pass; every other branch sets ResultError.
    ''' </summary>
    Private Sub HandleGuestVoucherBalanceResult(ByVal objVres As cGuestVoucherRequests.CheckVoucherResult, ByVal dUseAmount As Decimal, ByVal bUnattended As Boolean, ByRef objRetValue As cMediaCardResult)

        Select Case objVres.m_szType.ToLower
            Case "monetary"
                If objVres.m_dBalance > 0 Then
                    ' When unattended, a positive balance that does not cover the amount is refused,
                    ' because the partial-redeem prompt cannot be shown.
                    If bUnattended = False Then
                        ' Attended and short: for example, a balance of 8.00 against 10.00 offers
                        ' a "Redeem 8.00" button. Choosing it lowers the value to 8.00. Cancel
                        ' fails with empty text, so no message is shown.
                        If objVres.m_dBalance < dUseAmount Then
                            If SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Insufficient Balance To Redeem #1", New String() {FormatVal(dUseAmount)}), EposDatabase.cUsrTxt.Txt("You Have #1 Available To Spend", New String() {FormatVal(objVres.m_dBalance)}), frmPopupBase.eButtonEnableFlags.eButton2, EposDatabase.cUsrTxt.Txt("Cancel"), EposDatabase.cUsrTxt.Txt("Redeem") & " " & FormatVal(objVres.m_dBalance), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1) = frmPopupBase.eButtonSelected.eButton2 Then
                                objRetValue.m_dValue = objVres.m_dBalance
                            Else
                                objRetValue.m_iRetCode = eNumRetCode.ResultError
                                objRetValue.m_szText = String.Empty
                            End If
                        End If
                    ElseIf objVres.m_dBalance < dUseAmount Then
                        objRetValue.m_iRetCode = eNumRetCode.ResultError
                        objRetValue.m_szText = EposDatabase.cUsrTxt.Txt("Insufficient Funds - Current Balance") & ": " & FormatVal(objVres.m_dBalance)
                    End If
                Else
                    ' A zero or negative balance always fails, attended or not, and shows the
                    ' balance in the message.
                    objRetValue.m_iRetCode = eNumRetCode.ResultError
                    objRetValue.m_szText = EposDatabase.cUsrTxt.Txt("Insufficient Funds") & vbNewLine & EposDatabase.cUsrTxt.Txt("Current Balance") & ": " & FormatVal(objVres.m_dBalance)
                End If

            Case "experience"
                ' Experience vouchers always fail. The count of experiences only chooses which
                ' message the operator sees.
                If objVres.m_arrExperences.Count > 0 Then
                    objRetValue.m_iRetCode = eNumRetCode.ResultError
                    objRetValue.m_szText = EposDatabase.cUsrTxt.Txt("Experience Vouchers Not Supported")
                Else
                    objRetValue.m_iRetCode = eNumRetCode.ResultError
                    objRetValue.m_szText = EposDatabase.cUsrTxt.Txt("No Experience's Available")
                End If

            ' Any other type, including an empty one, is rejected as unknown.
            Case Else
                objRetValue.m_iRetCode = eNumRetCode.ResultError
                objRetValue.m_szText = EposDatabase.cUsrTxt.Txt("Unknown Voucher Type")
        End Select
    End Sub

    ''' <summary>
    ''' Checks an Eagle Eye code and leaves it locked for the tender. This needs an interface URL
    ''' and user name; without them the handler fails with no text. The code is sent with the
    ''' verify-and-lock message type. An error response triggers an unlock unless the service says
    ''' to keep the lock. A successful calculation-only call also unlocks, while a successful real
    ''' tender returns with the lock still in place. The value is never reduced to match a balance.
    ''' </summary>
    Private Function HandleEagleEyeMedia(ByVal objThisEcr As cECRRec, ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal dValue As Double, ByVal objMediaRec As cMediaRec, ByVal bErrorOnInsuffienctBalance As Boolean, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByVal bUnattended As Boolean, ByVal szSwipeNo As String, ByVal eReaderType As EposDatabase.cKeyboardWedge.ReaderTypes, ByVal bCalcOnly As Boolean) As cMediaCardResult
        Dim objRet As New cMediaCardResult
        objRet.m_szText = String.Empty
        objRet.m_iRetCode = eNumRetCode.ResultOK
        objRet.m_szCardRedeemedOn = String.Empty
        objRet.m_szCardNumberHash = String.Empty
        objRet.m_dValue = dValue
        objRet.m_szJournalText = String.Empty
        objRet.m_eReaderType = eReaderType

        Dim objInterface As cInterfaces.cEagleEyeInterface = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.EagleEye)

        If objInterface.URL.Length > 0 Then
            If objInterface.UserName.Length > 0 Then
                ' The PIN prompt sits inside the dialog branch, so a number passed in by swipe is
                ' never asked for a PIN, and m_szCardNumberHash stays empty.
                If szSwipeNo = String.Empty Then
                    If bUnattended = False Then
                        Dim szPopupText As String = "Enter Code"
                        Dim objEntry As New frmAlphaEntry(szPopupText, cMagCardConfig.eNumCardTypes.BarCode, 30, False, False, True, False)
                        objEntry.ShowDialog(m_ObjBaseForm)
                        If objEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                            szSwipeNo = objEntry.ReturnString
                            objRet.m_eReaderType = objEntry.EntryMethodUsed
                        Else
                            objRet.m_iRetCode = eNumRetCode.ResultError
                            szSwipeNo = String.Empty
                        End If
                        objEntry.Dispose()
                        objEntry = Nothing

                        If objRet.m_iRetCode = eNumRetCode.ResultOK Then
                            If szSwipeNo.Length > 0 Then
                                ' When the interface flag asks for one, the PIN is stored in
                                ' m_szCardNumberHash and passed on every CheckGift call.
                                ' Cancelling the PIN dialog fails the tender with empty text.
                                If objInterface.Flag1(cInterfaces.cEagleEyeInterface.eNumFlags.eef_Reuest_Pin) = True Then
                                    Dim objAlpha As New frmEntry("Enter Pin", cMagCardConfig.eNumCardTypes.BarCode, 30, False, False, String.Empty)
                                    objAlpha.ShowDialog(m_ObjBaseForm)
                                    If objAlpha.DialogResult = Windows.Forms.DialogResult.OK Then
                                        objRet.m_szCardNumberHash = objAlpha.ReturnString
                                    Else
                                        objRet.m_iRetCode = eNumRetCode.ResultError
                                        objRet.m_szCardNumberHash = String.Empty
                                    End If
                                    objAlpha.Dispose()
                                    objAlpha = Nothing
                                End If
                            End If
                        End If
                    Else
                        objRet.m_iRetCode = eNumRetCode.ResultError
                        objRet.m_szText = EposDatabase.cUsrTxt.Txt("No Card Number")
                    End If
                End If

                If objRet.m_iRetCode = eNumRetCode.ResultOK Then
                    Dim szValueCCY As String = String.Empty

                    If objMediaRec.OtherCurrency = True Then
                        szValueCCY = objMediaRec.OtherCurrencyType
                    End If

                    If szValueCCY.Length = 0 Then
                        szValueCCY = BaseCurrency
                    End If

                    If szSwipeNo.Length > 0 Then
                        Dim objApi As New cEagleEyeRequests(objThisEcr, gblOptions.szAppPath, objInterface.URL, objInterface.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, objInterface.UserName, objInterface.Password, objInterface.MerchantID, gblOptions.szVersionString, objInterface.POSConnect_URL, objInterface.POSConnect_ClientID, objInterface.POSConnect_Secret)
                        Dim objResponce As cCheckGiftResult
                        ' The verify call sends the original dValue and the base currency,
                        ' together with the clerk and the reader type passed in.
                        objResponce = objApi.CheckGift(szSwipeNo, objCurrentClerk, eReaderType, eNumMessageType.eVerifyLocked, String.Empty, dValue, objRet.m_szCardNumberHash, BaseCurrency)

                        If objResponce.m_bError = True Then
                            objRet.m_iRetCode = eNumRetCode.ResultError
                            objRet.m_szText = objResponce.m_szError
                        Else
                            ' On success the transaction number from the service becomes the
                            ' result's reference. The value stays at the amount asked for.
                            objRet.m_szCardRedeemedOn = szSwipeNo

                            objRet.m_szTransRef = objResponce.m_szTransNo

                            objRet.m_iRetCode = eNumRetCode.ResultOK
                            objRet.m_dValue = dValue
                        End If


                        If objRet.m_iRetCode = eNumRetCode.ResultError Then

                            ' A failed verify releases the lock with an unlock message, unless the
                            ' response sets m_bDontReleaseLock. The reply to the unlock replaces
                            ' objResponce but is not examined.
                            If objResponce.m_bDontReleaseLock = False Then

                                objResponce = objApi.CheckGift(szSwipeNo, objCurrentClerk, eReaderType, eNumMessageType.eUNLOCK, String.Empty, dValue, objRet.m_szCardNumberHash, BaseCurrency)

                            End If

                        ElseIf bCalcOnly = True Then
                            ' A calculation-only call must not leave the code locked, so it is
                            ' unlocked right after a successful verify.
                            objResponce = objApi.CheckGift(szSwipeNo, objCurrentClerk, eReaderType, eNumMessageType.eUNLOCK, String.Empty, dValue, objRet.m_szCardNumberHash, BaseCurrency)
                        End If

                        objApi.Dispose()
                        objApi = Nothing
                    Else
                        objRet.m_iRetCode = eNumRetCode.ResultError
                    End If
                End If
            Else
                ' A missing user name or URL fails with empty text, so the journal text is empty
                ' as well.
                objRet.m_iRetCode = eNumRetCode.ResultError
            End If
        Else
            objRet.m_iRetCode = eNumRetCode.ResultError
        End If

        If objRet.m_iRetCode <> eNumRetCode.ResultOK Then
            objRet.m_szJournalText = objRet.m_szText
        End If

        Return objRet

    End Function

    ''' <summary>
    ''' Redeems or refunds a Soda voucher, choosing by the transaction's refund flag; there is no
    ''' calculation-only mode. It needs the interface's user name and password. A refund credits the
    ''' voucher after checking how much of it has been used. A sale checks the balance, may lower
    ''' the value to that balance, then uses the voucher.
    ''' </summary>
    Private Function HandleSodaMedia(ByVal objThisEcr As cECRRec, ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal dValue As Double, ByVal objMediaRec As cMediaRec, ByVal bErrorOnInsuffienctBalance As Boolean, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByVal bUnattended As Boolean, ByVal szSwipeNo As String, ByVal eReaderType As EposDatabase.cKeyboardWedge.ReaderTypes) As cMediaCardResult
        Dim objRet As New cMediaCardResult
        objRet.m_szText = String.Empty
        objRet.m_iRetCode = eNumRetCode.ResultOK
        objRet.m_szCardRedeemedOn = String.Empty
        objRet.m_szCardNumberHash = String.Empty
        objRet.m_dValue = dValue
        objRet.m_szJournalText = String.Empty
        objRet.m_eReaderType = eReaderType


        Dim objInterface As cInterfaces.cSodaVouchersInterface = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.SodaGiftVouchers)

        If objInterface.Password.Length > 0 Then
            If objInterface.UserName.Length > 0 Then
                ' As in the other handlers, the dialog appears only when no number was passed in
                ' and the till is attended.
                If szSwipeNo = String.Empty Then
                    If bUnattended = False Then
                        Dim szPopupText As String = "Enter Soda Voucher Code"
                        Dim objAlpha As New frmAlphaEntry(szPopupText, cMagCardConfig.eNumCardTypes.BarCode, 30, False, False, True, False)
                        objAlpha.ShowDialog(m_ObjBaseForm)
                        If objAlpha.DialogResult = Windows.Forms.DialogResult.OK Then
                            szSwipeNo = objAlpha.ReturnString
                            objRet.m_eReaderType = objAlpha.EntryMethodUsed
                        Else
                            objRet.m_iRetCode = eNumRetCode.ResultError
                            szSwipeNo = String.Empty
                        End If

                        objAlpha.Dispose()
                        objAlpha = Nothing
                    Else
                        objRet.m_iRetCode = eNumRetCode.ResultError
                        objRet.m_szText = EposDatabase.cUsrTxt.Txt("No Card Number")
                    End If
                End If

                If objRet.m_iRetCode = eNumRetCode.ResultOK Then
                    Dim szValueCCY As String = String.Empty

                    If objMediaRec.OtherCurrency = True Then
                        szValueCCY = objMediaRec.OtherCurrencyType
                    End If

                    If szValueCCY.Length = 0 Then
                        szValueCCY = BaseCurrency
                    End If


                    If szSwipeNo.Length > 0 Then
                        Dim objApi As New cSodaRequests(objThisEcr, gblOptions.szAppPath, objInterface.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, objInterface.UserName, objInterface.Password, objInterface.Enviroment, gblOptions.szVersionString)

                        If objTrans.RefundFlags.IsRefund Then
                            ' The refund reason starts as "Refund". It is replaced by the
                            ' description of the selected refund reason code when one above zero
                            ' is chosen and found in the cache.
                            Dim szReason As String = "Refund"

                            If objTrans.RefundFlags.m_lSelectedReason > 0 Then
                                Dim objReasonRec As cReasonCodesRec = New cReasonCodes().FindCache(cReasonCodes.eReasonCodes.Refund, objTrans.RefundFlags.m_lSelectedReason)

                                If objReasonRec IsNot Nothing Then
                                    szReason = objReasonRec.Description
                                End If
                            End If

                            ' Refund values arrive negative, so they are negated to get the amount
                            ' to give back. For example, -15.00 becomes 15.00.
                            Dim sngValueToUndo As Decimal = dValue * -1


                            ' The refund check passes False to CheckVoucher, while the sale path
                            ' passes True.
                            Dim objCheck As cSodaRequests.cCheckVouchersResult = objApi.CheckVoucher(szSwipeNo, False)

                            If objCheck.m_bError = False Then
                                Dim bIsValidForRefund As Boolean = False

                                ' When the issued value is zero, no limit applies. Otherwise, with
                                ' 20.00 used, a refund of 15.00 passes and 25.00 fails, and the
                                ' message states the 20.00 maximum.
                                If objCheck.m_dIssuedValue <> 0 Then
                                    If sngValueToUndo <= objCheck.ValueUsed Then
                                        bIsValidForRefund = True
                                    End If
                                Else
                                    bIsValidForRefund = True
                                End If

                                If bIsValidForRefund = True Then
                                    ' The credit sends the positive amount and the reason text.
                                    ' The result keeps the original negative dValue.
                                    Dim objCreditResult As cSodaRequests.cCreditVouchersResult = objApi.CreditVoucher(szSwipeNo, sngValueToUndo, szReason)


                                    If objCreditResult.m_bError = False Then
                                        objRet.m_iRetCode = eNumRetCode.ResultOK
                                        objRet.m_dValue = dValue
                                        objRet.m_szCardRedeemedOn = szSwipeNo
                                    Else
                                        objRet.m_iRetCode = eNumRetCode.ResultError
                                        objRet.m_szText = objCreditResult.m_szError
                                    End If
                                Else
                                    objRet.m_iRetCode = eNumRetCode.ResultError
                                    objRet.m_szText = EposDatabase.cUsrTxt.Txt("You Can Only Refund A Maximum Value Of") & " " & FormatVal(objCheck.ValueUsed)
                                End If
                            Else
                                objRet.m_iRetCode = eNumRetCode.ResultError
                                objRet.m_szText = objCheck.m_szError
                            End If
                        Else
                            Dim objCheck As cSodaRequests.cCheckVouchersResult = objApi.CheckVoucher(szSwipeNo, True)

                            If objCheck.m_bError = False Then
                                ' A short balance above zero can be accepted for its full amount
                                ' on an attended till, which lowers dValue. Unattended tills fail.
                                ' A balance of zero or less fails with its own message.
                                If objCheck.m_dBalance < dValue Then
                                    If objCheck.m_dBalance > 0 Then
                                        If bUnattended = False Then
                                            If SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Insufficient Balance To Redeem #1", New String() {FormatVal(dValue)}), EposDatabase.cUsrTxt.Txt("You Have #1 Available To Spend", New String() {FormatVal(objCheck.m_dBalance)}), frmPopupBase.eButtonEnableFlags.eButton2, EposDatabase.cUsrTxt.Txt("Cancel"), EposDatabase.cUsrTxt.Txt("Redeem") & " " & FormatVal(objCheck.m_dBalance), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1) = frmPopupBase.eButtonSelected.eButton2 Then
                                                dValue = objCheck.m_dBalance
                                            Else
                                                objRet.m_iRetCode = eNumRetCode.ResultError
                                                objRet.m_szText = String.Empty
                                            End If
                                        Else
                                            objRet.m_iRetCode = eNumRetCode.ResultError
                                            objRet.m_szText = EposDatabase.cUsrTxt.Txt("Insufficient Balance")
                                        End If
                                    Else
                                        objRet.m_iRetCode = eNumRetCode.ResultError
                                        objRet.m_szText = EposDatabase.cUsrTxt.Txt("Voucher Has Zero Balance")
                                    End If
                                End If

                                ' This also runs when the balance covered the value, because the
                                ' return code is still OK.
                                If objRet.m_iRetCode = eNumRetCode.ResultOK Then
                                    Dim objRedeem As cSodaRequests.cUseVouchersResult = objApi.UseVoucher(szSwipeNo, dValue)

                                    If objRedeem.m_bError = False Then
                                        ' Expiry date and voucher name come from the balance
                                        ' check. The remaining balance is check balance minus the
                                        ' value used, without rounding. For example, 40.00 less
                                        ' 12.50 leaves 27.50. The service reference fills both
                                        ' m_szTransRef and m_szReference.
                                        objRet.m_dtExpireDate = objCheck.m_dtValidTo
                                        objRet.m_szGuestName = objCheck.m_szVoucherName
                                        objRet.m_szCardRedeemedOn = szSwipeNo
                                        objRet.m_dCardBalance = objCheck.m_dBalance - dValue

                                        objRet.m_szTransRef = objRedeem.m_szRef
                                        objRet.m_szReference = objRedeem.m_szRef
                                        objRet.m_iRetCode = eNumRetCode.ResultOK
                                        objRet.m_dValue = dValue
                                    Else
                                        objRet.m_iRetCode = eNumRetCode.ResultError
                                        objRet.m_szText = objRedeem.m_szError
                                    End If
                                End If
                            Else
                                objRet.m_iRetCode = eNumRetCode.ResultError
                                objRet.m_szText = objCheck.m_szError
                            End If
                        End If

                        objApi.Dispose()
                        objApi = Nothing
                    Else
                        ' A number that is still empty after an OK dialog fails with no text.
                        objRet.m_iRetCode = eNumRetCode.ResultError
                    End If
                End If
            Else
                objRet.m_szText = EposDatabase.cUsrTxt.Txt("Interface Details Not Setup")
                objRet.m_iRetCode = eNumRetCode.ResultError
            End If
        Else
            objRet.m_szText = EposDatabase.cUsrTxt.Txt("Interface Details Not Setup")
            objRet.m_iRetCode = eNumRetCode.ResultError
        End If

        ' Journal text is set only on failure, as in the other handlers.
        If objRet.m_iRetCode <> eNumRetCode.ResultOK Then
            objRet.m_szJournalText = objRet.m_szText
        End If

        Return objRet
    End Function

End Class
