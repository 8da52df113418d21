' Links loyalty customers and mobile pick tickets to the current transaction and reports the
' outcome to the caller. Card entry, checked-in guest entry and direct customer adds first check
' that the customer is not already linked, then add a customer line through the transaction
' object. Most of them return a cEnterLoyaltyDetailsResult, whose m_bError and m_szText carry the
' outcome. When the transaction has already been subtotalled, the subtotal lines are removed
' before the customer line is added and prepared again afterwards. Pick tickets go either straight
' to ProcessGenericPickTicket or through a manual-entry prompt that ends in the same lookup.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports EposDatabase

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Constructor"

#End Region

#Region "Data Members"

#End Region

#Region "Functions"
    ''' <summary>
    ''' Gets its result in stages, and each failure stops the later stages. Training mode is
    ''' refused. A second card is refused while a loyalty line exists, unless
    ''' GivexPointsWithAllLines is on. A card number is asked for when none is passed. After that
    ''' the service is initialised and a balance enquiry is run. Promo codes are then fetched from
    ''' the web service and one is chosen. A customer line is added only when that chosen code is
    ''' above zero.
    ''' </summary>
    Private Function EnterGivexLoyaltyDetails(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByVal szCardNo As String, ByVal lOffLineSchemeNo As Long, ByVal bAlwaysShowConfirm As Boolean, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen, ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast, ByVal bUnattended As Boolean) As cEnterLoyaltyDetailsResult
        ' ---------------------------------------------------------------------------------------------------
        '   Description :   The user enters a Givex Loyalty Card
        ' ---------------------------------------------------------------------------------------------------
        Dim objLoyResult As New cEnterLoyaltyDetailsResult
        ' Passed to AddGivexCustomer; it is never changed in this method, so it is always False
        ' there.
        Dim bEnter As Boolean = False

        ' The result starts with no error and no text; each failure path below sets both fields.
        objLoyResult.m_szText = String.Empty
        objLoyResult.m_bError = False

        ' Turning Nothing into an empty string lets the Length tests below run without a separate
        ' null check.
        If szCardNo Is Nothing Then
            szCardNo = String.Empty
        End If

        ' Receives the card number of a loyalty line already on the transaction; it stays empty
        ' when the option allows points with all lines or when no uncorrected loyalty line exists.
        Dim bAlreadyUsingCard As String = String.Empty

        If objTrans IsNot Nothing Then
            ' A training transaction cannot take a loyalty card; the error set here skips every
            ' prompt and request below.
            If objTrans.TrainingTrack = True Then
                objLoyResult.m_szText = cUsrTxt.NotAllowedInTrainingMode
                objLoyResult.m_bError = True

            Else
                ' With the option off, only one loyalty card is allowed per transaction; with
                ' several uncorrected loyalty lines, the loop leaves the card number of the last
                ' one.
                If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.GivexPointsWithAllLines) = False Then
                    Dim aryLoyItems As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.Loyalty)
                    If aryLoyItems.Count > 0 Then
                        For Each objCurr As cTransItem In aryLoyItems
                            bAlreadyUsingCard = objCurr.CardNoUsed
                        Next
                    End If
                End If
            End If
        End If

        If objLoyResult.m_bError = False Then
            Dim bKeyed As Boolean = False
            ' Any existing card blocks entry before the number is even asked for. For example,
            ' with card 123 on the transaction, any new attempt, including 123 itself, returns
            ' "Already Using Card: 123".
            If bAlreadyUsingCard.Length > 0 Then
                objLoyResult.m_bError = True
                objLoyResult.m_szText = cUsrTxt.Txt("Already Using Card") & ": " & bAlreadyUsingCard

                ' The keypad is reset on both early returns, this one and the duplicate-card
                ' return below.
                ResetKeyPad(bUnattended)
                Return objLoyResult
            End If


            ' No card number was passed, so the keypad or swipe form asks for one. Only an entry
            ' made on the keyboard marks the card as keyed, and that flag is forwarded to
            ' AddGivexCustomer.
            If szCardNo.Length = 0 Then
                Dim frmEntry As New frmEntry(cUsrTxt.Txt("Enter Givex Card Number"), cMagCardConfig.eNumCardTypes.eGiveX, 0, False, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.AllowKeyboardEntry), String.Empty)
                frmEntry.ShowDialog(m_ObjBaseForm)

                If frmEntry.DialogResult = DialogResult.OK Then
                    szCardNo = frmEntry.ReturnString
                    If szCardNo.Length > 0 Then
                        If frmEntry.SwipeTypeUsed = cKeyboardWedge.ReaderTypes.eKeyboard Then
                            bKeyed = True
                        End If
                    End If
                Else
                    ' A cancelled entry leaves the number empty, which drops to the final error
                    ' branch with empty text.
                    szCardNo = String.Empty
                End If
                frmEntry.Dispose()
                frmEntry = Nothing
            End If

            ' From here on the card number is known, either passed in or just entered.
            If szCardNo.Length > 0 Then

                '---------------------------------------------------------------------------------------------------
                '   Check that the user hasnt already entered this Givex card
                '---------------------------------------------------------------------------------------------------
                If objTrans IsNot Nothing Then
                    Dim aryLoyItems As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.Loyalty)
                    If aryLoyItems.Count > 0 Then
                        For Each objCurr As cTransItem In aryLoyItems
                            ' Entering the same card again is not an error: the result carries
                            ' only the card number and no new line is added. With the single-card
                            ' option in force this match cannot happen, because an existing
                            ' loyalty line already returned above.
                            If szCardNo = objCurr.CardNoUsed Then
                                objLoyResult.m_objLoyDetails = New cTransactionItems.cLoyaltyInfo
                                objLoyResult.m_objLoyDetails.CardNo = objCurr.CardNoUsed
                                ResetKeyPad(bUnattended)
                                Return objLoyResult
                            End If
                        Next
                    End If
                End If

                If objLoyResult.m_bError = False Then
                    Dim objKey As KEYRETURN_STRUCT

                    ' Every request below needs the service to be initialised; any iRetCode other
                    ' than 0 returns that call's text as the error.
                    objKey = InitGiveEx()

                    'check if we are initialised
                    If objKey.iRetCode <> 0 Then
                        'no - we've failed
                        objLoyResult.m_bError = True
                        objLoyResult.m_szText = objKey.szText

                    Else
                        ' The balance enquiry checks the card; the same request object is later
                        ' passed for its CardNo, ExpiryDate, PointsBalance and ReplyData when the
                        ' customer is added.
                        Dim objRequest As New cGivexComms.cBalanceEnquiry
                        objRequest.CardNo = szCardNo
                        Dim objReply As cGivexComms.cMakeRequestResult = m_objGivexServ.MakeRequest(objRequest)
                        If objReply.m_bError Then
                            objLoyResult.m_bError = True
                            objLoyResult.m_szText = objReply.m_szError
                            ' The message box title shows the card number masked, not the raw
                            ' digits.
                            objLoyResult.m_szMsgBoxTitleText = cUsrTxt.Txt("Givex Error Card #1", New String() {cUtilities.MaskCard(szCardNo)})
                        Else
                            '---------------------------------------------------------------------------------------------------
                            '   Get the Givex Promo Codes for this card
                            '---------------------------------------------------------------------------------------------------
                            Dim objRequests As New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                            ' Promo codes come from a separate web-service client built from the
                            ' global options and licence details; this client is disposed once the
                            ' reply has been handled.
                            Dim objPromoCodeReply As SoapApis.Loyalty.GetGivexPromoCodesResult = objRequests.GetGivexPromoCodes(szCardNo)
                            Dim bOnCancel As Boolean = False

                            ' A reply of Nothing means the call itself failed, and the client's
                            ' LastException text is reported; a reply with m_bError reports its
                            ' own m_szError.
                            If objPromoCodeReply IsNot Nothing AndAlso objPromoCodeReply.m_bError = False Then

                                If objPromoCodeReply.m_arrCodes IsNot Nothing Then
                                    Dim objPromoCode As SoapApis.Loyalty.GivexPromoCode = Nothing
                                    Dim iCount As Integer = 0
                                    ' A single code is taken without asking, even if its
                                    ' description is Nothing. With several codes, only entries
                                    ' with a description are listed and counted. For example,
                                    ' codes A (described) and B (no description) give a list
                                    ' showing only A, with iCount 1.
                                    If objPromoCodeReply.m_arrCodes.Length = 1 Then
                                        objPromoCode = objPromoCodeReply.m_arrCodes(0)
                                        iCount += 1
                                    Else
                                        Dim objForm As New frmListSelection
                                        objForm.Title = cUsrTxt.Txt("Select Promo Code")
                                        Dim objListItem As CustomControl.RoundedListview.RoundedListViewItem
                                        For Each objCurr As SoapApis.Loyalty.GivexPromoCode In objPromoCodeReply.m_arrCodes
                                            If objCurr IsNot Nothing AndAlso objCurr.m_szDesc IsNot Nothing Then
                                                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                                                objListItem.SetItem(1, 1, objCurr.m_lCode)
                                                objListItem.SetItem(2, 1, objCurr.m_szDesc)

                                                objListItem.ItemData = objCurr
                                                objForm.AddItem(objListItem)
                                                iCount += 1
                                            End If
                                        Next
                                        ' The list dialog is shown only when at least one code was
                                        ' listed; cancelling it sets bOnCancel so no customer is
                                        ' added.
                                        If iCount > 0 Then
                                            objForm.ShowDialog(m_ObjBaseForm)
                                            If objForm.DialogResult = Windows.Forms.DialogResult.OK Then
                                                objPromoCode = CType(objForm.SelectedItem, SoapApis.Loyalty.GivexPromoCode)
                                            Else
                                                bOnCancel = True
                                            End If
                                        End If
                                        objForm.Dispose()
                                        objForm = Nothing
                                    End If
                                    ' iCount is 0 when the code array is empty or no entry has a
                                    ' description, and both cases are reported as no codes
                                    ' configured.
                                    If iCount = 0 Then
                                        objLoyResult.m_bError = True
                                        objLoyResult.m_szText = cUsrTxt.Txt("No Givex Promo Codes Configured")
                                    Else
                                        ' Cancel, no selected code, or a code of 0 or less all end
                                        ' as an error with empty text, so the caller gets a
                                        ' failure without a message.
                                        If bOnCancel = False Then

                                            If objPromoCode IsNot Nothing Then
                                                If objPromoCode.m_lCode > 0 Then
                                                    ' The loyalty details carry only the card number and
                                                    ' the clerk; the name fields are blank and the
                                                    ' customer number is 0.
                                                    objLoyResult.m_objLoyDetails = New cTransactionItems.cLoyaltyInfo
                                                    objLoyResult.m_objLoyDetails.CardNo = objRequest.CardNo
                                                    objLoyResult.m_objLoyDetails.ActivationCode = String.Empty
                                                    objLoyResult.m_objLoyDetails.Title = String.Empty
                                                    objLoyResult.m_objLoyDetails.FirstName = String.Empty
                                                    objLoyResult.m_objLoyDetails.LastName = String.Empty
                                                    objLoyResult.m_objLoyDetails.m_lCustomerNo = 0

                                                    If objCurrentClerk IsNot Nothing Then
                                                        objLoyResult.m_objLoyDetails.m_lClerkID = objCurrentClerk.ClerkID
                                                    End If
                                                    If objTrans IsNot Nothing Then
                                                        ' The transaction receives the journal and all
                                                        ' display, broadcast and CCTV objects, the chosen
                                                        ' code and point value, the balance enquiry's data,
                                                        ' the keyed flag, the clerk override from the key
                                                        ' arguments and the two balance-display options.
                                                        objTrans.AddGivexCustomer(objJournal, CurrencySymbolFormatted, objRequest.CardNo, objPromoCode.m_lCode, objRequest.ExpiryDate, objPromoCode.m_dSinglePointValue, objRequest.PointsBalance, gblOptions.cThisECR, objCurrentClerk, objRearForm, objRearDisplay, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.ShowPointsBalance), bEnter, objSalesBroadcast, objCCTVDevice, bKeyed, objRequest.ReplyData, False, Nothing, False, True, objKeyEventArgs.SecurityClerkOverride, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.ShowPepperPointsBalance), String.Empty)
                                                    End If
                                                Else
                                                    objLoyResult.m_bError = True
                                                    objLoyResult.m_szText = String.Empty
                                                End If
                                            Else
                                                objLoyResult.m_bError = True
                                                objLoyResult.m_szText = String.Empty
                                            End If

                                        Else
                                            objLoyResult.m_bError = True
                                            objLoyResult.m_szText = String.Empty
                                        End If
                                    End If

                                Else
                                    objLoyResult.m_bError = True
                                    objLoyResult.m_szText = cUsrTxt.Txt("No Givex Promo Codes Configured")
                                End If

                            Else
                                If objPromoCodeReply IsNot Nothing Then
                                    objLoyResult.m_bError = True
                                    objLoyResult.m_szText = objPromoCodeReply.m_szError
                                Else
                                    objLoyResult.m_bError = True
                                    objLoyResult.m_szText = objRequests.LastException
                                End If
                            End If

                            ' The web-service client is released on every path that created it.
                            objRequests.Dispose()
                            objRequests = Nothing
                        End If
                    End If
                End If

            Else
                ' Reached when no card number was passed and the entry was cancelled or left
                ' blank; the error carries no text.
                objLoyResult.m_bError = True
            End If
        End If

        Return objLoyResult
    End Function

    ''' <summary>
    ''' Collects the uncorrected Como lines that have a card number. One such line is returned
    ''' directly, several are offered in a selection list, and none or a cancelled list returns
    ''' Nothing. objTrans is used without a null check, so callers must pass a transaction.
    ''' </summary>
    Private Function GetComoCustomer(ByRef objTrans As cTransaction) As cTransItem
        Dim arySelectList As New ArrayList

        Dim objTransItem As cTransItem = Nothing
        Dim aryLoyItems As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.Como)
        If aryLoyItems.Count > 0 Then
            For Each objCurr As cTransItem In aryLoyItems
                ' Lines with an empty card number are left out, so they can never be chosen.
                If objCurr.CardNoUsed.Length > 0 Then
                    arySelectList.Add(objCurr)
                End If
            Next
        End If
        If arySelectList.Count > 0 Then
            ' A single candidate is returned without showing any dialog.
            If arySelectList.Count = 1 Then
                objTransItem = CType(arySelectList(0), cTransItem)
            Else
                Dim objForm As New frmListSelection
                objForm.Title = cUsrTxt.Txt("Select Como Customer")
                Dim objListItem As CustomControl.RoundedListview.RoundedListViewItem

                For Each objCurr As cTransItem In arySelectList
                    objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                    objListItem.ItemData = objCurr
                    ' Each row shows the line's description and card number; ItemData holds the
                    ' line itself, which SelectedItem returns.
                    objListItem.SetItem(1, 1, objCurr.Description)
                    objListItem.SetItem(2, 1, objCurr.CardNoUsed)
                    objForm.AddItem(objListItem)
                Next
                objForm.ShowDialog(m_ObjBaseForm)
                If objForm.DialogResult = Windows.Forms.DialogResult.OK Then
                    objTransItem = CType(objForm.SelectedItem, cTransItem)
                End If
                objForm.Dispose()
                objForm = Nothing

            End If

        End If

        Return objTransItem

    End Function

    ''' <summary>
    ''' Every result comes back through the ByRef arguments. Attended, an options form picks the
    ''' identifier type. Unattended, a passed card number is treated as a member ID, and without one
    ''' the result is Cancel. For the chosen type, an entry form is shown only while szCardNo is
    ''' still empty, and that form's result replaces vbRes. szCardNo must not be Nothing because its
    ''' Length is read.
    ''' </summary>
    Private Sub PromptForComoID(ByRef szCardNo As String, ByRef eComoMemberSource As cTransItem.eComoIdentifier, ByRef bManualCardEntry As Boolean, ByRef vbRes As DialogResult, ByVal bWantCoupon As Boolean, ByVal bUnattended As Boolean)

        ' The outputs are reset first, so a cancelled options dialog reports None and not manual.
        eComoMemberSource = cTransItem.eComoIdentifier.None
        bManualCardEntry = False

        If bUnattended = False Then
            Dim objForm As New frmComoMemberOptions(bWantCoupon)
            ' Unlike the entry forms below, this dialog is shown without the base form as its
            ' owner.
            objForm.ShowDialog()
            vbRes = objForm.DialogResult
            If vbRes = Windows.Forms.DialogResult.OK Then
                eComoMemberSource = objForm.ComoMemberSource
            End If
            objForm.Dispose()
            objForm = Nothing
        Else
            ' Unattended example: "12345" gives Member, OK and manual entry True; an empty number
            ' gives Cancel and nothing is asked.
            If szCardNo.Length > 0 Then
                eComoMemberSource = cTransItem.eComoIdentifier.Member
                vbRes = System.Windows.Forms.DialogResult.OK
                bManualCardEntry = True
            Else


                vbRes = Windows.Forms.DialogResult.Cancel
            End If
        End If
        ' If the card number was passed in and a type was picked attended, no entry form is shown
        ' and bManualCardEntry stays False.
        If vbRes = Windows.Forms.DialogResult.OK Then
            If eComoMemberSource <> cTransItem.eComoIdentifier.None Then
                Select Case eComoMemberSource
                    Case cTransItem.eComoIdentifier.ClientID
                        If szCardNo.Length = 0 Then
                            Dim objForm As New frmEntry(cUsrTxt.Txt("Enter Phone No"), cMagCardConfig.eNumCardTypes.eCode, 0, False, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.AllowKeyboardEntry), String.Empty)
                            objForm.ShowDialog(m_ObjBaseForm)
                            vbRes = objForm.DialogResult
                            If vbRes = Windows.Forms.DialogResult.OK Then
                                szCardNo = objForm.ReturnString
                                ' Only keyboard entry counts as manual; a swipe or scan through
                                ' the form leaves the flag False.
                                If objForm.SwipeTypeUsed = cKeyboardWedge.ReaderTypes.eKeyboard Then
                                    bManualCardEntry = True
                                End If
                            End If
                            objForm.Dispose()
                            objForm = Nothing
                        End If
                    Case cTransItem.eComoIdentifier.ClientApp
                        If szCardNo.Length = 0 Then
                            Dim objForm As New frmEntry(cUsrTxt.Txt("Enter Client App ID"), cMagCardConfig.eNumCardTypes.eCode, 0, False, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.AllowKeyboardEntry), String.Empty)
                            objForm.ShowDialog(m_ObjBaseForm)
                            vbRes = objForm.DialogResult
                            If vbRes = Windows.Forms.DialogResult.OK Then
                                szCardNo = objForm.ReturnString
                                If objForm.SwipeTypeUsed = cKeyboardWedge.ReaderTypes.eKeyboard Then
                                    bManualCardEntry = True
                                End If
                            End If
                            objForm.Dispose()
                            objForm = Nothing
                        End If
                    Case cTransItem.eComoIdentifier.Email
                        If szCardNo.Length = 0 Then
                            ' Email uses the alphanumeric entry form, and the AllowKeyboardEntry
                            ' option is not passed to it.
                            Dim objForm As New frmAlphaEntry(cUsrTxt.Txt("Enter Email Address"), cMagCardConfig.eNumCardTypes.eCode, 0, False, False, True, False)
                            objForm.ShowDialog(m_ObjBaseForm)
                            vbRes = objForm.DialogResult
                            If vbRes = Windows.Forms.DialogResult.OK Then
                                szCardNo = objForm.ReturnString
                                If objForm.SwipeTypeUsed = cKeyboardWedge.ReaderTypes.eKeyboard Then
                                    bManualCardEntry = True
                                End If
                            End If
                            objForm.Dispose()
                            objForm = Nothing
                        End If
                    Case cTransItem.eComoIdentifier.Member
                        If szCardNo.Length = 0 Then
                            Dim objForm As New frmEntry(cUsrTxt.Txt("Enter Member ID"), cMagCardConfig.eNumCardTypes.eCode, 0, False, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.AllowKeyboardEntry), String.Empty)
                            objForm.ShowDialog(m_ObjBaseForm)
                            vbRes = objForm.DialogResult
                            If vbRes = Windows.Forms.DialogResult.OK Then
                                szCardNo = objForm.ReturnString
                                If objForm.SwipeTypeUsed = cKeyboardWedge.ReaderTypes.eKeyboard Then
                                    bManualCardEntry = True
                                End If
                            End If
                            objForm.Dispose()
                            objForm = Nothing
                        End If
                    Case cTransItem.eComoIdentifier.Alias
                        If szCardNo.Length = 0 Then
                            Dim objForm As New frmEntry(cUsrTxt.Txt("Enter Code"), cMagCardConfig.eNumCardTypes.eCode, 0, False, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.AllowKeyboardEntry), String.Empty)
                            objForm.ShowDialog(m_ObjBaseForm)
                            vbRes = objForm.DialogResult
                            If vbRes = Windows.Forms.DialogResult.OK Then
                                szCardNo = objForm.ReturnString
                                If objForm.SwipeTypeUsed = cKeyboardWedge.ReaderTypes.eKeyboard Then
                                    bManualCardEntry = True
                                End If
                            End If
                            objForm.Dispose()
                            objForm = Nothing
                        End If
                    ' Coupon leaves at once with szCardNo unchanged and vbRes OK, so the caller
                    ' must handle the coupon itself.
                    Case cTransItem.eComoIdentifier.Coupon
                        Exit Sub
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the interface settings, sets the subtotal aside if one was done, adds the customer
    ''' through AddPepperCustomer, then for a line that wants notifications on a sale sends an order
    ''' update. A failed update removes the line; a success stores the checksum and, when not
    ''' threaded, the order ID and codes. Rewards, the auto-apply subtotal and the rebuilt subtotal
    ''' follow.
    ''' </summary>
    Private Sub AddPepperCustomerProc(ByRef objTrans As cTransaction, ByVal objJournal As CustomControl.CustomJournal, ByVal eType As cMediaRec.eNumMediaTypes, ByVal szUserID As String, ByVal szCustomerName As String, ByVal dBalance As Double, ByVal lPoints As Long, ByVal szTabID As String, ByVal objThisEcr As cECRRec, ByRef objClerk As cClerkRec, ByRef objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByVal lClerkManagerOverride As Long, ByVal arrRewards() As cTransactionItems.cLoyaltyInfo.cCounterResult, ByVal szPepperOrderID As String, ByVal szPassCode As String, ByVal szPepperLocationID As String, ByVal szPassPhrase As String, ByVal bUnattended As Boolean, ByVal szPhotoBytes As String)
        If objTrans IsNot Nothing Then
            Dim bNotificationsSet As Boolean = False
            '---------------------------------------------------------------------------------------------------
            '   Get the Pepper details for the API
            '---------------------------------------------------------------------------------------------------
            Dim objInterface As cInterfaces.cPepperInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.ePepper)

            ' Notifications count as set up only when all three settings, URL, token and
            ' application ID, are non-empty; the flag is passed to AddPepperCustomer.
            If objInterface.NotificationURL.Length > 0 AndAlso objInterface.NotificationAPIToken.Length > 0 AndAlso objInterface.NotificationApplicationID.Length > 0 Then
                bNotificationsSet = True
            End If

            Dim bDoneSubTotal As Boolean = False
            ' The flag remembers that a subtotal existed before its lines were removed, so it is
            ' prepared again once the customer is added.
            If objTrans.DoneSubTotal = True Then
                bDoneSubTotal = True
                objTrans.RemoveSubTotalLines(gblOptions.szAppPath, cLog.eLogType.None, objJournal, CurrencySymbolFormatted, Nothing, objClerk, objThisEcr, objSalesBroadcast, True, objRearForm, objRearDisplay, objCCTVDevice)
            End If

            Dim objItem As cTransItem = objTrans.AddPepperCustomer(objJournal, CurrencySymbolFormatted, eType, szUserID, szCustomerName, dBalance, lPoints, szTabID, objThisEcr, objClerk, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, lClerkManagerOverride, arrRewards, szPepperOrderID, bNotificationsSet, szPassCode, szPepperLocationID, szPassPhrase, szPhotoBytes, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.ShowPepperPointsBalance))

            If objItem IsNot Nothing Then
                ' Refund transactions never send the order update, even when the line asks for
                ' notifications.
                If objItem.WantNotifications = True AndAlso objTrans.RefundFlags.IsRefund = False Then
                    Dim objAPI As New cPepperRequests(gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.Description, gblOptions.cThisECR.PepperTerminalCode, gblOptions.szAppPath, objInterface.URL, objInterface.ApplicationID, objInterface.APIToken, objInterface.LocationID, objInterface.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)
                    ' The wait cursor spans only the JSON build and the blocking update call, and
                    ' is turned off before any message box.
                    If m_ObjBaseForm IsNot Nothing Then
                        m_ObjBaseForm.SafeShowWaitCursor(True)
                    End If

                    Dim szJSON As String = objTrans.CreateOrderJSON(objItem.OrderID, objItem.UserId, objTrans.TransactionPos, objItem.PepperLineKey, objItem.PepperLocationID, String.Empty, Nothing, True, False, Nothing, 1, cTransaction.eTrackType.eAdded, 0, String.Empty, cKioskOrders.cKioskOrdersRec.eStatusCode.eAccepted, gblOptions.szVersionString, "", Nothing)
                    Dim objResult As cPepperRequests.cUpdatePepperOrderResult = objAPI.UpdatePepperOrder(objInterface.NotificationURL, objInterface.NotificationAPIToken, objInterface.NotificationApplicationID, objItem.OrderID, szJSON, objItem, objThisEcr)

                    If m_ObjBaseForm IsNot Nothing Then
                        m_ObjBaseForm.SafeShowWaitCursor(False)
                    End If

                    ' On failure the newly added customer line is taken off the transaction; the
                    ' error is shown only when attended.
                    If objResult.m_bError = True Then
                        If objResult.m_bError = True Then
                            objTrans.RemoveItem(objJournal, objItem, True, objRearForm)
                            If bUnattended = False Then
                                SafeShowMsgBox(cUsrTxt.Txt("Pepper Error"), objResult.ErrorMessage, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)
                            End If
                        End If
                    Else
                        ' The checksum is stored whether or not the update ran threaded.
                        objItem.LastChecksum = objResult.CheckSum

                        ' A threaded result leaves the order ID, pin and pass phrase unset here.
                        If objResult.m_bThreaded = False Then
                            objItem.OrderID = objResult.OrderID
                            objItem.PassCode = objResult.m_szPinCode
                            objItem.PassPhrase = objResult.m_szPassPhrase

                            ' The journal item fetched by the same Key is updated as well, so the
                            ' values hold even if it is a separate object from objItem.
                            ' FillJournal then refreshes that journal entry.
                            Dim objJrnlItem As cTransItem = objTrans.GetJournalItem(objItem.Key)
                            If objJrnlItem IsNot Nothing Then
                                objJrnlItem.OrderID = objResult.OrderID
                                objJrnlItem.PassCode = objResult.m_szPinCode
                                objJrnlItem.PassPhrase = objResult.m_szPassPhrase
                            End If
                            objTrans.FillJournal(objJournal, True, gblOptions.cThisECR, False, cTransaction.eJournalAddTypes.UpdateJournalItem, m_objRearForm)
                        End If
                    End If
                    objAPI.Dispose()
                End If
                ' The reward count shown in the notification is updated only when attended.
                If bUnattended = False Then
                    Dim objAllowed As cGetAllowedAdjustmentsResult = GetAllowedAdjustments(objTrans, False, FunctionFlags.cLoyaltyRewards.eLoyaltyType.ePepper)
                    SetNotificationQty("REWARD", objAllowed.m_iQty)
                End If

                Dim objKeyEventArgs As New PosLinkKeyEventArgs
                ' Run with fresh key arguments and the eActivate auto-apply method for this
                ' customer's user ID.
                ProcessPepperSubTotal(objJournal, objClerk, objTrans, objKeyEventArgs, objRearForm, bUnattended, objSalesBroadcast, objRearDisplay, objCCTVDevice, objThisEcr, cInterfaces.cPepperInterface.eNumAutoApplyMetods.eActivate, objItem.UserId)

                If bDoneSubTotal = True Then
                    PrepareSubTotal(objJournal, gblOptions.szAppPath, False, objTrans, objClerk, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice, objThisEcr, objKeyEventArgs, bUnattended, False, True, False, cLog.eLogType.None)
                End If
            End If


        End If

    End Sub

    ''' <summary>
    ''' Refuses the customer if any uncorrected PlaytechNeon line already has the same card number.
    ''' Otherwise it builds the display name from title, first and last name and adds the line with
    ''' the given balances and tier. The subtotal is set aside and prepared again as in
    ''' AddPepperCustomerProc. With no transaction, the result is the NoTransaction error.
    ''' </summary>
    Private Function AddPlaytechNeonCustomerProc(ByRef objTrans As cTransaction, ByVal objJournal As CustomControl.CustomJournal, ByVal eType As cMediaRec.eNumMediaTypes, ByVal objThisEcr As cECRRec, ByRef objCurrentClerk As cClerkRec, ByRef objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByVal lClerkManagerOverride As Long, ByVal bUnattended As Boolean, ByVal szPhotoBytes As String, ByVal szCardNo As String, ByVal dCashBalance As Double, ByVal dCompBalance As Double, ByVal dFreeplayBalance As Double, ByVal bHideBalance As Boolean, ByVal dLoyaltyBalance As Double, ByVal iLoyaltyAvailable As Integer, ByVal szMembershipType As String, ByVal iCustomerNo As Integer, ByVal szTierName As String, ByVal szTitle As String, ByVal szFirstName As String, ByVal szMiddleName As String, ByVal szLastName As String) As cEnterLoyaltyDetailsResult

        Dim objLoyResult As New cEnterLoyaltyDetailsResult
        If objTrans IsNot Nothing Then
            '---------------------------------------------------------------------------------------------------
            '   Check that the user hasnt already entered this Playtech Neon customer
            '---------------------------------------------------------------------------------------------------
            Dim aryLoyaltyPlaytechNeon As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.PlaytechNeon)

            If aryLoyaltyPlaytechNeon IsNot Nothing Then
                For Each objCurr As cTransItem In aryLoyaltyPlaytechNeon
                    ' The card numbers are compared as exact strings; the loop goes on after a
                    ' match, but the error set stays the same.
                    If objCurr.CardNoUsed = szCardNo Then
                        objLoyResult.m_bError = True
                        objLoyResult.m_szText = cUsrTxt.Txt("Customer Already Added")
                    End If
                Next
            End If

            '---------------------------------------------------------------------------------------------------
            '   No errors, proceed
            '---------------------------------------------------------------------------------------------------
            If objLoyResult.m_bError = False Then
                Dim objItem As cTransItem
                Dim bDoneSubTotal As Boolean = False
                If objTrans.DoneSubTotal = True Then
                    bDoneSubTotal = True
                    objTrans.RemoveSubTotalLines(gblOptions.szAppPath, cLog.eLogType.None, objJournal, CurrencySymbolFormatted, Nothing, objCurrentClerk, objThisEcr, objSalesBroadcast, True, objRearForm, objRearDisplay, objCCTVDevice)
                End If
                ' The name passed to AddPlayTechNeonCustomer is built only from title, first name
                ' and last name.
                Dim szCardName As String = cUtilities.MakeName(0, szTitle, szFirstName, szLastName)
                '---------------------------------------------------------------------------------------------------
                '   Add Playtech Neon customer to linked transaction 
                '---------------------------------------------------------------------------------------------------
                objItem = objTrans.AddPlayTechNeonCustomer(objJournal, CurrencySymbolFormatted, eType, szCardName, objThisEcr, objCurrentClerk, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, lClerkManagerOverride, szPhotoBytes, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.ShowPepperPointsBalance), szCardNo, dCashBalance, dCompBalance, dFreeplayBalance, bHideBalance, dLoyaltyBalance, iLoyaltyAvailable, szMembershipType, iCustomerNo, szTierName)
                If objItem IsNot Nothing Then
                    '---------------------------------------------------------------------------------------------------
                    '   Sub Total
                    '---------------------------------------------------------------------------------------------------
                    Dim objKeyEventArgs As New PosLinkKeyEventArgs

                    ' The subtotal is prepared again only when one existed before and a line was
                    ' actually added.
                    If bDoneSubTotal = True Then
                        PrepareSubTotal(objJournal, gblOptions.szAppPath, False, objTrans, objCurrentClerk, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice, objThisEcr, objKeyEventArgs, bUnattended, False, True, False, cLog.eLogType.None)
                    End If
                End If
            End If
        Else
            objLoyResult.m_bError = True
            objLoyResult.m_szText = cUsrTxt.NoTransaction
        End If
        Return objLoyResult
    End Function
    ''' <summary>
    ''' Only one Pepper line is allowed per transaction. When none exists, ListCheckedinGuests looks
    ''' up the card number and returns a result through the ByRef argument. With no error and a tab
    ''' present, AddPepperCustomerProc adds the customer, with empty pass code and pass phrase.
    ''' </summary>
    Private Function EnterPepperManualCheckinLoyaltyDetails(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByVal szCardNo As String, ByVal lOffLineSchemeNo As Long, ByVal bAlwaysShowConfirm As Boolean, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen, ByVal bShowDialog As Boolean, ByVal bUnattended As Boolean, ByRef objGetCheckedInCustomer As cListCheckedinGuestsResult, ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast) As cEnterLoyaltyDetailsResult
        ' ---------------------------------------------------------------------------------------------------
        '   Description :   The user enters a Pepper card, system checks it and allows it to be added
        '
        '------------------------------------------------------
        Dim objLoyResult As New cEnterLoyaltyDetailsResult
        objLoyResult.m_szText = String.Empty
        objLoyResult.m_bError = False
        ' The card number is copied into the result on every path, success or failure.
        objLoyResult.m_szCardNo = szCardNo

        Dim objPepperTransItem As cTransItem = Nothing
        If objTrans IsNot Nothing Then
            objPepperTransItem = objTrans.GetLineItem(cTransItem.eLineTypes.Pepper)
        End If
        ' The same-card check is broader than in card entry: any existing Pepper line, whatever
        ' its card, blocks a second one.
        If objPepperTransItem Is Nothing Then
            '---------------------------------------------------------------------------------------------------
            '   Need to ask the API for the Tab ID
            '   Get a table of the customers checked in
            '---------------------------------------------------------------------------------------------------
            objGetCheckedInCustomer = ListCheckedinGuests(0, cMediaRec.eNumMediaTypes.ePepperManualCheckin, objCurrentClerk, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, szCardNo, False)
            ' A result of Nothing, or a tab of Nothing, returns no error and adds nothing.
            If objGetCheckedInCustomer IsNot Nothing Then
                If objGetCheckedInCustomer.m_bError = False Then
                    '---------------------------------------------------------------------------------------------------
                    '   OK, call the sub that populates the details for normal checkin
                    '   if objGetCheckedInCustomer.m_objPepperTab Is Nothing then the thing is GONE, abort
                    '---------------------------------------------------------------------------------------------------
                    If objGetCheckedInCustomer.m_objPepperTab IsNot Nothing Then
                        ' The clerk override from the key arguments becomes the manager override
                        ' for the added line.
                        AddPepperCustomerProc(objTrans, objJournal, cMediaRec.eNumMediaTypes.ePepperManualCheckin, objGetCheckedInCustomer.m_objPepperTab.UserId, objGetCheckedInCustomer.m_objPepperTab.FullName,
                                              objGetCheckedInCustomer.m_dBalance, objGetCheckedInCustomer.m_lPoints, objGetCheckedInCustomer.m_objPepperTab.m_szid, gblOptions.cThisECR,
                                              objCurrentClerk,
                                              objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride,
                                              objGetCheckedInCustomer.m_objPepperTab.m_arrRewards, objGetCheckedInCustomer.m_szOrderID, String.Empty, objGetCheckedInCustomer.m_szLocationID, String.Empty, bUnattended,
                                              objGetCheckedInCustomer.m_objPepperTab.PhotoBase64)

                    End If

                Else
                    objLoyResult.m_szText = objGetCheckedInCustomer.m_szError
                    objLoyResult.m_bError = True
                    objLoyResult.m_szMsgBoxTitleText = cUsrTxt.Txt("Pepper Error")
                End If
            End If
        Else
            objLoyResult.m_bError = True
            ' The message names the already linked customer by that line's description.
            objLoyResult.m_szText = cUsrTxt.Txt("Already Linked To Checked In Customer #1", New String() {objPepperTransItem.Description})
        End If

        Return objLoyResult
    End Function
    ''' <summary>
    ''' A scanned ticket goes to ProcessGenericPickTicket, and only True is returned from that path.
    ''' When the ticket is not found, the function ends without a Return, so the caller receives
    ''' Nothing rather than False. Manual entry goes to ProcessEnteredMobilePickTicket.
    ''' </summary>
    Private Function ProcessMobilePickTicket(ByVal szMobilePayment As String, ByVal bCheckOnly As Boolean, ByVal bUnattended As Boolean, ByRef clsClerk As cClerkRec, ByRef lClerkID As Long, ByRef lBarrelAuthID As Long, ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef iFuncCode As Integer, ByRef objRearForm As CustomControl.frmRearScreen, ByRef objRearDisplay As cRearDisplay, ByVal objCCTVDevice As cCCTVDevice, ByRef bPreAuthLoadCheck As Boolean, ByVal bWantSubTotal As Boolean, ByVal bEnter As Boolean, ByVal objSalesBroadcast As cSalesBroadcast, ByRef objECR As cECRRec, ByVal bManualMobilePayment As Boolean) As Object

        ' ---------------------------------------------------------------------------------------------------
        '   Description :   Checks a Pick Ticket from Mobile ordering app - and adds the order
        '                   for redemption
        '
        '   Date        :   Dec 2015
        ' ---------------------------------------------------------------------------------------------------
        ' ---------------------------------------------------------------------------------------------------
        '   Attempt to process it first
        ' ---------------------------------------------------------------------------------------------------

        If bManualMobilePayment = False Then
            ' The media type MobilePayment is passed so that the lookup logs this ticket as a
            ' mobile payment.
            Dim bRet As Object = ProcessGenericPickTicket(szMobilePayment, bCheckOnly, bUnattended, clsClerk, lClerkID, lBarrelAuthID, objJournal, objTrans, objKeyEventArgs, iFuncCode, objRearForm, objRearDisplay, objCCTVDevice, bPreAuthLoadCheck, bWantSubTotal, bEnter, objSalesBroadcast, objECR, cSalesBroadcast.eNumMediaTypes.MobilePayment)
            ' With Option Strict Off, the Object result is compared with True by late binding.
            If bRet = True Then
                Return bRet
            End If
        Else
            'manual entry via going into total loyalty first
            iFuncCode = 0
            ' iFuncCode is ByRef, so the caller sees it set to 0 before the manual entry path
            ' runs.
            Return ProcessEnteredMobilePickTicket(Nothing, szMobilePayment, bCheckOnly, bUnattended, clsClerk, lClerkID, lBarrelAuthID, objJournal, objTrans, objKeyEventArgs, iFuncCode, objRearForm, objRearDisplay, objCCTVDevice, bPreAuthLoadCheck, bWantSubTotal, bEnter, objSalesBroadcast, objECR)
        End If



    End Function

#End Region



    ''' <summary>
    ''' Checks a pick ticket from an ordering app: the ticket's code is looked up as the order ID
    ''' of an order held in tracking, as GetOrders finds app orders. True when the order is there
    ''' and free; otherwise False, with the reason shown when attended and not only checking.
    ''' Nothing is opened or changed here.
    ''' </summary>
    Private Function ProcessGenericPickTicket(ByVal szTicket As String, ByVal bCheckOnly As Boolean, ByVal bUnattended As Boolean, ByRef clsClerk As cClerkRec, ByRef lClerkID As Long,
                                              ByRef lBarrelAuthID As Long, ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                              ByRef iFuncCode As Integer, ByRef objRearForm As CustomControl.frmRearScreen, ByRef objRearDisplay As cRearDisplay, ByVal objCCTVDevice As cCCTVDevice,
                                              ByRef bPreAuthLoadCheck As Boolean, ByVal bWantSubTotal As Boolean, ByVal bEnter As Boolean, ByVal objSalesBroadcast As cSalesBroadcast,
                                              ByRef objECR As cECRRec, ByVal eMediaType As cSalesBroadcast.eNumMediaTypes) As Object
        ' An empty or missing ticket returns False without any lookup, log entry or message.
        If szTicket Is Nothing OrElse szTicket.Length = 0 Then Return False
        ' A training clerk makes the order lookup run as training; without a clerk it runs as
        ' live.
        Dim bTraining As Boolean = clsClerk IsNot Nothing AndAlso clsClerk.TrainingClerk
        Dim objOrders As cGetPepperOrdersResult = GetOrders(szTicket, cTransItem.eLineTypes.eKioskItem, bTraining)
        ' Found means the lookup reported no error and returned at least one order; either
        ' condition alone is not enough.
        Dim bFound As Boolean = objOrders.m_bError = False AndAlso objOrders.m_arrFoundOrders.Count > 0
        ' Every lookup is logged with its outcome, including check-only and unattended calls.
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.PepperOrdering, "Pick Ticket " & szTicket & " Found: " & CStr(bFound) & " Media: " & CStr(eMediaType))
        If Not bFound AndAlso Not bCheckOnly AndAlso Not bUnattended Then
            Dim szError As String = objOrders.m_szError
            ' The lookup's own error text is preferred; "Order Not Found" is used only when that
            ' text is empty.
            If szError Is Nothing OrElse szError.Length = 0 Then szError = cUsrTxt.Txt("Order Not Found")
            SafeShowMsgBox(cUsrTxt.Txt("Pick Ticket"), szError, 30, cUsrTxt.Txt("OK"))
        End If
        ' The Boolean is returned boxed as Object, and none of the ByRef arguments is changed
        ' here.
        Return bFound
    End Function

    ''' <summary>
    ''' A pick ticket entered by hand: asked for when none is given (attended only) and then
    ''' checked as ProcessGenericPickTicket checks a scanned one.
    ''' </summary>
    Private Function ProcessEnteredMobilePickTicket(ByVal objOrder As Object, ByVal szTicket As String, ByVal bCheckOnly As Boolean, ByVal bUnattended As Boolean, ByRef clsClerk As cClerkRec,
                                                    ByRef lClerkID As Long, ByRef lBarrelAuthID As Long, ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction,
                                                    ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef iFuncCode As Integer, ByRef objRearForm As CustomControl.frmRearScreen,
                                                    ByRef objRearDisplay As cRearDisplay, ByVal objCCTVDevice As cCCTVDevice, ByRef bPreAuthLoadCheck As Boolean, ByVal bWantSubTotal As Boolean,
                                                    ByVal bEnter As Boolean, ByVal objSalesBroadcast As cSalesBroadcast, ByRef objECR As cECRRec) As Object
        ' Nothing is turned into an empty string so the Length test can run.
        If szTicket Is Nothing Then szTicket = String.Empty
        If szTicket.Length = 0 Then
            ' Unattended, there is no one to ask, so a missing ticket returns False.
            If bUnattended Then Return False
            ' The entry form uses no card type and does not allow keyboard entry.
            Dim objEntry As New frmEntry(cUsrTxt.Txt("Enter Pick Ticket"), cMagCardConfig.eNumCardTypes.eNone, 0, False, False, String.Empty)
            objEntry.ShowDialog(m_ObjBaseForm)
            ' The entry is trimmed, so a blank or spaces-only ticket, like a cancelled one,
            ' returns False.
            If objEntry.DialogResult = DialogResult.OK Then szTicket = Trim(objEntry.ReturnString)
            objEntry.Dispose()
            If szTicket.Length = 0 Then Return False
        End If
        ' The ticket is always looked up with the MobilePayment media type, the same as the
        ' scanned path.
        Return ProcessGenericPickTicket(szTicket, bCheckOnly, bUnattended, clsClerk, lClerkID, lBarrelAuthID, objJournal, objTrans, objKeyEventArgs, iFuncCode, objRearForm, objRearDisplay,
                                        objCCTVDevice, bPreAuthLoadCheck, bWantSubTotal, bEnter, objSalesBroadcast, objECR, cSalesBroadcast.eNumMediaTypes.MobilePayment)
    End Function
End Class
