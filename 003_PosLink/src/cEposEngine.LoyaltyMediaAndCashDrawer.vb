' Settles a sale's loyalty and card-points work and decides whether the cash drawers open, as part
' of the transaction engine. ProcessGivexMedia, ProcessEagleEyeToken and ProcessLoyaltyMedia each
' read the current cTransaction, call an external card service (or, for the points scheme, a local
' fallback) and write the results back onto the transaction's lines or journal, returning a
' KEYRETURN_STRUCT that carries any error. FireDrawerOnPayment and FireDrawerOnStore combine the
' configured drawer devices, clerk settings, media flags and transaction totals into one yes/no,
' and call FireDrawer only when every check passes. SendCashLessInfo and SendLoyaltyInfo filter
' the transaction and hand the result to sender objects via Start. GetKXError turns a room-charge
' error code into display text, and PosLinkGainPointsLocal computes points from the local scheme
' table when the loyalty server is not used or gives no answer.
Option Strict Off
Option Explicit On

Imports CustomControl
Imports VB = Microsoft.VisualBasic
Imports EposComms
Imports EposWebComms
Imports EposDatabase
Imports EposDatabase.BaseFunctionFlags
Imports PosLink.EngineEnums

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Main Transaction Commands"

    ''' <summary>
    ''' Sends one issue-points request per uncorrected card-points line that already holds reply
    ''' data, using the transaction's qualifying balance and item count, and adds the new balance to
    ''' the journal for each success. Nothing is sent unless LoyaltyQualifyBalance reports movement.
    ''' The return code starts as ResultOK and becomes ResultError with the service's message on the
    ''' first failed request.
    ''' </summary>
    Private Function ProcessGivexMedia(ByVal objThisECR As cECRRec,
                                   ByRef objJournal As CustomJournal,
                                   ByRef objTrans As cTransaction,
                                   ByRef objCurrentClerk As cClerkRec,
                                   ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                   ByRef objRearForm As frmRearScreen,
                                   ByRef objRearDisplay As cRearDisplay,
                                   ByRef objSalesBroadcast As cSalesBroadcast,
                                   ByRef objCCTVDevice As cCCTVDevice,
                                   ByVal iTransPos As Integer,
                                   ByVal bUnattended As Boolean,
                                   ByVal lCurrentTransNo As Long) As KEYRETURN_STRUCT

        Dim objThisKeyReturn As New KEYRETURN_STRUCT

        objThisKeyReturn.szText = String.Empty
        objThisKeyReturn.iRetCode = eNumRetCode.ResultOK

        ' With no transaction there is nothing to settle, so the default OK result is returned
        ' rather than an error.
        If objTrans Is Nothing Then Return objThisKeyReturn

        Dim objLoyaltyLines As System.Collections.ArrayList
        objLoyaltyLines = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.GivexTransaction)
        If objLoyaltyLines.Count > 0 Then
            Dim objLoyaltyPointsResult As cLoyaltyPointsResult
            ' False is passed here, whereas ProcessLoyaltyMedia passes the card's
            ' add-points-on-redeem setting; the same qualifying balance is then sent for every
            ' matching line.
            objLoyaltyPointsResult = objTrans.LoyaltyQualifyBalance(False)
            If objLoyaltyPointsResult.HasMovement Then

                For Each objLoyaltyLine As cTransItem In objLoyaltyLines
                    ' Lines without earlier reply data are skipped, so only cards that were
                    ' already accepted by the service are credited.
                    If objLoyaltyLine.GivexReplyData.Length > 0 Then

                        Dim objIssuePointsRequest As cGivexComms.cIssuePointsRequest
                        objIssuePointsRequest = New cGivexComms.cIssuePointsRequest
                        objIssuePointsRequest.CardNo = objLoyaltyLine.CardNoUsed
                        objIssuePointsRequest.PromoCode = objLoyaltyLine.ReasonCode
                        objIssuePointsRequest.Amount = objLoyaltyPointsResult.m_dQualBalance
                        objIssuePointsRequest.ItemQty = objLoyaltyPointsResult.m_iItemQty
                        Dim objMakeRequestResult As cGivexComms.cMakeRequestResult
                        objMakeRequestResult = m_objGivexServ.MakeRequest(objIssuePointsRequest)
                        If objMakeRequestResult.m_bError Then
                            objThisKeyReturn.iRetCode = eNumRetCode.ResultError
                            objThisKeyReturn.szText = objMakeRequestResult.m_szError
                            ' The title masks the transaction's loyalty card number through
                            ' cUtilities.MaskCard, so the full number is not shown on screen.
                            objThisKeyReturn.szMsgBoxTitleText = cUsrTxt.Txt("Givex Error Card #1", {cUtilities.MaskCard(objTrans.LoyaltyCardNo)})
                        Else
                            ' The points added and the reply text are read back from the request
                            ' object after MakeRequest, not from the result object, and are added
                            ' to whatever the line already held.
                            objLoyaltyLine.CardPointsGained += objIssuePointsRequest.PointsAdded
                            objLoyaltyLine.GivexAddPointsReplyString = objIssuePointsRequest.ReplyData

                            objTrans.AddGivexNewBalance(objJournal, CurrencySymbolFormatted, objCurrentClerk, objThisECR, objRearForm, objRearDisplay, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eDontRecieptCustomerLoyaltyAccountBalance), objSalesBroadcast, objCCTVDevice, objIssuePointsRequest.ReplyData, objLoyaltyLine)
                        End If
                    End If
                    ' With Option Strict Off the return code converts to a Boolean, so any
                    ' non-zero code ends the loop and later lines are not sent after a failure.
                    If objThisKeyReturn.iRetCode Then Exit For
                Next
            End If
        End If

        Return objThisKeyReturn
    End Function

    ''' <summary>
    ''' Issues a stamp for each uncorrected stamp-card token line at the given transaction position
    ''' and stores the opening balance, closing balance, stamps gained, API status and account
    ''' transaction id on that line. The returned structure is never set to an error here; failures
    ''' are only shown in a message box, and only when the terminal is attended.
    ''' </summary>
    Private Function ProcessEagleEyeToken(ByVal objThisECR As cECRRec,
                                    ByRef objJournal As CustomJournal,
                                    ByRef objTrans As cTransaction,
                                    ByRef objCurrentClerk As cClerkRec,
                                    ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                    ByRef objRearForm As frmRearScreen,
                                    ByVal objRearDisplay As cRearDisplay,
                                    ByVal objSalesBroadcast As cSalesBroadcast,
                                    ByVal objCCTVDevice As cCCTVDevice,
                                    ByVal iTransPos As Integer,
                                    ByVal bUnattended As Boolean,
                                    ByVal lCurrentTransNo As Long) As KEYRETURN_STRUCT

        Dim objThisKeyReturn As New KEYRETURN_STRUCT

        Dim objEagleEyeInterface As cInterfaces.cEagleEyeInterface
        objEagleEyeInterface = CType((New cInterfaces).GetInterFace(cInterfaces.eInterfaceType.eit_EagleEye, gblOptions.szAppPath), cInterfaces.cEagleEyeInterface)


        ' If any of the three connection settings is blank the whole step is skipped silently, so
        ' an unconfigured interface never blocks the sale.
        If objEagleEyeInterface.POSConnect_URL.Length = 0 _
        OrElse objEagleEyeInterface.POSConnect_ClientID.Length = 0 _
        OrElse objEagleEyeInterface.POSConnect_Secret.Length = 0 Then Return objThisKeyReturn

        ' Refunds never issue stamps.
        If objTrans.RefundFlags.IsRefund = True Then
            Return objThisKeyReturn
        End If

        Dim objLoyaltyLines As System.Collections.ArrayList = objTrans.GetLineItemsNotCorrectedWithTransPOS(cTransItem.eLineTypes.EagleEyeToken, iTransPos)
        If objLoyaltyLines IsNot Nothing AndAlso objLoyaltyLines.Count > 0 Then
            ' Only a positive sale total at this position earns stamps; a zero or negative total
            ' (for example 0.00 after voids) returns before any request is built.
            If objTrans.GetTotalsByTransPOS(iTransPos).m_dSaleTotal <= 0 Then Return objThisKeyReturn

            Dim objEEPerksRequest As cEagleEyeRequests
            ' One request object serves every token line in the loop and is disposed once
            ' afterwards.
            objEEPerksRequest = New cEagleEyeRequests(objThisECR, gblOptions.szAppPath, objEagleEyeInterface.URL, objEagleEyeInterface.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, objEagleEyeInterface.UserName, objEagleEyeInterface.Password, objEagleEyeInterface.MerchantID, gblOptions.szVersionString, objEagleEyeInterface.POSConnect_URL, objEagleEyeInterface.POSConnect_ClientID, objEagleEyeInterface.POSConnect_Secret)
            For Each objLoyaltyLine As cTransItem In objLoyaltyLines
                Dim objIssueStampResult As cEagleEyeRequests.cIssueStampResult
                objIssueStampResult = objEEPerksRequest.IssueStamp(objLoyaltyLine.CardNoUsed, lCurrentTransNo)
                If objIssueStampResult.m_bError Then
                    ' A failed stamp leaves that line unchanged and the loop carries on with the
                    ' next card; the 20 passed here is handed to SafeShowMsgBox with the single OK
                    ' button.
                    If bUnattended = False Then SafeShowMsgBox("EagleEye StampCard Error", objIssueStampResult.m_szError, 20, cUsrTxt.Txt("OK"), "", "", "", frmPopupBase.eButtonSelected.eButton1)
                Else
                    objLoyaltyLine.ApiStatus = objIssueStampResult.m_eApiStatus
                    ' The before and after available balances come back as integers and are
                    ' widened to Double for the line's balance fields.
                    objLoyaltyLine.OpeningBalance = CDbl(objIssueStampResult.m_objAccountTransaction.BalancesBefore.m_lavailable)
                    objLoyaltyLine.CardBalance = CDbl(objIssueStampResult.m_objAccountTransaction.BalancesAfter.m_lavailable)
                    objLoyaltyLine.CardPointsGained = objIssueStampResult.StampsGained
                    objLoyaltyLine.Reference = objIssueStampResult.m_objAccountTransaction.AccountTransactionId
                End If
            Next
            objEEPerksRequest.Dispose()
            objEEPerksRequest = Nothing
        End If

        Return objThisKeyReturn
    End Function

    ''' <summary>
    ''' Awards loyalty for the transaction's card: stamps first, then stamps spent on stamp-card
    ''' payment lines, then points or cash through the card's scheme. Training, engineer and wastage
    ''' transactions, and transactions with no card number, return OK without doing anything. Matrix
    ''' and SpentToPoints schemes try the online service and fall back to PosLinkGainPointsLocal;
    ''' the new balance is then written to the journal with any bonus offers the service returned. A
    ''' service error becomes ResultError with its text, but the balance line is still added.
    ''' </summary>
    Private Function ProcessLoyaltyMedia(ByVal objThisECR As cECRRec,
                                    ByRef objJournal As CustomJournal,
                                    ByRef objTrans As cTransaction,
                                    ByRef objCurrentClerk As cClerkRec,
                                    ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                    ByRef objRearForm As frmRearScreen,
                                    ByVal objRearDisplay As cRearDisplay,
                                    ByVal objSalesBroadcast As cSalesBroadcast,
                                    ByVal objCCTVDevice As cCCTVDevice,
                                    ByVal iTransPos As Integer,
                                    ByVal bUnattended As Boolean,
                                    ByVal lCurrentTransNo As Long) As KEYRETURN_STRUCT

        Dim objThisKeyReturn As New KEYRETURN_STRUCT

        objThisKeyReturn.szText = String.Empty
        objThisKeyReturn.iRetCode = eNumRetCode.ResultOK

        If objTrans Is Nothing Then Return objThisKeyReturn
        If objTrans.TrainingTrack Then Return objThisKeyReturn
        If objTrans.EngineerTrack Then Return objThisKeyReturn
        If objTrans.WastageFlags.IsWastage Then Return objThisKeyReturn

        If objTrans.LoyaltyCardNo.Length > 0 Then
            Dim objLoyaltyInfo As cTransactionItems.cLoyaltyInfo

            ' The card's info drives everything below; when it is Nothing only the qualifying
            ' balance is worked out and no stamps or points are awarded.
            objLoyaltyInfo = objTrans.GetLoyaltyInfo(objTrans.LoyaltyCardNo, True)

            cLog.Log(gblOptions.szAppPath, cLog.eLogType.eltLoyalty, "In ProcessLoyaltyMedia")

            Dim objLoyaltyPointsResult As cLoyaltyPointsResult
            ' The card's add-points-on-redeem setting is passed in, so the qualifying balance can
            ' depend on how the card is configured.
            objLoyaltyPointsResult = objTrans.LoyaltyQualifyBalance(objLoyaltyInfo IsNot Nothing AndAlso objLoyaltyInfo.m_bAddPointsOnRedeem)

            If objLoyaltyInfo Is Nothing = False Then
                If objLoyaltyInfo.m_arrStampRecs IsNot Nothing Then
                    If objLoyaltyInfo.m_arrStampRecs.Length > 0 Then
                        Dim szSQLCriteria As String
                        szSQLCriteria = String.Empty
                        Dim bFinishStampAfterUse As Boolean
                        Dim iStampsGained As Integer
                        For Each objStampRec As cTransactionItems.cLoyaltyInfo.cStampRec In objLoyaltyInfo.m_arrStampRecs
                            ' CalcStamps fills bFinishStampAfterUse, szSQLCriteria and
                            ' iStampsGained through its ByRef arguments, using the business date
                            ' and the record's period and opening counts.
                            objStampRec.CalcStamps(objThisECR.BusinessDate, objTrans, objStampRec.m_lPeriodStampCount, objStampRec.m_lOpeningStampCount, bFinishStampAfterUse, szSQLCriteria, iStampsGained)
                            ' A stamp record that finishes after use is not journalled as a gain
                            ' even when stamps were earned.
                            If iStampsGained > 0 AndAlso bFinishStampAfterUse = False Then
                                objTrans.AddLoyaltyStampsGained(objJournal, CurrencySymbolFormatted, objCurrentClerk, objThisECR, objRearForm, objRearDisplay, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eDontRecieptCustomerLoyaltyAccountBalance), objSalesBroadcast, objCCTVDevice, iStampsGained, objStampRec)
                            End If
                        Next
                    End If
                End If

                Dim objUsedStampLines As System.Collections.ArrayList
                ' Every stamp-card payment line is fetched here; corrected lines and lines of
                ' other reward types are filtered out inside the loop.
                objUsedStampLines = objTrans.GetLineItems(cTransItem.eLineTypes.PayCrdStampCardPoints)

                Dim objLoyaltyStampCardHeader As New cLoyaltyStampCardHeader
                If objUsedStampLines IsNot Nothing Then
                    For Each objUsedStampLine As cTransItem In objUsedStampLines
                        If objUsedStampLine.ErrorCorrected = False Then
                            If objUsedStampLine.AdjustmentRewardType = cTransItem.enumAdjustmentRewardType.StampCard Then
                                'Use Used Stamp
                                Dim szData() As String = objUsedStampLine.VoucherCodeUsed.Split(CChar(":"))
                                Dim lCardNo As Long
                                Dim lCustomerCode As Long
                                Dim lID As Long
                                If szData.Length >= 3 Then
                                    Try
                                        ' Each field is parsed on its own, so a bad customer code
                                        ' still leaves a good card number; a field that fails to
                                        ' parse becomes 0.
                                        lCardNo = CLng(szData(0))
                                    Catch ex As Exception
                                        lCardNo = 0
                                    End Try
                                    Try
                                        lCustomerCode = CLng(szData(1))
                                    Catch ex As Exception
                                        lCustomerCode = 0
                                    End Try
                                    Try
                                        lID = CLng(szData(2))
                                    Catch ex As Exception

                                    End Try
                                End If
                                ' A card number of 0, from a short or unparsable voucher code,
                                ' means the stamps used are not recorded.
                                If lCardNo > 0 Then
                                    Dim objUsedStampRec As cLoyaltyStampCardHeaderRec
                                    ' The stamp-card header is looked up by customer code, not
                                    ' card number; no match means nothing is journalled for that
                                    ' line.
                                    objUsedStampRec = objLoyaltyStampCardHeader.FindCache(lCustomerCode)
                                    If objUsedStampRec IsNot Nothing Then
                                        ' The line's quantity is the number of stamps used, and
                                        ' its offset is passed along with the record and card
                                        ' number.
                                        objTrans.AddLoyaltyStampsUsed(objJournal, CurrencySymbolFormatted, objCurrentClerk, objThisECR, objRearForm, objRearDisplay, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eDontRecieptCustomerLoyaltyAccountBalance), objSalesBroadcast, objCCTVDevice, objUsedStampLine.Quantity, objUsedStampRec, lCardNo, objUsedStampLine.Offset)
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            End If

            ' Points are only awarded when the card was found and the qualifying balance shows
            ' movement; otherwise the method logs its exit and returns OK.
            If objLoyaltyInfo IsNot Nothing AndAlso objLoyaltyPointsResult.HasMovement Then
                'Perform Loyalty Actions
                'Qualifying cash balance
                'Perform Gain Points
                'Perform Gain Award Points

                'As cash awards can be applied from bonus offers add those here
                Dim arrBonusOffers() As cLoyaltyBonusOffer.cLoyaltyBonusRewardRec = Nothing
                Dim objLoyaltyBonusOffer As New cLoyaltyBonusOffer

                'Do this to retrieve any active bonus offers
                Dim arrBonusItems() As SoapApis.Loyalty.LoyaltyBonusRewardRec
                ' Active bonus offers are worked out from the business date, location, qualifying
                ' balance, the transaction and the current time, and sent with the gain request.
                arrBonusItems = CalculateBonusOffers(objThisECR.BusinessDate, cGlobalOptions.GetOption.LocationCode, objLoyaltyPointsResult.m_dQualBalance, objTrans, Now)

                Dim objLoyaltyRequests As cPosLinkLoyaltyRequests = Nothing
                Dim objRedeemStruct As SoapApis.Loyalty.RedeemStruct = Nothing
                ' Offline mode comes from the card info, and an offline scheme type forces it on,
                ' so neither online request is attempted.
                Dim bOffLineMode As Boolean = objLoyaltyInfo.m_bOffLine

                ' The first eight bytes of a new GUID give a random 64-bit transaction number,
                ' which may be negative; the same value goes to the online request or the local
                ' fallback, whichever runs.
                Dim lTransactionNo As Long = BitConverter.ToInt64(Guid.NewGuid().ToByteArray(), 0)

                If objLoyaltyInfo.m_bOffLineSchemeType = True Then
                    bOffLineMode = True
                End If

                ' Only Matrix and SpentToPoints schemes call a gain step; for any other type
                ' objRedeemStruct stays Nothing, nothing is awarded, but AddLoyaltyNewBalance
                ' below still runs.
                Select Case objLoyaltyInfo.m_eLoyaltySchemeType
                    Case cTransactionItems.cLoyaltyInfo.eNumSchemeType.Matrix
                        'Perform Gain Multibuy Points

                        If bOffLineMode = False Then
                            objLoyaltyRequests = New cPosLinkLoyaltyRequests(objThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)

                            objRedeemStruct = objLoyaltyRequests.PosLinkGainPoints(objLoyaltyInfo.CardNo, _
                                                                               objLoyaltyPointsResult.m_dQualBalance, _
                                                                               objLoyaltyPointsResult.m_iBonusPoints, _
                                                                               objThisECR.BusinessDate.Day, _
                                                                               objThisECR.BusinessDate.Month, _
                                                                               objThisECR.BusinessDate.Year, _
                                                                               objLoyaltyInfo.m_lSchemeNo, _
                                                                               objLoyaltyInfo.m_bOffLineSchemeType, _
                                                                               objLoyaltyInfo.m_lCustomerNo, _
                                                                               False, _
                                                                               lTransactionNo, _
                                                                               arrBonusItems)
                        End If

                        ' The local calculation runs both when offline and when the online call
                        ' returned Nothing, so a points award is still made when the server gives
                        ' no answer.
                        If objRedeemStruct Is Nothing Then
                            'This is a last chance option
                            objRedeemStruct = PosLinkGainPointsLocal(gblOptions.szAppPath, _
                                 objLoyaltyInfo, _
                                 objLoyaltyPointsResult.m_dQualBalance, _
                                 objLoyaltyPointsResult.m_iBonusPoints, _
                                 objThisECR.BusinessDate, _
                                 objThisECR.EcrNo, _
                                 lTransactionNo, _
                                 arrBonusItems)
                        End If

                        If objRedeemStruct Is Nothing = False Then
                            If objRedeemStruct.m_bError = False Then
                                ' Server results add to the card's awarded points, cash and bonus
                                ' points rather than replacing them. The local fallback fills in
                                ' only the points, so its cash and bonus values keep their
                                ' defaults.
                                objLoyaltyInfo.m_lAwardedPoints += objRedeemStruct.m_iPointsGained
                                objLoyaltyInfo.m_dAwardedCash += objRedeemStruct.m_dCashGained
                                objLoyaltyInfo.m_lBonusPoints += objRedeemStruct.m_lBonusOfferPoints

                                If objRedeemStruct.m_arrBonusItems Is Nothing = False Then
                                    For Each ThisBonusOffer As SoapApis.Loyalty.LoyaltyBonusRewardRec In objRedeemStruct.m_arrBonusItems
                                        If ThisBonusOffer Is Nothing = False Then

                                            Dim iULoyaltyBonusOfferCount As Integer

                                            If arrBonusOffers Is Nothing Then
                                                iULoyaltyBonusOfferCount = 0
                                            Else
                                                iULoyaltyBonusOfferCount = arrBonusOffers.Length
                                            End If

                                            ' The array grows by one on each bonus offer: from
                                            ' Nothing it becomes length 1 with the new record at
                                            ' index 0, then length 2 with the next at index 1.
                                            ReDim Preserve arrBonusOffers(iULoyaltyBonusOfferCount + 1 - 1)
                                            arrBonusOffers(iULoyaltyBonusOfferCount) = New cLoyaltyBonusOffer.cLoyaltyBonusRewardRec

                                            ' The copies move bonus offers from the service's
                                            ' record type to cLoyaltyBonusOffer records, which
                                            ' AddLoyaltyNewBalance takes.
                                            arrBonusOffers(iULoyaltyBonusOfferCount).m_lBonusOffset = ThisBonusOffer.m_lBonusOffset
                                            arrBonusOffers(iULoyaltyBonusOfferCount).m_szDescription = ThisBonusOffer.m_szDescription
                                            arrBonusOffers(iULoyaltyBonusOfferCount).m_lBonusPoints = ThisBonusOffer.m_lBonusPoints
                                            arrBonusOffers(iULoyaltyBonusOfferCount).m_dCashValue = ThisBonusOffer.m_dCashValue
                                            arrBonusOffers(iULoyaltyBonusOfferCount).m_dBaseCashValue = ThisBonusOffer.m_dBaseCashValue

                                        End If

                                    Next
                                End If
                            Else
                                objThisKeyReturn.iRetCode = eNumRetCode.ResultError
                                objThisKeyReturn.szText = objRedeemStruct.m_szError
                            End If
                        End If

                    Case cTransactionItems.cLoyaltyInfo.eNumSchemeType.SpentToPoints
                        'Perform Gain spent points

                        If bOffLineMode = False Then
                            objLoyaltyRequests = New cPosLinkLoyaltyRequests(objThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)

                            objRedeemStruct = objLoyaltyRequests.PosLinkGainPoints(objLoyaltyInfo.CardNo, _
                                                                                  objLoyaltyPointsResult.m_dQualBalance, _
                                                                                  objLoyaltyPointsResult.m_iBonusPoints, _
                                                                                  objThisECR.BusinessDate.Day, _
                                                                                  objThisECR.BusinessDate.Month, _
                                                                                  objThisECR.BusinessDate.Year, _
                                                                                  objLoyaltyInfo.m_lSchemeNo, _
                                                                                  objLoyaltyInfo.m_bOffLineSchemeType, _
                                                                                    objLoyaltyInfo.m_lCustomerNo, _
                                                                                  False, _
                                                                                   lTransactionNo, _
                                                                                   arrBonusItems)
                        End If

                        If objRedeemStruct Is Nothing Then
                            'This is a last chance option
                            objRedeemStruct = PosLinkGainPointsLocal(gblOptions.szAppPath, _
                                                                        objLoyaltyInfo, _
                                                                           objLoyaltyPointsResult.m_dQualBalance, _
                                                                           objLoyaltyPointsResult.m_iBonusPoints, _
                                                                           objThisECR.BusinessDate, _
                                                                           objThisECR.EcrNo, _
                                                                           lTransactionNo, _
                                                                           arrBonusItems)
                        End If

                        If objRedeemStruct Is Nothing = False Then
                            If objRedeemStruct.m_bError = False Then
                                ' Advert lines are copied by index into m_szMessage, which must
                                ' already have at least as many slots as the reply has lines.
                                If objRedeemStruct.m_arrAdvertText IsNot Nothing Then

                                    For i As Integer = 0 To objRedeemStruct.m_arrAdvertText.Length - 1
                                        objLoyaltyInfo.m_szMessage(i) = objRedeemStruct.m_arrAdvertText(i)
                                    Next
                                End If

                                objLoyaltyInfo.m_lAwardedPoints += objRedeemStruct.m_iPointsGained
                                objLoyaltyInfo.m_dAwardedCash += objRedeemStruct.m_dCashGained
                            Else
                                objThisKeyReturn.iRetCode = eNumRetCode.ResultError
                                objThisKeyReturn.szText = objRedeemStruct.m_szError
                            End If
                        End If
                End Select

                ' The balance line is added for every scheme type and even after an error, passing
                ' an empty string and the bonus offers collected above (Nothing when none came
                ' back).
                objTrans.AddLoyaltyNewBalance(objJournal, CurrencySymbolFormatted, objCurrentClerk, objThisECR, objRearForm, objRearDisplay, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eDontRecieptCustomerLoyaltyAccountBalance), objSalesBroadcast, objCCTVDevice, String.Empty, arrBonusOffers)

                ' A requests object exists only when an online call was made, so it is only
                ' disposed on that path.
                If objLoyaltyRequests Is Nothing = False Then
                    objLoyaltyRequests.Dispose()
                    objLoyaltyRequests = Nothing
                End If

            End If
        End If

        cLog.Log(gblOptions.szAppPath, cLog.eLogType.eltLoyalty, "Out ProcessLoyaltyMedia")

        Return objThisKeyReturn
    End Function

    ''' <summary>
    ''' Returns True only when a drawer was actually fired for a payment. A clerk set to the Clerk
    ''' drawer mode lets the transaction's payments choose drawers 1 and 2 through OpensDrawer; any
    ''' other clerk uses their own FiresDrawer settings, minus any drawer the tendered media
    ''' prohibits. Training clerks are blocked unless bDrawOpensInTraining is set, as are clerks
    ''' flagged not to open the drawer and, if requested, sales whose balance rounds to zero. The
    ''' returned value and the drawers opened both follow these checks.
    ''' </summary>
    Private Function FireDrawerOnPayment(ByRef objTrans As cTransaction,
                               ByRef objCurrentClerk As cClerkRec,
                               ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                               ByVal bDrawOpensInTraining As Boolean,
                               ByVal bDontOpenCashDrawerOnZeroBalance As Boolean,
                               ByRef objRearDisplay As cRearDisplay,
                               ByVal objMediaRec As cMediaRec,
                               ByVal bFromPartPayment As Boolean,
                               ByVal objThisECR As cECRRec) As Boolean
        Dim bFireDrawer As Boolean
        bFireDrawer = True

        If objTrans Is Nothing Then Return False

        Dim objTrs As System.Collections.ArrayList

        Dim objExternalDevices As New cExternalDevices

        Dim objCashDrawRec As cExternalDevicesRec
        objCashDrawRec = objExternalDevices.GetDeviceRec(cExternalDevicesRec.eDeviceType.eCashDrawer)

        Dim objCashDraw2Rec As cExternalDevicesRec
        objCashDraw2Rec = objExternalDevices.GetDeviceRec(cExternalDevicesRec.eDeviceType.eCashDrawer2)

        ' With neither drawer configured the method returns before the fired state is reset.
        If objCashDrawRec.m_eCommsMode = cExternalDevicesRec.eCommsMode.eNone AndAlso objCashDraw2Rec.m_eCommsMode = cExternalDevicesRec.eCommsMode.eNone Then Return False

        Dim bFinancialOpensDrawer1 As Boolean = False
        Dim bFinancialOpensDrawer2 As Boolean = False

        Dim dCashBackAmount As Double = 0
        Dim objThisClerk As cClerkRec = Nothing

        ' The fired state is cleared before any decision, so it is reset even when the checks
        ' below end up not firing.
        m_CashDraw.ResetDrawersFired()

        If bFromPartPayment = False AndAlso objTrans Is Nothing = False Then
            ' Cash back only goes to FireDrawer for a full payment; a part payment passes 0.
            dCashBackAmount = objTrans.CashBackTotal
        End If

        If objCurrentClerk Is Nothing = False Then
            ' The clerk's checks below run on a clone of the current clerk, which is also the
            ' clerk passed to FireDrawer.
            objThisClerk = CType(objCurrentClerk.Clone, cClerkRec)

            If objThisClerk Is Nothing = False Then

                If objThisClerk.CashDrawer = FunctionFlags.cBaseFunctionFlags.ClerkDrawerFlags.Clerk Then
                    If objThisClerk.TrainingClerk And bDrawOpensInTraining = False Then
                        bFireDrawer = False
                    End If
                    If bFireDrawer Then
                        'Go thru payments until one found to fire drawer
                        objTrs = objTrans.OpensDrawer(bFinancialOpensDrawer1, bFinancialOpensDrawer2, objThisClerk)
                        If bFinancialOpensDrawer1 = False And bFinancialOpensDrawer2 = False Then
                            bFireDrawer = False
                        End If
                    End If
                Else
                    Dim bByPassFireDrawer1 As Boolean = False
                    Dim bByPassFireDrawer2 As Boolean = False

                    If objMediaRec Is Nothing = False Then
                        If objMediaRec.ProhibitCashDrawer Then
                            ' For media that prohibit the drawer, CashOrTill skips both drawers,
                            ' Float skips drawer 1 and NonCash skips drawer 2; any other value
                            ' skips neither.
                            Select Case objMediaRec.m_eOpensDrawer
                                Case FunctionFlags.cBaseFunctionFlags.DrawerFlags.CashOrTill
                                    bByPassFireDrawer1 = True
                                    bByPassFireDrawer2 = True
                                Case FunctionFlags.cBaseFunctionFlags.DrawerFlags.Float
                                    bByPassFireDrawer1 = True
                                Case FunctionFlags.cBaseFunctionFlags.DrawerFlags.NonCash
                                    bByPassFireDrawer2 = True
                                Case Else
                            End Select
                        End If
                    End If

                    If objThisClerk.TrainingClerk And bDrawOpensInTraining = False Then
                        bFireDrawer = False
                    Else

                        If bByPassFireDrawer1 = False Then
                            bFinancialOpensDrawer1 = objThisClerk.FiresDrawer(1)
                        Else
                            bFinancialOpensDrawer1 = False
                        End If

                        If bByPassFireDrawer2 = False Then
                            bFinancialOpensDrawer2 = objThisClerk.FiresDrawer(2)
                        Else
                            bFinancialOpensDrawer2 = False
                        End If

                        If bFinancialOpensDrawer1 = False And bFinancialOpensDrawer2 = False Then
                            bFireDrawer = False
                        End If
                    End If
                End If

                If bFireDrawer Then
                    ' No-sale transactions skip the zero-balance check, so they can open the
                    ' drawer with nothing tendered.
                    If objTrans.IsNoSale = False Then
                        If bDontOpenCashDrawerOnZeroBalance Then
                            Dim dBalance As Decimal
                            ' The sale total is rounded to two places first, so a residue such as
                            ' 0.004 counts as zero and keeps the drawer shut.
                            dBalance = Math.Round(objTrans.SaleTotal(False, True), 2)
                            If dBalance = 0 Then
                                bFireDrawer = False
                            End If
                        End If

                    End If
                    ' This clerk flag overrides everything above, even when a drawer was chosen.
                    If objThisClerk Is Nothing = False AndAlso objThisClerk.m_bClerkDoesNotOpenDrawer Then
                        bFireDrawer = False
                    End If

                    If bFireDrawer Then
                        FireDrawer(bFinancialOpensDrawer1, bFinancialOpensDrawer2, dCashBackAmount, objThisClerk, objRearDisplay, objThisECR)

                        If objTrs Is Nothing = False Then
                            For Each objTrsItem As cTransItem In objTrs
                                ' Marking the lines that caused the opening records which payments
                                ' have already opened a drawer.
                                objTrsItem.DrawerFired = True
                            Next
                        End If
                    End If
                End If
            Else
                bFireDrawer = False
            End If
        Else
            bFireDrawer = False
        End If

        Return bFireDrawer
    End Function

    ''' <summary>
    ''' Fires the drawer for a store or prepay step and returns True only when it did. The drawer
    ''' choice comes from the transaction's OpensDrawerPrePay with a cloned clerk; training clerks
    ''' without bDrawOpensInTraining, and clerks flagged not to open the drawer, are refused. Unlike
    ''' FireDrawerOnPayment there is no media or zero-balance check and no lines are marked as
    ''' fired.
    ''' </summary>
    Private Function FireDrawerOnStore(ByRef objTrans As cTransaction,
                              ByRef objCurrentClerk As cClerkRec,
                              ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                              ByVal bDrawOpensInTraining As Boolean,
                              ByRef objRearDisplay As cRearDisplay,
                              ByVal objThisECR As cECRRec) As Boolean
        Dim bFireDrawer As Boolean
        bFireDrawer = True

        If objTrans Is Nothing Then Return False

        Dim objExternalDevices As New cExternalDevices

        Dim objCashDrawRec As cExternalDevicesRec
        objCashDrawRec = objExternalDevices.GetDeviceRec(cExternalDevicesRec.eDeviceType.eCashDrawer)

        Dim objCashDraw2Rec As cExternalDevicesRec
        objCashDraw2Rec = objExternalDevices.GetDeviceRec(cExternalDevicesRec.eDeviceType.eCashDrawer2)

        If objCashDrawRec.m_eCommsMode = cExternalDevicesRec.eCommsMode.eNone AndAlso objCashDraw2Rec.m_eCommsMode = cExternalDevicesRec.eCommsMode.eNone Then Return False

        Dim bFinancialOpensDrawer1 As Boolean = False
        Dim bFinancialOpensDrawer2 As Boolean = False

        Dim dCashBackAmount As Double = 0
        Dim objThisClerk As cClerkRec = Nothing

        m_CashDraw.ResetDrawersFired()

        If objTrans Is Nothing = False Then
            dCashBackAmount = objTrans.CashBackTotal
        End If


        If objCurrentClerk Is Nothing = False Then
            objThisClerk = CType(objCurrentClerk.Clone, cClerkRec)

            If objThisClerk Is Nothing = False Then
                ' The cash-back total read above is cleared whenever a clerk is present, so
                ' FireDrawer always gets 0 from this method.
                dCashBackAmount = 0
                If objThisClerk.TrainingClerk And bDrawOpensInTraining = False Then
                    bFireDrawer = False
                End If
                If bFireDrawer Then
                    objTrans.OpensDrawerPrePay(bFinancialOpensDrawer1, bFinancialOpensDrawer2, objThisClerk)
                End If
                ' When training blocks the drawer, OpensDrawerPrePay is not called, both flags
                ' stay False and this check also holds the drawer shut.
                If bFinancialOpensDrawer1 = False And bFinancialOpensDrawer2 = False Then
                    bFireDrawer = False
                End If
                If bFireDrawer Then
                    If objThisClerk Is Nothing = False Then
                        If objThisClerk.m_bClerkDoesNotOpenDrawer Then
                            bFireDrawer = False
                        End If
                    End If
                    If bFireDrawer Then
                        FireDrawer(bFinancialOpensDrawer1, bFinancialOpensDrawer2, dCashBackAmount, objThisClerk, objRearDisplay, objThisECR)
                    End If
                End If
            Else
                bFireDrawer = False
            End If
        Else
            bFireDrawer = False
        End If

        Return bFireDrawer
    End Function

