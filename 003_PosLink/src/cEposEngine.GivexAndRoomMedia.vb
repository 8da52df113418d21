' Tenders part of a sale to Givex gift or loyalty cards, to stock-link gift cards and to hotel
' rooms, and registers new stock-link loyalty cards. Each tender handler returns a result object
' whose return code is set to error by the first failed check, and later steps run only while that
' code is still OK. InitGiveEx must succeed before any Givex request, because it builds or
' reconfigures the shared m_objGivexServ connection that the prompting and redemption code reads
' from. Room tenders go through PostToRoom, and the details of a room already on the transaction
' are reused by GetRoomDetails instead of being entered again.
Imports EposDatabase

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Prepares the shared Givex service from the configured Givex interface record and returns
    ''' ResultOK, or ResultError with a user message for the first missing setting, checked in this
    ''' order: interface, UserID, Password, then at least one URL. It is safe to call before every
    ''' Givex operation, because the service object is created only once and is then reconfigured in
    ''' full on each call.
    ''' </summary>
    Private Function InitGiveEx() As KEYRETURN_STRUCT
        Dim sReturn As New KEYRETURN_STRUCT
        sReturn.szText = String.Empty
        sReturn.iRetCode = eNumRetCode.ResultOK

        Dim objRec As New cInterfaces
        ' The cast to cGivexInterface is done by assignment, so objIface is Nothing when no Givex
        ' interface is configured, and that case is reported at the final Else.
        Dim objIface As cInterfaces.cGivexInterface = objRec.GetInterFace(cInterfaces.eInterfaceType.eGivex)

        If objIface IsNot Nothing Then

            If objIface.UserID.Length > 0 Then
                If objIface.Password.Length > 0 Then

                    ' The constructor runs only on the first successful call. The property
                    ' assignments below repeat its arguments so that later calls pick up changed
                    ' settings without rebuilding the object.
                    If m_objGivexServ Is Nothing Then m_objGivexServ = New cGivexComms(objIface.UserID, objIface.Password, cGivexComms.eLanguage.English, objIface.GiftCardDescription, objIface.LoyaltyDescription, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eEposIgnoreSSLErrors), gblOptions.szAppPath, gblOptions.szVersionString)
                    m_objGivexServ.IgnoreSSLErrors = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eEposIgnoreSSLErrors)
                    m_objGivexServ.AppPath = gblOptions.szAppPath
                    m_objGivexServ.LocationCode = cGlobalOptions.GetOption.LocationCode

                    m_objGivexServ.CompanyCode = cGlobalOptions.GetOption.CompanyCode
                    m_objGivexServ.UserID = objIface.UserID
                    m_objGivexServ.Password = objIface.Password
                    ' Connections are cleared before the URLs are added again, so repeated calls
                    ' leave at most two addresses rather than adding new ones each time.
                    m_objGivexServ.ClearConnections()
                    m_objGivexServ.CommsType = objIface.CommsMode
                    m_objGivexServ.GivexGiftCardDescription = objIface.GiftCardDescription
                    m_objGivexServ.LoyaltyCardDescription = objIface.LoyaltyDescription
                    m_objGivexServ.GivexAlphaNumeric = objIface.Flag1(cInterfaces.cGivexInterface.eNumGivexFlags.eAlphaNumericNumbers)

                    If objIface.URL1.Length > 0 Then
                        ' The same TimeOut value is passed for both timeout arguments of the
                        ' address.
                        m_objGivexServ.AddConnection(New cGivexComms.cGivexAddress(objIface.URL1, CInt(objIface.Port1), objIface.TimeOut, objIface.TimeOut))
                    End If
                    If objIface.URL2.Length > 0 Then
                        m_objGivexServ.AddConnection(New cGivexComms.cGivexAddress(objIface.URL2, CInt(objIface.Port2), objIface.TimeOut, objIface.TimeOut))
                    End If
                    ' A count of zero means both URL1 and URL2 are empty. The credentials are
                    ' still applied, but the caller gets an error and should not make requests.
                    If m_objGivexServ.Connections = 0 Then
                        sReturn.iRetCode = eNumRetCode.ResultError
                        sReturn.szText = cUsrTxt.Txt("No Valid Connection Details")
                    End If
                Else
                    sReturn.iRetCode = eNumRetCode.ResultError
                    sReturn.szText = cUsrTxt.Txt("No Password Configured")
                End If
            Else
                sReturn.iRetCode = eNumRetCode.ResultError
                sReturn.szText = cUsrTxt.Txt("No UserID Configured")
            End If
        Else
            sReturn.iRetCode = eNumRetCode.ResultError
            sReturn.szText = cUsrTxt.Txt("No Givex Interface Configured")
        End If
        Return sReturn

    End Function

    ''' <summary>
    ''' Registers a newly sold stock-link loyalty card item with the loyalty web service and prints
    ''' its sign-up messages and activation code on the receipt footer. Nothing is done when the
    ''' item already carries an OnLineCode, so an item that has already been activated is not
    ''' registered again.
    ''' </summary>
    Private Function HandleNewStockLinkLoyaltyCard(ByVal objThisEcr As cECRRec, ByRef objTrans As cTransaction, ByRef objItem As cTransItem, ByRef objCurrentClerk As cClerkRec) As KEYRETURN_STRUCT
        Dim sReturn As New KEYRETURN_STRUCT
        sReturn.szText = String.Empty
        sReturn.iRetCode = eNumRetCode.ResultOK

        If objItem.OnLineCode.Length = 0 Then

            Dim objLoyalty As New cPosLinkLoyaltyRequests(objThisEcr, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)

            ' The sale is registered against the current clerk, the card and scheme numbers from
            ' the item, the item's total value and the ECR's business date, which is split into
            ' day, month and year.
            Dim objDetails As SoapApis.Loyalty.CardRec = objLoyalty.AddNewCard(objCurrentClerk.ClerkID, -1, objItem.CardNoUsed, objItem.TotalValue, objItem.SchemeNoUsed, String.Empty, objThisEcr.BusinessDate.Day, objThisEcr.BusinessDate.Month, objThisEcr.BusinessDate.Year)
            ' Any error text from the service fails the whole call and becomes the user message.
            ' No footer lines are added in that case.
            If objDetails.m_szErrorText.Length > 0 Then
                sReturn.iRetCode = eNumRetCode.ResultError
                sReturn.szText = objDetails.m_szErrorText
            Else
                Dim fIsCombined As Boolean = False

                If objDetails.m_SchemeDetails IsNot Nothing Then
                    Dim bFlag1 As Boolean = False
                    Dim bFlag2 As Boolean = False
                    Dim bFlag3 As Boolean = False
                    Dim bFlag4 As Boolean = False
                    Dim bFlag5 As Boolean = False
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
                    ' Only the sixth flag of the scheme's m_lFlags1 is used here (fIsCombined).
                    ' The other flags are unpacked only to fill the call's argument list.
                    cRecordset.ConvertDecimalToFlag(objDetails.m_SchemeDetails.m_lFlags1, bFlag1, bFlag2, bFlag3, bFlag4, bFlag5, fIsCombined, bFlag7, bFlag8, bFlag9, bFlag10, bFlag11, bFlag12, bFlag13, bFlag14, bFlag15, bFlag16)
                End If
                ' For a combined scheme the activation code is not stored on the item, so the
                ' activation code footer line below is also skipped, unless the item already held
                ' a code.
                If fIsCombined = False AndAlso objDetails.m_szActivationCode IsNot Nothing Then
                    objItem.OnLineCode = objDetails.m_szActivationCode
                End If
                If objDetails.m_arrSignUpMessage IsNot Nothing Then
                    For Each szMessage As String In objDetails.m_arrSignUpMessage
                        ' Null and empty sign-up message entries are skipped so that blank footer
                        ' lines are not printed.
                        If szMessage IsNot Nothing AndAlso szMessage.Length > 0 Then
                            Call objTrans.AddExtraFooterDetails(szMessage, False, False, False)
                        End If
                    Next
                End If
                If objItem.OnLineCode.Length > 0 Then
                    Call objTrans.AddExtraFooterDetails(cUsrTxt.Txt("Activation Code") & ": " & objItem.OnLineCode, True, False, False)
                End If

            End If

            ' The loyalty request object is disposed on both the success path and the error path.
            objLoyalty.Dispose()
            objLoyalty = Nothing

        End If
        Return sReturn
    End Function

    ''' <summary>
    ''' Returns the room details for a room tender. When the transaction already has a room line
    ''' item, its stored values are copied into a new result, and no room lookup is made through
    ''' EnterRoom. Otherwise EnterRoom runs with the given room number, clerk, value and payment
    ''' method.
    ''' </summary>
    Private Function GetRoomDetails(ByRef objTrans As cTransaction, ByVal szRoomNo As String, ByRef objCurrentClerk As cClerkRec, ByVal dValueToPost As Decimal, ByVal objThisEcr As cECRRec, ByVal szPaymentMethod As String) As cEnterRoomResult
        Dim objRoomRec As cTransItem = objTrans.GetLineItem(cTransItem.eLineTypes.eRooms)
        Dim objResult As cEnterRoomResult
        If objRoomRec Is Nothing Then
            objResult = EnterRoom(szRoomNo, objCurrentClerk, dValueToPost, objThisEcr, szPaymentMethod)
        Else
            objResult = New cEnterRoomResult
            objResult.m_bError = False
            objResult.m_szError = String.Empty
            objResult.RoomNo = objRoomRec.RoomNo
            objResult.m_szGuestName = objRoomRec.RoomDescription
            objResult.SiteID = objRoomRec.RoomsSiteID
            objResult.m_iPersonID = objRoomRec.RoomsPersonID
            objResult.m_szBookingRef = objRoomRec.BookingRef
            objResult.m_iEventModuleID = objRoomRec.RoomsEventModuleID
            objResult.AreaID = objRoomRec.RoomsAreaID
            objResult.m_szFolioID = objRoomRec.RoomFolioID
            objResult.m_dOpeningBalance = objRoomRec.OpeningBalance
            objResult.m_iRoomsExtraPrinter = objRoomRec.RoomsExtraPrinter
            objResult.m_dCreditLimit = objRoomRec.CreditLimit
            objResult.m_lHotelID = objRoomRec.HotelID
            objResult.m_lReservationID = objRoomRec.ReservationID
            objResult.m_iProfileID = objRoomRec.ProfileID
            ' Generic line item slots hold room data: StringData1 holds the inquiry information,
            ' IntData1 holds the request type, and StringData2 holds the surname. Any code that
            ' writes the room line must keep this mapping.
            objResult.m_szInquiryInformation = objRoomRec.StringData1
            objResult.m_iRequestType = objRoomRec.IntData1
            objResult.m_szSurname = objRoomRec.StringData2
            objResult.m_lRoomsSiteIdOffset = objRoomRec.RoomSiteIdOffset
            Dim objSites As New cRoomSiteIdsDetail
            ' The site configuration is looked up from cache by the stored offset. If it is
            ' missing, the result is marked as an error even though every other field was filled.
            objResult.m_objRoomSiteDetailsRec = objSites.FindCache(objRoomRec.RoomSiteIdOffset)
            If objResult.m_objRoomSiteDetailsRec Is Nothing Then
                objResult.m_bError = True
                objResult.m_szError = "Failed To Find Room Site Configuration"
            End If
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' Tenders a value to a hotel room. The tender is refused in training mode, in engineer mode,
    ''' or when the transaction already holds a room settlement line. Otherwise the value is capped
    ''' at the amount still to pay and posted through PostToRoom, and the posting's details are
    ''' copied into the media result.
    ''' </summary>
    Private Function HandleRoomMedia(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByVal dValue As Double, _
                                    ByVal objMediaRec As cMediaRec, ByVal szSwipeNo As String,
                                    ByRef objCurrentClerk As cClerkRec,
                                        ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                        ByRef objRearDisplay As cRearDisplay,
                                        ByRef objCCTVDevice As cCCTVDevice,
                                        ByVal objSalesBroadcast As cSalesBroadcast,
                                         ByVal objThisEcr As cECRRec, ByVal bUnattended As Boolean) As cMediaCardResult
        Dim sReturn As New cMediaCardResult
        sReturn.m_szText = String.Empty
        sReturn.m_iRetCode = eNumRetCode.ResultOK
        sReturn.m_szCardRedeemedOn = String.Empty
        sReturn.m_dValue = dValue
        sReturn.m_szJournalText = String.Empty
        sReturn.m_szAuthCode = String.Empty

        If objTrans IsNot Nothing Then
            ' Training is checked before engineer mode. When both are set, only the training
            ' message is returned.
            If objTrans.TrainingTrack = True Then
                sReturn.m_iRetCode = eNumRetCode.ResultError
                sReturn.m_szText = cUsrTxt.NotAllowedInTrainingMode

            ElseIf objTrans.EngineerTrack = True Then
                sReturn.m_iRetCode = eNumRetCode.ResultError
                sReturn.m_szText = cUsrTxt.Txt("Not Allowed In Engineer")
            End If

            If sReturn.m_iRetCode = eNumRetCode.ResultOK Then
                Dim objITem As cTransItem = objTrans.GetLineItem(cTransItem.eLineTypes.eRoomSettlement)
                If objITem IsNot Nothing Then
                    sReturn.m_iRetCode = eNumRetCode.ResultError
                    sReturn.m_szText = cUsrTxt.Txt("Media Not Allowed When Settling Room")
                End If
            End If

            If sReturn.m_iRetCode = eNumRetCode.ResultOK Then
                ' The amount still to pay is rounded to 2 decimal places, and it becomes the most
                ' that can be posted.
                Dim dTotalToPay As Double = Math.Round(objTrans.TotalToPay, 2)
                Dim dCheckthisValue As Double = sReturn.m_dValue
                Dim dCheckAgainst As Double = dTotalToPay
                ' For refunds both numbers are negative, so both are negated before comparing. For
                ' example, a refund tender of -25.00 against -20.00 to pay compares 25 > 20, and
                ' the value is capped to -20.00. In a sale, 15.00 tendered against 12.50 to pay is
                ' capped to 12.50.
                If objTrans.RefundFlags.IsRefund = True Then
                    dCheckthisValue *= -1
                    dCheckAgainst *= -1
                End If

                If dCheckthisValue > dCheckAgainst Then
                    sReturn.m_dValue = dTotalToPay
                End If

                ' PostToRoom receives the capped value as a Decimal along with the swipe number.
                ' It may prompt for or look up the room itself, so the room number reported back
                ' comes from its result rather than from the caller.
                Dim resultsHtl As cPostToRoomResult = PostToRoom(CDec(sReturn.m_dValue), objMediaRec, objTrans, objCurrentClerk,
                                                         objKeyEventArgs, objRearDisplay, objCCTVDevice, objSalesBroadcast, objThisEcr, bUnattended, szSwipeNo)
                If resultsHtl.m_bError = False Then
                    Dim dValueToPost As Double = sReturn.m_dValue
                    dValueToPost = Convert.ToDouble(resultsHtl.m_dTotalPosted)

                    ' The room's opening balance is reported as the card balance, and the room
                    ' number is used both as the redeemed-on value and as the reference.
                    sReturn.m_dCardBalance = resultsHtl.m_dOpeningBalance
                    sReturn.m_szCardRedeemedOn = resultsHtl.m_szRoomNo
                    sReturn.m_szGuestName = resultsHtl.m_szGuestName
                    sReturn.m_iRoomExtraPrinter = resultsHtl.m_iRoomsExtraPrinter
                    sReturn.m_szReference = resultsHtl.m_szRoomNo
                    sReturn.m_szTransRef = resultsHtl.m_szRef
                    sReturn.m_lRoomsSiteIdOffset = resultsHtl.m_lRoomsSiteIdOffset
                Else
                    sReturn.m_iRetCode = eNumRetCode.ResultError
                    sReturn.m_szText = resultsHtl.m_szError
                    ' The posting's message box title is passed through so that the caller can
                    ' show the room error under its own heading.
                    sReturn.m_szMsgBoxTitleText = resultsHtl.m_szMsgBoxTitleText
                End If
            End If
        Else
            sReturn.m_iRetCode = eNumRetCode.ResultError
            sReturn.m_szText = cUsrTxt.NoTransaction
        End If

        Return sReturn

    End Function

    ''' <summary>
    ''' Gets a Givex card number from the operator and sets bAbort when the operator cancels or
    ''' confirms an empty entry. Unattended use returns an error at once. Configuration errors also
    ''' return an error, and in both of these cases bAbort stays False.
    ''' </summary>
    Private Function PromptForGivexNumber(ByRef bAbort As Boolean, bGiftCard As Boolean, bUnattended As Boolean, bAlphaEntry As Boolean) As cGetCardTypeResult
        Dim objReturn As New cGetCardTypeResult
        objReturn.m_szError = String.Empty
        objReturn.m_szCardNo = String.Empty
        bAbort = False
        If bUnattended = False Then
            Dim szPromptText As String = String.Empty
            ' InitGiveEx must run first, because the gift card description and the alphanumeric
            ' flag below are read from the service object that it sets up.
            Dim sReturn As KEYRETURN_STRUCT = InitGiveEx()
            If sReturn.iRetCode <> eNumRetCode.ResultOK Then
                objReturn.m_bError = True
                objReturn.m_szError = sReturn.szText
            Else

                If bGiftCard Then
                    szPromptText = cUsrTxt.Txt("Swipe #1", m_objGivexServ.GivexGiftCardDescription)
                    ' When card numbers may contain letters, the alphanumeric entry form is used,
                    ' and spaces are stripped from the returned number. Otherwise the numeric
                    ' entry form is used.
                    If m_objGivexServ.GivexAlphaNumeric Then
                        Dim objAlpha As New frmAlphaEntry(szPromptText, cMagCardConfig.eNumCardTypes.eGivexGiftCardNumber, 0, False, False, True, False)
                        objAlpha.ShowDialog(m_ObjBaseForm)
                        If objAlpha.DialogResult = Windows.Forms.DialogResult.OK Then
                            objReturn.m_szCardNo = objAlpha.ReturnString
                            If objReturn.m_szCardNo.Length = 0 Then
                                bAbort = True
                            Else
                                cUtilities.RemoveSpaces(objReturn.m_szCardNo)
                            End If
                        Else
                            bAbort = True
                        End If
                        objAlpha.Dispose()
                        objAlpha = Nothing
                    Else
                        Dim objEntry As New frmEntry(szPromptText, cMagCardConfig.eNumCardTypes.eGivexGiftCardNumber, 0, False, False, String.Empty)
                        objEntry.ShowDialog(m_ObjBaseForm)
                        If objEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                            objReturn.m_szCardNo = objEntry.ReturnString
                            If objReturn.m_szCardNo.Length = 0 Then
                                bAbort = True
                            End If
                        Else
                            bAbort = True
                        End If
                        objEntry.Dispose()
                        objEntry = Nothing
                    End If
                Else
                    ' Loyalty cards go through GetLoyaltyCardNo, and the caller's bAlphaEntry
                    ' decides the entry mode there, not the service's GivexAlphaNumeric flag. An
                    ' empty number counts as an abort.
                    Dim szResult As GetLoyaltyCardNoResult = GetLoyaltyCardNo(cUsrTxt.Txt("Swipe #1", "Loyalty Card"), bAlphaEntry, cMagCardConfig.eNumCardTypes.eGivexLoyaltyCardNumber)
                    objReturn.m_szCardNo = szResult.m_szCardNo
                    If objReturn.m_szCardNo.Length = 0 Then
                        bAbort = True
                    Else
                        cUtilities.RemoveSpaces(objReturn.m_szCardNo)
                    End If
                End If
            End If
        Else
            objReturn.m_bError = True
            objReturn.m_szError = "Not Allowed Unattended"
        End If
        Return objReturn
    End Function

    ''' <summary>
    ''' Redeems a Givex gift card or loyalty card against the transaction. Both cases need a live
    ''' transaction that is not in training mode and a working Givex configuration. When no card
    ''' number is passed, one is obtained first: a gift card number is prompted for, and a loyalty
    ''' card number is taken from the transaction's loyalty lines or else entered through
    ''' EnterGivexLoyaltyDetails. Gift cards are debited by a forced redemption of the tender value.
    ''' Loyalty cards are debited in whole points, and the result is recorded back on the matching
    ''' loyalty line.
    ''' </summary>
    Private Function HandleGivexMedia(ByVal objThisEcr As cECRRec,
                                    ByRef objJournal As CustomControl.CustomJournal,
                                    ByRef objTrans As cTransaction,
                                    ByVal szCardNo As String,
                                    ByVal dValue As Double,
                                    ByVal eMediaType As cMediaRec.eNumMediaTypes,
                                    ByRef objCurrentClerk As cClerkRec,
                                        ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                        ByRef objRearform As CustomControl.frmRearScreen,
                                        ByRef objRearDisplay As cRearDisplay,
                                        ByRef objCCTVDevice As cCCTVDevice,
                                        ByRef objSalesBroadcast As cSalesBroadcast,
                                                           bUnattended As Boolean) As cMediaCardResult
        Dim sReturn As New cMediaCardResult
        sReturn.m_szText = String.Empty
        sReturn.m_iRetCode = eNumRetCode.ResultOK
        sReturn.m_szCardRedeemedOn = String.Empty
        sReturn.m_dValue = dValue
        sReturn.m_szJournalText = String.Empty

        If objTrans IsNot Nothing Then
            If objTrans.TrainingTrack = False Then
                ' Configuration errors pass through both the message text and the message box
                ' title.
                Dim sRet As KEYRETURN_STRUCT = InitGiveEx()
                If sRet.iRetCode <> eNumRetCode.ResultOK Then
                    sReturn.m_iRetCode = eNumRetCode.ResultError
                    sReturn.m_szText = sRet.szText
                    sReturn.m_szMsgBoxTitleText = sRet.szMsgBoxTitleText
                Else
                    Dim bGivexAbort As Boolean = False
                    ' The card number is looked up only for gift card and loyalty card media
                    ' types. Any other media type with an empty number ends at the card-number
                    ' length check below.
                    If szCardNo = String.Empty Then
                        Select Case eMediaType
                            Case cMediaRec.eNumMediaTypes.eGiftCard
                                ' PromptForGivexNumber runs InitGiveEx again, so the service is
                                ' reconfigured a second time before the prompt appears.
                                Dim resultGetCard As cGetCardTypeResult = PromptForGivexNumber(bGivexAbort, True, bUnattended, False)
                                If resultGetCard.m_bError = False Then
                                    szCardNo = resultGetCard.m_szCardNo
                                Else
                                    sReturn.m_iRetCode = eNumRetCode.ResultError
                                    sReturn.m_szText = resultGetCard.m_szError
                                End If
                            Case cMediaRec.eNumMediaTypes.eLoyaltyCard
                                Dim szLoyalCardNo As String = String.Empty
                                Dim arrLines As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.eLoyaltyItem)

                                If arrLines.Count > 0 Then
                                    Dim objItem As cTransItem
                                    ' When several uncorrected loyalty lines exist, the card
                                    ' number from the last line in the list is used.
                                    For Each objItem In arrLines
                                        szLoyalCardNo = objItem.CardNoUsed
                                    Next
                                End If

                                If szLoyalCardNo.Length > 0 Then
                                    szCardNo = szLoyalCardNo
                                Else
                                    Dim objResult As cEnterLoyaltyDetailsResult = EnterGivexLoyaltyDetails(objJournal, objTrans, szCardNo, 0, False, objCurrentClerk,
                                 objKeyEventArgs, objRearform, objRearDisplay, objCCTVDevice, objSalesBroadcast, bUnattended)
                                    If objResult.m_bError = False Then
                                        szCardNo = objResult.m_objLoyDetails.CardNo
                                    Else
                                        sReturn.m_iRetCode = eNumRetCode.ResultError
                                        sReturn.m_szText = objResult.m_szText
                                        sReturn.m_szMsgBoxTitleText = objResult.m_szMsgBoxTitleText
                                    End If
                                End If
                        End Select
                    End If
                    If bGivexAbort = False Then

                        ' An empty card number here fails with ResultError. Any text already set,
                        ' such as a prompt error, is kept. When the operator aborted, the outer
                        ' Else fails without adding text.
                        If szCardNo.Length > 0 Then

                            Dim objRespnse As cGivexComms.cMakeRequestResult
                            Select Case eMediaType
                                Case cMediaRec.eNumMediaTypes.eGiftCard
                                    Dim objRequest As New cGivexComms.cForcedRedemptionRequest

                                    objRequest.CardNo = szCardNo
                                    objRequest.Amount = sReturn.m_dValue
                                    ' MakeRequest fills in the reply fields of the request object,
                                    ' which is why the balance, reply data and reference are read
                                    ' from objRequest rather than from objRespnse.
                                    objRespnse = m_objGivexServ.MakeRequest(objRequest)
                                    If objRespnse.m_bError = True Then
                                        sReturn.m_iRetCode = eNumRetCode.ResultError
                                        sReturn.m_szText = objRespnse.m_szError
                                        ' The card number is masked before it goes into the error
                                        ' title, so the full number is never shown on screen.
                                        sReturn.m_szMsgBoxTitleText = cUsrTxt.Txt("Givex Error Card: #1", cUtilities.MaskCard(szCardNo))

                                    Else
                                        sReturn.m_szCardRedeemedOn = szCardNo
                                        sReturn.m_dCardBalance = objRequest.CertificateBalance
                                        sReturn.m_szGivexReplyData = objRequest.ReplyData
                                        sReturn.m_szStringData1 = objRequest.TransItemData
                                        ' The tender value is replaced by the amount the service
                                        ' actually redeemed, which can differ from the amount
                                        ' requested.
                                        sReturn.m_dValue = objRequest.AmountRedeemed
                                        sReturn.m_szReference = objRequest.GivexTransactionReference

                                    End If
                                Case cMediaRec.eNumMediaTypes.eLoyaltyCard

                                    Dim arrLines As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.eLoyaltyItem)
                                    If arrLines.Count > 0 Then
                                        Dim objItem As cTransItem
                                        For Each objItem In arrLines
                                            ' Only the first uncorrected loyalty line whose card
                                            ' number matches is used. The GoTo after it ends the
                                            ' search and skips the remaining lines.
                                            If objItem.CardNoUsed = szCardNo Then
                                                If objItem.OnePointWorth > 0 Then
                                                    ' Points are rounded up to a whole number, so the
                                                    ' card always covers at least the tender value. For
                                                    ' example, 7.30 with a point worth of 0.50 gives
                                                    ' 14.6, which becomes 15 points.
                                                    Dim lPoints As Long = CLng(cUtilities.RoundUp(sReturn.m_dValue / objItem.OnePointWorth, 0))
                                                    ' The value available is the points left on this
                                                    ' line, times the point worth, rounded to 2 places.
                                                    ' For example, an opening balance of 100 with 20
                                                    ' points used gives 80 × 0.50 = 40.00, which is
                                                    ' shown if the redemption is refused.
                                                    Dim dValueAvail As Double = (objItem.OpeningBalance - objItem.CardPointsUsed) * objItem.OnePointWorth
                                                    dValueAvail = Math.Round(dValueAvail, 2)
                                                    ' The balance check compares points, not money, and
                                                    ' uses the points recorded locally on the line, so
                                                    ' redemptions made earlier in this same transaction
                                                    ' are counted.
                                                    If (objItem.OpeningBalance - objItem.CardPointsUsed) >= lPoints Then
                                                        Dim objRequest As New cGivexComms.cRedeemLoyaltyRequest
                                                        objRequest.CardNo = szCardNo
                                                        objRequest.PointsRedeem = CInt(lPoints)

                                                        objRespnse = m_objGivexServ.MakeRequest(objRequest)
                                                        If objRespnse.m_bError = True Then
                                                            sReturn.m_iRetCode = eNumRetCode.ResultError
                                                            sReturn.m_szText = objRespnse.m_szError
                                                            sReturn.m_szMsgBoxTitleText = cUsrTxt.Txt("Givex Error Card: #1", cUtilities.MaskCard(szCardNo))
                                                        Else
                                                            sReturn.m_szCardRedeemedOn = szCardNo
                                                            ' The new balance from the service is in points and
                                                            ' is turned into money using the line's point worth.
                                                            sReturn.m_dCardBalance = Math.Round(objRequest.PointsBalance * objItem.OnePointWorth, 2)
                                                            sReturn.m_szGivexReplyData = objRequest.ReplyData
                                                            sReturn.m_szStringData1 = objRequest.TransItemData
                                                            sReturn.m_szReference = objRequest.GivexTransactionReference
                                                            sReturn.m_iPointsUsed = CInt(lPoints)
                                                            ' The points and cash used are updated on the
                                                            ' transaction line, so that a later loyalty tender
                                                            ' in the same sale is checked against the reduced
                                                            ' balance.
                                                            objItem.CardPointsUsed = CInt(objItem.CardPointsUsed + lPoints)
                                                            objItem.CardCashUsed += sReturn.m_dValue
                                                        End If
                                                    Else
                                                        sReturn.m_iRetCode = eNumRetCode.ResultError
                                                        sReturn.m_szText = cUsrTxt.Txt("Insufficient Balance #1 Available To Spend Today", FormatVal(dValueAvail))
                                                        sReturn.m_szMsgBoxTitleText = cUsrTxt.Txt("Givex Error")

                                                    End If
                                                Else
                                                    ' A point worth of zero or less would make the
                                                    ' points division meaningless, so redemption is
                                                    ' refused.
                                                    sReturn.m_iRetCode = eNumRetCode.ResultError
                                                    sReturn.m_szText = cUsrTxt.Txt("No Point Redemption Value Configured")
                                                    sReturn.m_szMsgBoxTitleText = cUsrTxt.Txt("Givex Error")
                                                End If
                                                GoTo GoonDude
                                            End If
                                        Next
                                    Else
                                        ' Having no uncorrected loyalty lines is reported as an
                                        ' error. This can happen when a card number was passed in
                                        ' by the caller and did not come from the transaction.
                                        sReturn.m_iRetCode = eNumRetCode.ResultError
                                        sReturn.m_szText = cUsrTxt.Txt("No Givex Cards")
                                        GoTo GoonDude
                                    End If

                            End Select
' The jump target that ends the loyalty line search. Both the matched-card path and the no-lines
' path jump here.
GoonDude:
                        Else
                            sReturn.m_iRetCode = eNumRetCode.ResultError
                        End If
                    Else
                        sReturn.m_iRetCode = eNumRetCode.ResultError
                    End If
                End If
            Else
                sReturn.m_szText = cUsrTxt.NotAllowedInTrainingMode
                sReturn.m_iRetCode = eNumRetCode.ResultError
            End If
        Else
            sReturn.m_szText = cUsrTxt.NoTransaction
            sReturn.m_iRetCode = eNumRetCode.ResultError
        End If

        Return sReturn

    End Function

    ''' <summary>
    ''' Debits a stock-link gift card through the gift card web service. When no swipe number is
    ''' given, the card number is asked for first. If the card has too little on it, the operator
    ''' can take the remaining balance, capped at the amount still to pay, and the debit is retried
    ''' with that value. In training mode the web service is not called and the debit is treated as
    ''' successful with a zero balance.
    ''' </summary>
    Private Function HandleStockLinkGiftCardMedia(ByVal objThisEcr As cECRRec, ByRef objTrans As cTransaction, ByVal szSwipeNo As String, ByVal dValue As Double, _
                                                     ByRef objCurrentClerk As cClerkRec,
                                        ByRef objKeyEventArgs As PosLinkKeyEventArgs, bUnattended As Boolean) As cMediaCardResult

        Dim sReturn As New cMediaCardResult
        sReturn.m_szText = String.Empty
        sReturn.m_szJournalText = String.Empty
        sReturn.m_iRetCode = eNumRetCode.ResultOK
        sReturn.m_szCardRedeemedOn = String.Empty
        sReturn.m_dValue = dValue
        sReturn.m_szJournalText = String.Empty

        If szSwipeNo = String.Empty Then

            'Card scan

            If bUnattended = False Then
                Dim objEntry As New frmEntry(cUsrTxt.Txt("Enter") & " " & cGlobalOptions.GetOption.GiftCardDescription & " " & cUsrTxt.Txt("Number"), cMagCardConfig.eNumCardTypes.eStockLinkGiftCard, 0, False, False, String.Empty)
                ' When the hide-swipe option is set, the keypad shows a swipe prompt text instead
                ' of the normal entry.
                If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eHide_Swipe) = True Then
                    objEntry.KeyPadHiddenText = cUsrTxt.Txt("Swipe") & " " & cGlobalOptions.GetOption.GiftCardDescription
                End If
                objEntry.ShowDialog(m_ObjBaseForm)
                If objEntry.DialogResult = System.Windows.Forms.DialogResult.OK Then
                    ' The card number is taken only when the operator confirms. If the operator
                    ' cancels, szSwipeNo stays empty, and the method fails further down without
                    ' any message text.
                    szSwipeNo = objEntry.ReturnString
                End If
                objEntry.Dispose()
                objEntry = Nothing
            Else
                sReturn.m_szText = cUsrTxt.Txt("No Card Number")
                sReturn.m_iRetCode = eNumRetCode.ResultError
            End If
        End If

        If szSwipeNo.Length > 0 Then
            Dim objResult As cGiftCardRequests.cGiftCardCreditDebitResult
            Dim objREquests As New cGiftCardRequests(gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, objThisEcr.EcrNo, cGlobalOptions.GetOption.LoyaltyWebServiceURL, cGlobalOptions.GetOption.LoyaltyWebServiceTimeout, gblOptions.objProxyDetails)
            ' lClerkID stays 0 when there is no current clerk.
            Dim lClerkID As Long
            If objCurrentClerk IsNot Nothing Then
                lClerkID = objCurrentClerk.ClerkID
            End If

            Dim bJobsDone As Boolean = False
            ' The loop repeats only when the operator accepts a partial amount after an
            ' insufficient funds reply. Each pass makes a new debit request with the reduced
            ' sReturn.m_dValue. Success and any error both leave the loop through the exit test at
            ' the end.
            Do Until bJobsDone = True
                If objTrans.TrainingTrack = True Then
                    objResult = New cGiftCardRequests.cGiftCardCreditDebitResult
                    objResult.m_dNewBalance = 0
                    objResult.m_eErrorCode = cGiftCardRequests.eGiftCardErrorCodes.eNOError
                    objResult.m_szError = String.Empty
                Else
                    ' The refund flag is passed through, so the service decides whether to debit
                    ' or credit the card.
                    objResult = objREquests.DebitGiftCard(szSwipeNo, sReturn.m_dValue, lClerkID, objTrans.RefundFlags.IsRefund)
                End If
                Select Case objResult.m_eErrorCode
                    Case cGiftCardRequests.eGiftCardErrorCodes.eNOError

                        sReturn.m_dCardBalance = objResult.m_dNewBalance
                        sReturn.m_szCardRedeemedOn = szSwipeNo
                        sReturn.m_dtExpireDate = objResult.m_dtExpireDate
                        bJobsDone = True

                    Case cGiftCardRequests.eGiftCardErrorCodes.eInsufficientFunds
                        ' A positive balance can be offered as a partial payment. The offer is
                        ' capped at the amount still to pay: a balance of 8.00 against 10.00 to
                        ' pay offers 8.00, while a balance of 15.00 against 10.00 offers 10.00.
                        If objResult.m_dNewBalance > 0 Then
                            Dim dBalance As Double = objResult.m_dNewBalance
                            Dim dCheckAgainst As Double = Math.Round(objTrans.TotalToPay, 2)
                            If objResult.m_dNewBalance > dCheckAgainst Then
                                dBalance = dCheckAgainst
                            End If

                            If bUnattended = False Then
                                ' The prompt times out after 30 and defaults to the first button,
                                ' Cancel. Only choosing the second button, "Use", keeps the code
                                ' at ResultOK so that the loop retries with the reduced value.
                                If SafeShowMsgBox(cGlobalOptions.GetOption.GiftCardDescription & " " & cUsrTxt.Txt("Error"), cUsrTxt.Txt("Insufficient Funds") & vbCrLf & cUsrTxt.Txt("Current Balance") & ": " & FormatVal(objResult.m_dNewBalance), 30,
                                                  cUsrTxt.Txt("Cancel"), cUsrTxt.Txt("Use") & " " & FormatVal(dBalance), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1) = frmPopupBase.eButtonSelected.eButton2 Then
                                    sReturn.m_dValue = dBalance

                                Else
                                    sReturn.m_iRetCode = eNumRetCode.ResultError
                                    ' When the operator cancels, the text is left empty, so no
                                    ' further message is shown for that choice.
                                    sReturn.m_szText = String.Empty
                                End If
                            Else
                                ' Unattended use never accepts a partial payment, and the
                                ' insufficient funds reply is treated as a failure.
                                sReturn.m_iRetCode = eNumRetCode.ResultError
                                sReturn.m_szText = "Insufficent Funds"
                            End If
                        Else
                            sReturn.m_iRetCode = eNumRetCode.ResultError
                            sReturn.m_szText = cUsrTxt.Txt("Insufficient Funds") & vbCrLf & cUsrTxt.Txt("Current Balance") & ": " & FormatVal(objResult.m_dNewBalance)
                        End If
                    Case Else
                        sReturn.m_iRetCode = eNumRetCode.ResultError
                        sReturn.m_szText = objResult.m_szError
                End Select

                If sReturn.m_iRetCode = eNumRetCode.ResultError OrElse bJobsDone Then Exit Do

            Loop
            objREquests.Dispose()
            objREquests = Nothing

        Else
            ' No card number was available, because the operator cancelled or confirmed an empty
            ' entry. The error carries no text unless the unattended path already set one.
            sReturn.m_iRetCode = eNumRetCode.ResultError

        End If
        ' On any failure the user message is copied into the journal text, so the journal records
        ' the reason the tender was refused.
        If sReturn.m_iRetCode <> eNumRetCode.ResultOK Then
            sReturn.m_szJournalText = sReturn.m_szText
        End If

        Return sReturn

    End Function


End Class
