' These three functions handle the card or account lookup for a PLU credit line and return a
' cGetCardTypeResult carrying a card number, scheme number, optional packed string data and an
' error flag with message. Each clears the result first, then runs modal dialogs owned by
' m_ObjBaseForm and calls a web-request wrapper; the forms and wrappers it creates are disposed
' before it returns. The cashless function picks a fund on a customer card, the gift card function
' validates a card according to the credit type, and the deposit function chooses or creates a
' ledger deposit. Several paths set the error flag with no message, mostly when the operator
' cancels a dialog. The cashless and gift card functions refuse to run unattended.
Imports Newtonsoft.Json
Imports EposDatabase
Imports EposDatabase.cTransaction
Imports PosLink.Constants
Imports PosLink.BaseClasses
Imports EposWebComms
Imports SoapApis

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region " Public Functions "

    ''' <summary>
    ''' Asks for a cashless card number, loads the card's customer and profile, and lists every fund
    ''' on it that is usable on the POS, allows top-up, is enabled for the business date's weekday
    ''' and is allowed at this location. The operator picks one fund, which becomes the scheme
    ''' number and the packed string data. Callers tell outcomes apart through m_bError and
    ''' m_szError.
    ''' </summary>
    Private Function GetPosLinkCashless_CardType(ByRef objTrans As cTransaction, ByVal eCreditType As cTransItem.eCreditType, ByRef objCurrentClerk As cClerkRec, ByVal bUnattended As Boolean) As cGetCardTypeResult

        Dim MyReturn As New cGetCardTypeResult

        Dim arrList As ArrayList
        Dim CashlessReqs As cCashLessRequests
        Dim objEnteredCard As frmEntry
        Dim objFund As CashLessReference.cCashLessFundRec
        Dim objLVItem As CustomControl.RoundedListview.RoundedListViewItem
        Dim objGetCardDetailsResult As CashLessReference.cGetCardDetailsResult
        Dim bLoop As Boolean
        Dim bLocationOK As Boolean
        Dim CashLessProfile As CashLessReference.cCashLessProfileDetRec

        MyReturn.m_szCardNo = String.Empty
        MyReturn.m_lSchemeNo = 0
        MyReturn.m_bError = False
        MyReturn.m_szError = String.Empty

        ' Unattended calls skip all dialogs and return the fixed "Not Allowed Unattended" text,
        ' which is not passed through cUsrTxt.
        If bUnattended = False Then
            CashlessReqs = New cCashLessRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objProxyDetails)
            ' Free text of up to 40 characters. The card number is kept only when the dialog
            ' returns OK.
            objEnteredCard = New frmEntry(cUsrTxt.Txt("Enter Card Details"), cMagCardConfig.eNumCardTypes.eStringUpTo40Chars, 40, False, False, String.Empty)
            objEnteredCard.ShowDialog(m_ObjBaseForm)
            If objEnteredCard.DialogResult = DialogResult.OK Then
                MyReturn.m_szCardNo = objEnteredCard.ReturnString
            End If
            objEnteredCard.Dispose() : objEnteredCard = Nothing

            If MyReturn.m_szCardNo.Length > 0 Then
                ' The lookup uses the terminal's business date, not the clock date.
                objGetCardDetailsResult = CashlessReqs.GetCardDetails(MyReturn.m_szCardNo, gblOptions.cThisECR.BusinessDate)
                ' Each check runs only if the one before it passed: a reply, no service error, a
                ' customer, an enabled account, an unexpired card, a profile, then a non-empty
                ' record array. The first failure gives its own message, so only one reason is
                ' ever reported.
                If objGetCardDetailsResult Is Nothing = False Then
                    If objGetCardDetailsResult.m_bError = False Then
                        If objGetCardDetailsResult.m_objCustomer Is Nothing = False Then
                            If objGetCardDetailsResult.m_objCustomer.m_bAccountEnabled = True Then
                                If cUtilities.Expired(objGetCardDetailsResult.m_objCustomer.m_iExpireDay, objGetCardDetailsResult.m_objCustomer.m_iExpireMonth, objGetCardDetailsResult.m_objCustomer.m_iExpireYear) = False Then
                                    If objGetCardDetailsResult.m_objCustomer.m_objCashLessProfileRec Is Nothing = False Then
                                        If objGetCardDetailsResult.m_objCustomer.m_objCashLessProfileRec.m_arrRecs Is Nothing = False Then
                                            If objGetCardDetailsResult.m_objCustomer.m_objCashLessProfileRec.m_arrRecs.Length > 0 Then

                                                arrList = New ArrayList

                                                ' This builds the list of selectable funds. A record
                                                ' without a fund object is skipped silently.
                                                For Each CashLessProfile In objGetCardDetailsResult.m_objCustomer.m_objCashLessProfileRec.m_arrRecs
                                                    If Not CashLessProfile.m_objCashLessFund Is Nothing Then
                                                        ' A fund must be both allowed on the POS and allow
                                                        ' top-up. If either flag is false, the fund never
                                                        ' reaches the list.
                                                        If CashLessProfile.m_objCashLessFund.m_bAllowedOnPOS = True AndAlso CashLessProfile.m_objCashLessFund.m_bAllowTopUp = True Then
                                                            'Validate Location and Day
                                                            bLoop = False
                                                            ' bLoop carries the weekday result. If the business
                                                            ' date is a Tuesday and m_bTue is False, the fund is
                                                            ' dropped even when its location matches.
                                                            Select Case gblOptions.cThisECR.BusinessDate.DayOfWeek
                                                                Case DayOfWeek.Monday : If CashLessProfile.m_objCashLessFund.m_bMon = True Then bLoop = True
                                                                Case DayOfWeek.Tuesday : If CashLessProfile.m_objCashLessFund.m_bTue = True Then bLoop = True
                                                                Case DayOfWeek.Wednesday : If CashLessProfile.m_objCashLessFund.m_bWed = True Then bLoop = True
                                                                Case DayOfWeek.Thursday : If CashLessProfile.m_objCashLessFund.m_bThr = True Then bLoop = True
                                                                Case DayOfWeek.Friday : If CashLessProfile.m_objCashLessFund.m_bFri = True Then bLoop = True
                                                                Case DayOfWeek.Saturday : If CashLessProfile.m_objCashLessFund.m_bSat = True Then bLoop = True
                                                                Case DayOfWeek.Sunday : If CashLessProfile.m_objCashLessFund.m_bSun = True Then bLoop = True
                                                            End Select

                                                            If bLoop = True Then
                                                                bLocationOK = False
                                                                ' A null location list accepts every location. A
                                                                ' non-null list must contain this site's location
                                                                ' code, compared case-insensitively. Null entries
                                                                ' are skipped, so an empty or all-null list rejects
                                                                ' the fund.
                                                                If CashLessProfile.m_objCashLessFund.m_arrAllowedLocations Is Nothing = False Then
                                                                    For Each sLocation As String In CashLessProfile.m_objCashLessFund.m_arrAllowedLocations
                                                                        If sLocation Is Nothing = False Then
                                                                            If sLocation.ToLower = cGlobalOptions.GetOption.LocationCode.ToLower Then
                                                                                bLocationOK = True
                                                                                Exit For
                                                                            End If
                                                                        End If
                                                                    Next
                                                                Else
                                                                    bLocationOK = True
                                                                End If
                                                                If bLocationOK = True Then
                                                                    ' Column 1 shows the fund description and column 2
                                                                    ' its formatted available balance.
                                                                    objLVItem = New CustomControl.RoundedListview.RoundedListViewItem

                                                                    objLVItem.SetItem(1, 1, CashLessProfile.m_objCashLessFund.m_szDescription)
                                                                    objLVItem.SetItem(2, 1, FormatVal(CashLessProfile.m_objCashLessFund.m_objFundBalance.m_dAvailable))
                                                                    objLVItem.ItemData = CashLessProfile.m_objCashLessFund
                                                                    arrList.Add(objLVItem)
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                Next

                                                ' Funds can exist on the profile and still all be
                                                ' filtered out. That case gets this message rather
                                                ' than the "No Cashless Profile Records" one.
                                                If arrList.Count = 0 Then
                                                    MyReturn.m_bError = True
                                                    MyReturn.m_szError = cUsrTxt.Txt("No Available Funds To Credit")
                                                Else
                                                    objFund = Nothing

                                                    If arrList.Count > 0 Then
                                                        ' The confirm form receives the customer record
                                                        ' along with the fund rows.
                                                        Dim objFundList As New FrmConfirmCashlessFund(objGetCardDetailsResult.m_objCustomer)

                                                        objFundList.AddCol(1, "XXXXXXXXXXXXXXXXXXXXXX", "Fund")
                                                        objFundList.AddCol(2, "XX.XXXXXXXXX", "Balance")
                                                        objFundList.ShowHeaders = True

                                                        For Each objLVItem In arrList
                                                            objFundList.AddItem(objLVItem)
                                                        Next

                                                        objFundList.ShowDialog(m_ObjBaseForm)

                                                        If objFundList.DialogResult = DialogResult.OK Then
                                                            objFund = CType(objFundList.SelectedItem(), CashLessReference.cCashLessFundRec)
                                                        End If

                                                        objFundList.Dispose()
                                                        objFundList = Nothing
                                                    End If

                                                    If objFund Is Nothing = False Then
                                                        MyReturn.m_lSchemeNo = objFund.m_iFundNo

                                                        ' The first argument to FormatName is left empty;
                                                        ' only forename and surname are supplied.
                                                        MyReturn.m_szGuestName = cUtilities.FormatName(String.Empty, objGetCardDetailsResult.m_objCustomer.m_szForeName, objGetCardDetailsResult.m_objCustomer.m_szSurName)

                                                        ' The fields follow the order of the comment below.
                                                        ' The person reference is always empty and the cash
                                                        ' back is always 0. With fund 3, customer 1024,
                                                        ' sub-customer 0, 12.5 to spend and description
                                                        ' Coffee, every culture
                                                        ' gives "3,1024,0,,12.5,0,Coffee".
                                                        MyReturn.m_szStringData1 = objFund.m_iFundNo.ToString + "," + objGetCardDetailsResult.m_objCustomer.m_lCustomer.ToString + "," + objGetCardDetailsResult.m_objCustomer.m_lSubCustomerNo.ToString + "," + String.Empty + "," + objFund.m_dBalanceAvailableToSpend.ToString(System.Globalization.CultureInfo.InvariantCulture) + ",0," + objFund.m_szDescription

                                                        'FundNo,CustNo,SubCustomerNo,PersonReference,AmountAvailable,CashBack,Description

                                                        If objGetCardDetailsResult.m_objCustomer.m_iExpireYear > 1900 AndAlso objGetCardDetailsResult.m_objCustomer.m_iExpireMonth > 0 AndAlso objGetCardDetailsResult.m_objCustomer.m_iExpireDay > 0 Then
                                                            ' The expiry date is stored only when year, month
                                                            ' and day are all plausible. Otherwise
                                                            ' m_dtCardExpired keeps its default value.
                                                            MyReturn.m_dtCardExpired = cUtilities.MakeDate(objGetCardDetailsResult.m_objCustomer.m_iExpireDay, objGetCardDetailsResult.m_objCustomer.m_iExpireMonth, objGetCardDetailsResult.m_objCustomer.m_iExpireYear)
                                                        End If

                                                    Else
                                                        MyReturn.m_bError = True
                                                    End If

                                                End If

                                            Else
                                                MyReturn.m_bError = True
                                                MyReturn.m_szError = cUsrTxt.Txt("No Cashless Profile Records")
                                            End If
                                        Else
                                            MyReturn.m_bError = True
                                            MyReturn.m_szError = cUsrTxt.Txt("No Cashless Profile Records")
                                        End If
                                    Else
                                        MyReturn.m_bError = True
                                        MyReturn.m_szError = cUsrTxt.Txt("No Profile")
                                    End If
                                Else
                                    MyReturn.m_bError = True
                                    MyReturn.m_szError = cUsrTxt.Txt("Card Expired On #1", New String() {cUtilities.FormatDate(objGetCardDetailsResult.m_objCustomer.m_iExpireDay, objGetCardDetailsResult.m_objCustomer.m_iExpireMonth, objGetCardDetailsResult.m_objCustomer.m_iExpireYear)})
                                End If
                            Else
                                MyReturn.m_bError = True
                                MyReturn.m_szError = cUsrTxt.Txt("Account Disabled")
                            End If
                        Else
                            MyReturn.m_bError = True
                            MyReturn.m_szError = cUsrTxt.Txt("No Customer")
                        End If
                    Else
                        MyReturn.m_bError = True
                        ' The service's own error text is passed straight through.
                        MyReturn.m_szError = objGetCardDetailsResult.m_szError
                    End If
                Else
                    MyReturn.m_bError = True
                    ' When no reply object comes back, the wrapper's LastException text becomes
                    ' the message.
                    MyReturn.m_szError = CashlessReqs.LastException
                End If
            Else
                MyReturn.m_bError = True
            End If
            CashlessReqs.Dispose() : CashlessReqs = Nothing
        Else
            MyReturn.m_bError = True
            MyReturn.m_szError = "Not Allowed Unattended"
        End If

        Return MyReturn

    End Function

    ''' <summary>
    ''' Prompts for a gift card number and validates it against a back end chosen by eCreditType.
    ''' CuCr uses the configured Toggle interface, StockNetGiftCard uses a partner lookup, and
    ''' DeCredit uses the plain gift card lookup, with an extra balance check on refunds. For
    ''' non-refund StockNet and DeCredit sales, a reason prompt supplies the scheme number.
    ''' dPluPrice is used only by the DeCredit refund check.
    ''' </summary>
    Private Function GetPLUGiftCard_CardType(ByRef objTrans As cTransaction, ByVal eCreditType As cTransItem.eCreditType, ByRef objCurrentClerk As cClerkRec, ByVal bUnattended As Boolean, ByVal dPluPrice As Double) As cGetCardTypeResult

        Dim MyReturn As New cGetCardTypeResult

        MyReturn.m_szCardNo = String.Empty
        MyReturn.m_lSchemeNo = 0
        MyReturn.m_bError = False
        MyReturn.m_szError = String.Empty

        If bUnattended = False Then

            Dim eCardType As cMagCardConfig.eNumCardTypes = cMagCardConfig.eNumCardTypes.eGiftCardNo_VarLen
            Select Case eCreditType
                Case cTransItem.eCreditType.CuCr : eCardType = cMagCardConfig.eNumCardTypes.eWithDrawalCard
                Case cTransItem.eCreditType.DeCredit : eCardType = cMagCardConfig.eNumCardTypes.eGiftCardNo_VarLen
                Case cTransItem.eCreditType.StockNetGiftCard : eCardType = cMagCardConfig.eNumCardTypes.eFidelityCard
            End Select

            ' The prompt text is assembled from translated words around the configured gift card
            ' description.
            Dim objEnterCard As New frmEntry(cUsrTxt.Txt("Enter") + " " + cGlobalOptions.GetOption.GiftCardDescription + " " + cUsrTxt.Txt("Number"), eCardType, 0, False, False, String.Empty)
            Dim bEnterFurtherDetails As Boolean = False

            ' When the swipe flag is set, the keypad shows a swipe prompt as hidden text.
            If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eSwipeCardinPluWhereAppropriate) = True Then objEnterCard.KeyPadHiddenText = cUsrTxt.Txt("Swipe") + " " + cGlobalOptions.GetOption.GiftCardDescription

            objEnterCard.ShowDialog(m_ObjBaseForm)
            If objEnterCard.DialogResult = Windows.Forms.DialogResult.OK Then
                MyReturn.m_szCardNo = objEnterCard.ReturnString
            End If
            If MyReturn.m_szCardNo.Length = 0 Then
                bEnterFurtherDetails = True
            End If

            objEnterCard.Dispose() : objEnterCard = Nothing

            If bEnterFurtherDetails = False Then

                ' The card number is known to be non-empty here. Each branch validates it against
                ' a different service.
                Select Case eCreditType
                    Case cTransItem.eCreditType.CuCr

                        'Mark as a Toggle - deal as if it were a PLU scan
                        Dim objToggleInterface As cInterfaces.cToggleInterface = CType(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eToggle), cInterfaces.cToggleInterface)

                        If objToggleInterface Is Nothing = False Then
                            Dim objRequests As New cToggleRequests(gblOptions.cThisECR, gblOptions.szAppPath, objToggleInterface.URL, objToggleInterface.UserName, objToggleInterface.Password, objToggleInterface.MerchantRef, objToggleInterface.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, objToggleInterface.UnitID, gblOptions.szVersionString)
                            Dim objGetCardDetails As cToggleRequests.cGetGiftCardDetailsResult
                            objGetCardDetails = objRequests.GetGiftCardDetails(MyReturn.m_szCardNo)
                            objRequests.Dispose()
                            ' A zero error code accepts the card. Any non-zero code other than 517
                            ' fails with the service's text.
                            If objGetCardDetails.m_iErrorCode <> 0 Then

                                ' Code 517 does not fail at once; the operator is asked whether to
                                ' activate the card.
                                If objGetCardDetails.m_iErrorCode <> 517 Then
                                    MyReturn.m_bError = True
                                    MyReturn.m_szError = objGetCardDetails.m_szError
                                    bEnterFurtherDetails = True
                                Else
                                    'Prompt to activate
                                    If bUnattended = False Then
                                        ' The popup has a 30 second argument and defaults to the
                                        ' second button. Choosing OK leaves no error, so the card
                                        ' number is returned with scheme number 0. Cancel fails
                                        ' with an empty message.
                                        If SafeShowMsgBox("Activate Card", "Activate Card " & MyReturn.m_szCardNo, 30, "OK", "Cancel", String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton1 Then

                                        Else
                                            MyReturn.m_bError = True
                                            MyReturn.m_szError = String.Empty
                                            bEnterFurtherDetails = True
                                        End If
                                    Else
                                        MyReturn.m_bError = True
                                        MyReturn.m_szError = String.Empty
                                        bEnterFurtherDetails = True
                                    End If

                                End If

                            End If

                        Else
                            MyReturn.m_bError = True
                            MyReturn.m_szError = cUsrTxt.Txt("No Interface Configured")
                            bEnterFurtherDetails = True
                        End If

                    Case cTransItem.eCreditType.StockNetGiftCard

                        ' One gift card request wrapper serves the StockNet and DeCredit branches.
                        ' It is built from the loyalty web service URL and timeout together with
                        ' the company, location and ECR number.
                        Dim objReq As New cGiftCardRequests(gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.cThisECR.EcrNo, cGlobalOptions.GetOption.LoyaltyWebServiceURL, cGlobalOptions.GetOption.LoyaltyWebServiceTimeout, gblOptions.objProxyDetails)
                        Dim dtExpired As Date

                        ' The partner lookup passes the current clerk's ID. The second argument is
                        ' left empty.
                        Dim objRes As GiftCardReference.cPartnerCheckBalanceResult = objReq.PartnetGetGiftCardDetails(MyReturn.m_szCardNo, String.Empty, GiftCardReference.eNumPartnerType.ePartner, objCurrentClerk.ClerkID)
                        If objRes Is Nothing = False Then
                            If objRes.m_bError = True Then
                                MyReturn.m_bError = True
                                MyReturn.m_szError = objRes.m_szError
                                bEnterFurtherDetails = True
                            Else
                                ' dtExpired stays at its default date when the expiry year is 1900
                                ' or less. The year test on the next line then skips the expiry
                                ' check, so such cards never count as expired.
                                If objRes.m_iExpireYear > 1900 Then
                                    dtExpired = cUtilities.MakeDate(objRes.m_iExpireDay, objRes.m_iExpireMonth, objRes.m_iExpireYear)
                                End If
                                ' Expiry is compared with the clock time, not the business date. A
                                ' card expiring on 1/3 of a year is rejected from 00:00:01 that
                                ' day onward, because MakeDate gives midnight.
                                If dtExpired.Year > 1900 AndAlso Date.Now > dtExpired Then
                                    MyReturn.m_bError = True
                                    MyReturn.m_szError = cUsrTxt.Txt("Card Expired On: #1", New String() {cUtilities.FormatDateString(dtExpired, False, "/")})
                                    bEnterFurtherDetails = True
                                End If
                            End If
                        Else
                            MyReturn.m_bError = True
                            MyReturn.m_szError = objReq.LastException
                            bEnterFurtherDetails = True
                        End If

                        ' The wrapper is released before the reason prompt, so it is never held
                        ' open during that dialog.
                        objReq.Dispose() : objReq = Nothing
                        If bEnterFurtherDetails = False Then
                            ' Refunds skip the reason prompt and keep scheme number 0. Sales take
                            ' the scheme number from the reason GetGiftCardReason returns.
                            If objTrans.RefundFlags.IsRefund = False Then
                                MyReturn.m_lSchemeNo = GetGiftCardReason(bEnterFurtherDetails)
                            End If
                        End If

                    Case cTransItem.eCreditType.DeCredit

                        Dim objReq As New cGiftCardRequests(gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.cThisECR.EcrNo, cGlobalOptions.GetOption.LoyaltyWebServiceURL, cGlobalOptions.GetOption.LoyaltyWebServiceTimeout, gblOptions.objProxyDetails)

                        Dim objRes As cGiftCardRequests.cGetGiftCardDetailsResult = objReq.GetGiftCardDetails(MyReturn.m_szCardNo)
                        If objRes Is Nothing = False Then
                            ' Outside refunds, only eError is fatal here. A card-not-found code
                            ' passes through to the reason prompt.
                            If objRes.m_eErrorCode = cGiftCardRequests.eGiftCardErrorCodes.eError Then
                                MyReturn.m_bError = True
                                MyReturn.m_szError = objRes.m_szError
                                bEnterFurtherDetails = True
                            Else

                                ' The expiry test works as in the StockNet branch, but uses the
                                ' date returned by the service directly.
                                If objRes.m_dtExpireDate.Year > 1900 AndAlso Date.Now > objRes.m_dtExpireDate Then
                                    MyReturn.m_bError = True
                                    MyReturn.m_szError = cUsrTxt.Txt("Card Expired On: #1", New String() {cUtilities.FormatDateString(objRes.m_dtExpireDate, False, "/")})
                                    bEnterFurtherDetails = True
                                End If

                                ' Refunds need an existing card with enough value to absorb the
                                ' refund amount.
                                If MyReturn.m_bError = False AndAlso objTrans.RefundFlags.IsRefund = True Then

                                    If objRes.m_eErrorCode = cGiftCardRequests.eGiftCardErrorCodes.eCardNotFound Then
                                        MyReturn.m_bError = True
                                        MyReturn.m_szError = cUsrTxt.Txt("Card does not Exist")
                                        bEnterFurtherDetails = True
                                    Else

                                        'Validate Amount
                                        Dim arrList As ArrayList
                                        ' This collects the gift card lines already in this
                                        ' transaction for the same card number. Their values are
                                        ' added to the server balance to give the amount available
                                        ' for this refund.
                                        arrList = objTrans.GetGiftCardsLines(MyReturn.m_szCardNo, cTransItem.eCardType.eGiftCard)

                                        Dim dAmount As Decimal = CDec(objRes.m_dBalance)
                                        Dim objGiftMov As cTransItem

                                        For Each objGiftMov In arrList
                                            dAmount += objGiftMov.TotalValue
                                        Next


                                        ' With a balance of 20 and existing lines totalling -5,
                                        ' dAmount is 15. A PLU price of 18 is then refused, while
                                        ' a price of 15 passes.
                                        If dPluPrice > dAmount Then
                                            MyReturn.m_bError = True
                                            MyReturn.m_szError = cUsrTxt.Txt("Insufficient Card Balance to Refund")
                                            bEnterFurtherDetails = True
                                        End If

                                    End If

                                End If

                            End If

                        Else
                            MyReturn.m_bError = True
                            MyReturn.m_szError = objReq.LastException
                            bEnterFurtherDetails = True
                        End If

                        objReq.Dispose() : objReq = Nothing
                        If bEnterFurtherDetails = False Then
                            If objTrans.RefundFlags.IsRefund = False Then
                                MyReturn.m_lSchemeNo = GetGiftCardReason(bEnterFurtherDetails)
                            End If
                        End If

                    Case Else

                        ' Credit types other than CuCr, StockNetGiftCard and DeCredit are rejected
                        ' with no message.
                        bEnterFurtherDetails = True

                End Select

            End If

            ' This turns every failure or cancel marked above into the returned error flag.
            If bEnterFurtherDetails = True Then
                MyReturn.m_bError = True
            End If

        Else
            ' Like the cashless function, this returns the fixed untranslated text when
            ' unattended.
            MyReturn.m_bError = True
            MyReturn.m_szError = "Not Allowed Unattended"
        End If

        Return MyReturn

    End Function

    ''' <summary>
    ''' Lets the operator pick an existing ledger deposit, or create one for a found or newly added
    ''' loyalty customer. The result holds the ledger reference, its packed string form and its
    ''' credits minus debits. dTotalVal is ByRef: when it comes in as zero, the operator's entered
    ''' value is written back to the caller. dPluPrice is not read.
    ''' </summary>
    Private Function GetPLUDepositRecieved_CardType(ByVal dPluPrice As Double, ByRef dTotalVal As Double, ByVal objCurrentClerk As cClerkRec, ByVal objTrans As cTransaction) As cGetCardTypeResult

        Dim MyReturn As New cGetCardTypeResult
        MyReturn.m_szCardNo = String.Empty
        MyReturn.m_lSchemeNo = 0
        MyReturn.m_bError = False
        MyReturn.m_szError = String.Empty
        MyReturn.m_dBalance = 0

        If objTrans Is Nothing = False Then
            ' A Nothing transaction is allowed and leaves m_bRefund at its default. The refund
            ' flag is later passed to the list form.
            MyReturn.m_bRefund = objTrans.RefundFlags.IsRefund
        End If

        Dim objLedgerDepositListRec As LedgerReference.cLedgerDepositListRec = Nothing

        Dim objLedgerDepReqs As New cPosLinkLedgerDepositRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
        Dim objResult As LedgerReference.cGetLedgerDepositListResult = objLedgerDepReqs.GetLedgerDepositList(Date.Now.Day, Date.Now.Month, Date.Now.Year, Date.Now.Hour, Date.Now.Minute, LedgerReference.enumLedgerDepositListMode.eMTMIngredientListMode)
        If objResult Is Nothing Then
            If objLedgerDepReqs.LastException.Length > 0 Then
                MyReturn.m_bError = True
                MyReturn.m_szError = cUsrTxt.Txt("Failed To Communicate To Server") + " " + objLedgerDepReqs.LastException
            End If
        Else
            If objResult.m_eErrorCode = LedgerReference.eNumErrorStatus.eError Then
                MyReturn.m_bError = True
                MyReturn.m_szError = objResult.m_szMessage
            End If
        End If
        Dim bNewLedger As Boolean
        If MyReturn.m_bError = False Then

            ' A value already supplied by the caller skips the prompt entirely.
            If dTotalVal = 0 Then

                Dim objEntry As New frmEntry(cUsrTxt.Txt("Enter Value"), cMagCardConfig.eNumCardTypes.eDecimal, 10, False, False, String.Empty)
                ' Two decimal places with at most 6 entry characters. A value that is zero or
                ' less, or a cancelled dialog, ends the flow with no message.
                objEntry.DecimalPlaces = 2
                objEntry.MaxEntryLength = 6
                objEntry.ShowDialog(m_ObjBaseForm)
                If objEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                    dTotalVal = objEntry.ReturnValue
                    If dTotalVal <= 0 Then MyReturn.m_bError = True
                Else
                    MyReturn.m_bError = True
                End If
                objEntry.Dispose() : objEntry = Nothing
            End If


            If MyReturn.m_bError = False Then
            ' The list form gets the deposit value, the business date parts, no printing, and the
            ' refund flag.
            Dim objList As New frmStockNetSelectLedgerDeposit(dTotalVal, frmStockNetSelectLedgerDeposit.enumMode.eMTMIngredientListMode, gblOptions.cThisECR.BusinessDate.Day, gblOptions.cThisECR.BusinessDate.Month, gblOptions.cThisECR.BusinessDate.Year, frmStockNetSelectLedgerDeposit.ePrintType.eNone, MyReturn.m_bRefund)
            Dim objSize As Size = cUtilities.ScaleDimensions(objList.Size, WorkingArea, 0)
            ' When more than 60 pixels of width are spare, the form is widened to the working area
            ' minus 60. With a 1024-wide area and an 800-wide scaled size, the width becomes 964.
            If WorkingArea.Width - objSize.Width > 60 Then objSize.Width = WorkingArea.Width - 60
            objList.Size = objSize
            If objResult Is Nothing = False Then
                objList.InitList(objResult.m_arrRecords)
            Else
                objList.InitList(Nothing)
            End If

            objList.BringToFront()
            objList.ShowDialog(m_ObjBaseForm)
            If objList.DialogResult = Windows.Forms.DialogResult.OK Then
                bNewLedger = objList.NewLedgerSelected
                If bNewLedger = False Then
                    objLedgerDepositListRec = objList.SelectedItem
                End If
            End If
            objList.Dispose()
            objList = Nothing

            If objLedgerDepositListRec Is Nothing Then
                If bNewLedger = True Then

                    Dim objItem As CustomControl.RoundedListview.RoundedListViewItem = Nothing
                    Dim objSelectedCust As cCustomerInfo = Nothing

                    ' The configured flag decides whether the search may return an anonymous
                    ' customer for a deposit.
                    Dim objNewCardSearch As New frmLoyaltyCustomerSearch(SoapApis.PosLinkLoyaltyWebService.eCustomerSearchType.eNetLoyaltyCustomer, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eAllowAnonymousLedgerDepositReceived), False, False)
                    Dim bAddEdit As Boolean = False

                    Dim szError As String = String.Empty

                    ' Init reports its own failure text through szError, which becomes the
                    ' returned message.
                    If objNewCardSearch.Init(m_ObjBaseForm, szError) = True Then
                        objNewCardSearch.ShowDialog(m_ObjBaseForm)
                        If objNewCardSearch.DialogResult = Windows.Forms.DialogResult.OK Then
                            objItem = objNewCardSearch.SelectedItem
                            If objItem Is Nothing = False Then
                                ' A selected row must carry a customer record in ItemData. A row
                                ' without one fails with no message.
                                If objItem.ItemData Is Nothing = False Then objSelectedCust = CType(objItem.ItemData, cCustomerInfo)
                                If objSelectedCust Is Nothing Then
                                    MyReturn.m_bError = True
                                End If
                            Else
                                If objNewCardSearch.EditMode = frmLoyaltyCustomerSearch.eEditMode.eAddNew Then
                                    bAddEdit = True
                                End If
                            End If
                        Else
                            MyReturn.m_bError = True
                        End If
                    Else
                        MyReturn.m_bError = True
                        MyReturn.m_szError = szError
                    End If

                    objNewCardSearch.Dispose() : objNewCardSearch = Nothing

                    If bAddEdit = True Then
                        ' This opens the customer add/edit form with no starting customer, for the
                        ' loyalty customer type.
                        Dim objAddEdit As New frmCustomerAddEdit(Nothing, cGlobalOptions.GetOption.LocationCode, gblOptions.szAppPath, SoapApis.PosLinkLoyaltyWebService.eCustomerSearchType.eNetLoyaltyCustomer, cGlobalOptions.GetOption.CompanyCode, gblOptions.cThisECR, False, False, Nothing, False, SoapApis.PosLinkLoyaltyWebService.eUpdateMode.eCustomerAddEdit)
                        objAddEdit.ShowDialog(m_ObjBaseForm)
                        If objAddEdit.DialogResult = DialogResult.OK Then
                            Dim objCust As cCustomerInfo = objAddEdit.SelectedCustomer
                            If objCust Is Nothing = False Then
                                objSelectedCust = objCust
                                Dim objReqs As New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                                ' The new customer is saved through the loyalty service using the
                                ' current clerk and business date.
                                Dim objRes As Loyalty.AddCustomerResult = objReqs.AddEditCustomer(SoapApis.PosLinkLoyaltyWebService.eCustomerSearchType.eNetLoyaltyCustomer, objSelectedCust, objCurrentClerk.ClerkID, gblOptions.cThisECR.BusinessDate, True, SoapApis.PosLinkLoyaltyWebService.eUpdateMode.eCustomerAddEdit)
                                If objRes Is Nothing = False Then
                                    If objRes.m_bError = True Then
                                        MyReturn.m_bError = True
                                        MyReturn.m_szError = objRes.m_szError
                                    Else
                                        ' The server assigns the customer number, which is copied
                                        ' onto the local record before the ledger deposit is
                                        ' created for it.
                                        objSelectedCust.m_lCustomerNo = objRes.m_lCustomerNo
                                    End If
                                Else
                                    MyReturn.m_bError = True
                                    MyReturn.m_szError = objReqs.LastException
                                End If
                                objReqs.Dispose() : objReqs = Nothing
                            Else
                                MyReturn.m_bError = True
                            End If
                        Else
                            MyReturn.m_bError = True
                        End If
                        objAddEdit.Dispose() : objAddEdit = Nothing
                    End If

                    If MyReturn.m_bError = False Then
                        If objSelectedCust Is Nothing = False Then

                            ' The add-new form creates a ledger deposit for this customer and
                            ' value. Its LedgerDepositListRec becomes the chosen record.
                            Dim objLedgerAddEditList As New frmAddNewStockNetSelectLedgerDeposit(cGlobalOptions.GetOption.LocationCode, dTotalVal, frmAddNewStockNetSelectLedgerDeposit.enumMode.eDeposit, objSelectedCust)
                            objLedgerAddEditList.ShowDialog(m_ObjBaseForm)
                            If objLedgerAddEditList.DialogResult = DialogResult.OK Then
                                objLedgerDepositListRec = objLedgerAddEditList.LedgerDepositListRec
                            Else
                                MyReturn.m_bError = True
                            End If
                            objLedgerAddEditList.Dispose() : objLedgerAddEditList = Nothing

                        Else
                            MyReturn.m_bError = True
                        End If
                    End If

                Else
                    MyReturn.m_bError = True
                End If
            End If
            End If
        End If

        ' Only a successful run with a chosen or new record fills the result. Every other path
        ' returns scheme 0, no string data and a balance of 0.
        If MyReturn.m_bError = False Then
            If objLedgerDepositListRec Is Nothing = False Then
                If MyReturn.m_bError = False Then
                    MyReturn.m_lSchemeNo = objLedgerDepositListRec.m_lRef
                    MyReturn.m_szStringData1 = LedgerDepositListRec_ToString(objLedgerDepositListRec)
                    ' The returned balance is credits minus debits: 150 in credits and 40 in
                    ' debits give 110.
                    MyReturn.m_dBalance = CDec(objLedgerDepositListRec.m_dTotalCredits - objLedgerDepositListRec.m_dTotalDebits)
                End If
            End If
        End If

        objLedgerDepReqs.Dispose()
        objLedgerDepReqs = Nothing


        Return MyReturn

    End Function

#End Region

End Class