#End Region

    ''' <summary>
    ''' Gathers the uncorrected sale lines whose sales group is 18 and, when there are any, hands
    ''' them with the transaction, position, number, business date, company, location, terminal and
    ''' current session to cSendCashLessInfo, then calls Start. Training, engineer and wastage
    ''' transactions are never sent, and the outcome of Start is not checked.
    ''' </summary>
    Private Sub SendCashLessInfo(ByVal objThisECR As cECRRec,
                                 ByRef objTrans As cTransaction,
                                 ByVal iTransactionPos As Integer,
                                 ByVal lCurrentTransNo As Long)

        If objTrans Is Nothing = True Then Exit Sub
        If objTrans.EngineerTrack = True Then Exit Sub
        If objTrans.WastageFlags.IsWastage = True Then Exit Sub
        If objTrans.TrainingTrack = True Then Exit Sub


        Dim objTrs As System.Collections.ArrayList
        Dim objTrsCashLess As System.Collections.ArrayList
        objTrs = objTrans.GetLineItems(cTransItem.eLineTypes.EposSale)

        objTrsCashLess = New System.Collections.ArrayList
        If objTrs Is Nothing = False Then
            For Each objThisItem As cTransItem In objTrs
                If objThisItem.ErrorCorrected = False Then
                    If objThisItem.SalesGroup = 18 Then
                        objTrsCashLess.Add(objThisItem)
                    End If
                End If
            Next
        End If

        If objTrsCashLess.Count > 0 Then
            Dim objSendCashLess As cSendCashLessInfo
            objSendCashLess = New cSendCashLessInfo(objTrans, iTransactionPos, lCurrentTransNo, objTrsCashLess, objThisECR.BusinessDate, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, objThisECR.EcrNo, GetCurrentSession)
            objSendCashLess.Start()
        End If
    End Sub

    ''' <summary>
    ''' Passes the transaction to cSendLoyaltyInfo when it carries at least one loyalty card;
    ''' training, engineer and wastage transactions are never sent. bFinal, the log type and the
    ''' session number go to the sender unchanged, and the start and end are logged under that log
    ''' type.
    ''' </summary>
    Private Sub SendLoyaltyInfo(ByVal objThisECR As cECRRec,
                                ByRef objTrans As cTransaction,
                                ByVal iTransactionPos As Integer,
                                ByVal lCurrentTransNo As Long,
                                ByVal bFinal As Boolean,
                                ByVal eLogType As cLog.eLogType,
                                ByVal iSessionNo As Integer)

        If objTrans Is Nothing = True Then Exit Sub
        If objTrans.EngineerTrack = True Then Exit Sub
        If objTrans.WastageFlags.IsWastage = True Then Exit Sub
        If objTrans.TrainingTrack = True Then Exit Sub


        Dim bHasLoyaltyCards As Boolean = False

        Dim objCards As System.Collections.ArrayList
        objCards = objTrans.GetLoyaltyCards
        ' The count is read directly, so GetLoyaltyCards must return a list (possibly empty) and
        ' not Nothing.
        If objCards.Count > 0 Then bHasLoyaltyCards = True

        If bHasLoyaltyCards Then

            cLog.Log(gblOptions.szAppPath, eLogType, "In SendLoyaltyInfo Start")

            Dim objSendCashLess As cSendLoyaltyInfo
            objSendCashLess = New cSendLoyaltyInfo(objTrans,
                                                   iTransactionPos,
                                                   lCurrentTransNo,
                                                   cGlobalOptions.GetOption.CompanyCode,
                                                   cGlobalOptions.GetOption.LocationCode,
                                                   objThisECR.EcrNo, gblOptions.szAppPath,
                                                   bFinal,
                                                   objThisECR,
                                                   cGlobalOptions.GetOption.WebServiceUserName,
                                                   cGlobalOptions.GetOption.WebServicePassword,
                                                   gblOptions.objLicenceInfo,
                                                   eLogType,
                                                   iSessionNo)

            If objSendCashLess.Start Then

                ' Both break-wait flags are raised only when Start reports success; a failed start
                ' leaves them as they were.
                m_bBreakWait1 = True
                m_bBreakWait2 = True


            End If

            cLog.Log(gblOptions.szAppPath, eLogType, "In SendLoyaltyInfo End")
        End If
    End Sub

    ''' <summary>
    ''' Maps a room-charge error code to translated display text; success gives an empty string. The
    ''' two room errors append ": " and the room, so a room of 101 ends in ": 101". Any unlisted
    ''' code appends its number straight after the translated text, with no separator.
    ''' </summary>
    Private Function GetKXError(ByVal lerr As SoapApis.KXEpos.KxError, ByVal szRoom As String) As String
        Dim szErr As New String(CType("", Char()))
        Select Case lerr
            Case SoapApis.KXEpos.KxError.CHARGE_SUCCESS
                szErr = ""
            Case SoapApis.KXEpos.KxError.NO_OCCUPANTS
                szErr = cUsrTxt.Txt("No Occupants For Room") & ": " & szRoom
            Case SoapApis.KXEpos.KxError.NO_DELEGATES
                szErr = cUsrTxt.Txt("NO DELEGATES FOUND")
            Case SoapApis.KXEpos.KxError.INV_ROOMACCOUNT
                szErr = cUsrTxt.Txt("INV ROOMACCOUNT")
            Case SoapApis.KXEpos.KxError.INVALID_EVENT
                szErr = cUsrTxt.Txt("INVALID EVENT")
            Case SoapApis.KXEpos.KxError.INVALID_CHARGEDTO
                szErr = cUsrTxt.Txt("INVALID CHARGETO")
            Case SoapApis.KXEpos.KxError.INV_CHARGE
                szErr = cUsrTxt.Txt("INV CHARGE")
            Case SoapApis.KXEpos.KxError.ERROR_CONNECTION
                szErr = cUsrTxt.Txt("CONN ERROR")
            Case SoapApis.KXEpos.KxError.POSTINGS_NOT_ALLOWED
                szErr = cUsrTxt.Txt("Postings Not Allowed On Room") & ": " & szRoom
            Case Else
                szErr = cUsrTxt.Txt("UNKNOWN ERROR") & CInt(lerr)
        End Select
        Return szErr
    End Function


    ''' <summary>
    ''' Awards points without the loyalty server, when offline or when the server gave no answer:
    ''' the card's scheme from the local scheme table gives its points for each amount spent, so
    ''' a qualifying balance of 25.00 on a scheme of 2 points per 10.00 gains 4; the bonus points
    ''' are added and the scheme's cap per transaction applies. A balance under the minimum spend
    ''' gains only the bonus. The award is logged with its transaction number.
    ''' </summary>
    Private Function PosLinkGainPointsLocal(ByVal szAppPath As String, ByVal objLoyaltyInfo As cTransactionItems.cLoyaltyInfo, ByVal dQualBalance As Double, ByVal iBonusPoints As Integer,
                                            ByVal dtBusDate As Date, ByVal iEcrNo As Integer, ByVal lTransactionNo As Long,
                                            ByVal arrBonusItems() As SoapApis.Loyalty.LoyaltyBonusRewardRec) As SoapApis.Loyalty.RedeemStruct
        ' The result starts with an empty error, and is returned with only the points and
        ' reference set when all goes well.
        Dim objResult As New SoapApis.Loyalty.RedeemStruct
        objResult.m_szError = String.Empty
        If objLoyaltyInfo Is Nothing Then
            objResult.m_bError = True
            objResult.m_szError = cUsrTxt.Txt("No Loyalty Card")
            Return objResult
        End If

        Dim lPoints As Long = 0
        If dQualBalance >= objLoyaltyInfo.m_dMinSpend Then
            Dim objScheme As New cLoyaltyScheme
            ' With no scheme row found the spend earns nothing, leaving only the bonus points; the
            ' table is closed either way.
            If objScheme.FindScheme(objLoyaltyInfo.m_lSchemeNo) Then
                Dim dAmountSpent As Double = objScheme.DoubleValue("AmountSpent")
                Dim dPoints As Double = objScheme.DoubleValue("Points")
                ' Only whole multiples of the amount spent count: 25.00 on a 10.00 step floors to
                ' 2, times 2 points gives 4. A zero or negative AmountSpent awards nothing, which
                ' also avoids dividing by zero.
                If dAmountSpent > 0 Then lPoints = CLng(Math.Floor(dQualBalance / dAmountSpent) * dPoints)
            End If
            objScheme.Close()
        End If
        lPoints += iBonusPoints
        ' A cap of 0 or less means no cap; otherwise 4 points plus 10 bonus with a cap of 12 ends
        ' at 12.
        If objLoyaltyInfo.MaxPointsPerTrans > 0 AndAlso lPoints > objLoyaltyInfo.MaxPointsPerTrans Then lPoints = objLoyaltyInfo.MaxPointsPerTrans
        ' Negative bonus points could push the total below zero, so it is clamped at 0.
        If lPoints < 0 Then lPoints = 0

        objResult.m_iPointsGained = CInt(lPoints)
        ' The random transaction number from the caller becomes the award's reference and is also
        ' written to the log.
        objResult.m_lRef = lTransactionNo
        cLog.Log(szAppPath, cLog.eLogType.eGeneral, "PosLinkGainPointsLocal Card: " & objLoyaltyInfo.CardNo & " Scheme: " & objLoyaltyInfo.m_lSchemeNo & " Qualifying: " & CStr(dQualBalance) &
                 " Points: " & CStr(lPoints) & " Terminal: " & CStr(iEcrNo) & " Date: " & dtBusDate.ToShortDateString() & " Trans: " & CStr(lTransactionNo))
        Return objResult
    End Function
End Class
